Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.ComponentModel
Imports DevExpress.Utils.Svg
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
    Inherits Galvator.DT.CoreUI.GalvatorForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialog))
        Me.TLPMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelCopyrightWarning = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelLicenseRegisteredCompany = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelLicenseSNCaption = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelLicenseRegisteredCompanyCaption = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelLicenseRegisteredUserCaption = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelProductName = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelProductDescription = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelProductVersion = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelProductEditionOrCopyrightNote = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelCopyrightNote = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelLicenseHeader = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelLicenseRegisteredUser = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.SeparatorControl1 = New DevExpress.XtraEditors.SeparatorControl()
        Me.PalTLPLabelTrialMessage = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelDaysUntilExpirationCaption = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelDaysUntilExpiration = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextLicenseSN = New Galvator.DT.CoreUI.PalTextEdit()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonLicenseManager = New DevExpress.XtraEditors.SimpleButton()
        Me.ButtonOK = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelMain = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPMain.SuspendLayout()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextLicenseSN.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.DXPanelMain)
        Me.DXPanelRoot.Size = New System.Drawing.Size(506, 411)
        Me.DXPanelRoot.TabIndex = 1
        '
        'TLPMain
        '
        Me.TLPMain.AutoSize = True
        Me.TLPMain.ColumnCount = 3
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPMain.Controls.Add(Me.PalTLPLabelCopyrightWarning, 0, 16)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelLicenseRegisteredCompany, 2, 9)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelLicenseSNCaption, 1, 11)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelLicenseRegisteredCompanyCaption, 1, 9)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelLicenseRegisteredUserCaption, 1, 8)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelProductName, 1, 0)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelProductDescription, 1, 1)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelProductVersion, 1, 2)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelProductEditionOrCopyrightNote, 1, 3)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelCopyrightNote, 1, 4)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelLicenseHeader, 1, 6)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelLicenseRegisteredUser, 2, 8)
        Me.TLPMain.Controls.Add(Me.SeparatorControl1, 1, 7)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelTrialMessage, 1, 12)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelDaysUntilExpirationCaption, 1, 13)
        Me.TLPMain.Controls.Add(Me.PalTLPLabelDaysUntilExpiration, 2, 13)
        Me.TLPMain.Controls.Add(Me.PalTextLicenseSN, 2, 11)
        Me.TLPMain.Controls.Add(Me.TableLayoutPanel1, 1, 17)
        Me.TLPMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPMain.Name = "TLPMain"
        Me.TLPMain.Padding = New System.Windows.Forms.Padding(5)
        Me.TLPMain.RowCount = 18
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TLPMain.Size = New System.Drawing.Size(506, 411)
        Me.TLPMain.TabIndex = 3
        '
        'PalTLPLabelCopyrightWarning
        '
        Me.PalTLPLabelCopyrightWarning.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelCopyrightWarning.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.PalTLPLabelCopyrightWarning.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelCopyrightWarning, 3)
        Me.PalTLPLabelCopyrightWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelCopyrightWarning.Location = New System.Drawing.Point(8, 327)
        Me.PalTLPLabelCopyrightWarning.Margin = New System.Windows.Forms.Padding(3, 6, 3, 10)
        Me.PalTLPLabelCopyrightWarning.Name = "PalTLPLabelCopyrightWarning"
        Me.PalTLPLabelCopyrightWarning.Size = New System.Drawing.Size(490, 39)
        Me.PalTLPLabelCopyrightWarning.TabIndex = 21
        Me.PalTLPLabelCopyrightWarning.Text = resources.GetString("PalTLPLabelCopyrightWarning.Text")
        '
        'PalTLPLabelLicenseRegisteredCompany
        '
        Me.PalTLPLabelLicenseRegisteredCompany.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PalTLPLabelLicenseRegisteredCompany.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelLicenseRegisteredCompany.Location = New System.Drawing.Point(423, 220)
        Me.PalTLPLabelLicenseRegisteredCompany.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLicenseRegisteredCompany.Name = "PalTLPLabelLicenseRegisteredCompany"
        Me.PalTLPLabelLicenseRegisteredCompany.Size = New System.Drawing.Size(75, 13)
        Me.PalTLPLabelLicenseRegisteredCompany.TabIndex = 14
        Me.PalTLPLabelLicenseRegisteredCompany.Text = "Company Name"
        '
        'PalTLPLabelLicenseSNCaption
        '
        Me.PalTLPLabelLicenseSNCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelLicenseSNCaption.Location = New System.Drawing.Point(168, 242)
        Me.PalTLPLabelLicenseSNCaption.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLicenseSNCaption.Name = "PalTLPLabelLicenseSNCaption"
        Me.PalTLPLabelLicenseSNCaption.Size = New System.Drawing.Size(21, 13)
        Me.PalTLPLabelLicenseSNCaption.TabIndex = 15
        Me.PalTLPLabelLicenseSNCaption.Text = "S/N:"
        '
        'PalTLPLabelLicenseRegisteredCompanyCaption
        '
        Me.PalTLPLabelLicenseRegisteredCompanyCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelLicenseRegisteredCompanyCaption.Location = New System.Drawing.Point(168, 220)
        Me.PalTLPLabelLicenseRegisteredCompanyCaption.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLicenseRegisteredCompanyCaption.Name = "PalTLPLabelLicenseRegisteredCompanyCaption"
        Me.PalTLPLabelLicenseRegisteredCompanyCaption.Size = New System.Drawing.Size(49, 13)
        Me.PalTLPLabelLicenseRegisteredCompanyCaption.TabIndex = 13
        Me.PalTLPLabelLicenseRegisteredCompanyCaption.Text = "Company:"
        '
        'PalTLPLabelLicenseRegisteredUserCaption
        '
        Me.PalTLPLabelLicenseRegisteredUserCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelLicenseRegisteredUserCaption.Location = New System.Drawing.Point(168, 198)
        Me.PalTLPLabelLicenseRegisteredUserCaption.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLicenseRegisteredUserCaption.Name = "PalTLPLabelLicenseRegisteredUserCaption"
        Me.PalTLPLabelLicenseRegisteredUserCaption.Size = New System.Drawing.Size(31, 13)
        Me.PalTLPLabelLicenseRegisteredUserCaption.TabIndex = 11
        Me.PalTLPLabelLicenseRegisteredUserCaption.Text = "Name:"
        '
        'PalTLPLabelProductName
        '
        Me.PalTLPLabelProductName.Appearance.Font = New System.Drawing.Font("Tahoma", 24.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PalTLPLabelProductName.Appearance.Options.UseFont = True
        Me.PalTLPLabelProductName.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelProductName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelProductName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelProductName, 2)
        Me.PalTLPLabelProductName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelProductName.Location = New System.Drawing.Point(168, 11)
        Me.PalTLPLabelProductName.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelProductName.Name = "PalTLPLabelProductName"
        Me.PalTLPLabelProductName.Size = New System.Drawing.Size(330, 40)
        Me.PalTLPLabelProductName.TabIndex = 4
        Me.PalTLPLabelProductName.Text = "Product Name"
        '
        'PalTLPLabelProductDescription
        '
        Me.PalTLPLabelProductDescription.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelProductDescription.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelProductDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelProductDescription, 2)
        Me.PalTLPLabelProductDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelProductDescription.Location = New System.Drawing.Point(168, 60)
        Me.PalTLPLabelProductDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelProductDescription.Name = "PalTLPLabelProductDescription"
        Me.PalTLPLabelProductDescription.Size = New System.Drawing.Size(330, 13)
        Me.PalTLPLabelProductDescription.TabIndex = 5
        Me.PalTLPLabelProductDescription.Text = "Product Description"
        '
        'PalTLPLabelProductVersion
        '
        Me.PalTLPLabelProductVersion.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelProductVersion.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelProductVersion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelProductVersion, 2)
        Me.PalTLPLabelProductVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelProductVersion.Location = New System.Drawing.Point(168, 82)
        Me.PalTLPLabelProductVersion.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelProductVersion.Name = "PalTLPLabelProductVersion"
        Me.PalTLPLabelProductVersion.Size = New System.Drawing.Size(330, 13)
        Me.PalTLPLabelProductVersion.TabIndex = 6
        Me.PalTLPLabelProductVersion.Text = "Version {0}.{1}.{2} (Build {3})"
        '
        'PalTLPLabelProductEditionOrCopyrightNote
        '
        Me.PalTLPLabelProductEditionOrCopyrightNote.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelProductEditionOrCopyrightNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelProductEditionOrCopyrightNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelProductEditionOrCopyrightNote, 2)
        Me.PalTLPLabelProductEditionOrCopyrightNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelProductEditionOrCopyrightNote.Location = New System.Drawing.Point(168, 104)
        Me.PalTLPLabelProductEditionOrCopyrightNote.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelProductEditionOrCopyrightNote.Name = "PalTLPLabelProductEditionOrCopyrightNote"
        Me.PalTLPLabelProductEditionOrCopyrightNote.Size = New System.Drawing.Size(330, 13)
        Me.PalTLPLabelProductEditionOrCopyrightNote.TabIndex = 7
        Me.PalTLPLabelProductEditionOrCopyrightNote.Text = "Product Edition or Copyright Note"
        '
        'PalTLPLabelCopyrightNote
        '
        Me.PalTLPLabelCopyrightNote.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelCopyrightNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelCopyrightNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelCopyrightNote, 2)
        Me.PalTLPLabelCopyrightNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelCopyrightNote.Location = New System.Drawing.Point(168, 126)
        Me.PalTLPLabelCopyrightNote.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelCopyrightNote.Name = "PalTLPLabelCopyrightNote"
        Me.PalTLPLabelCopyrightNote.Size = New System.Drawing.Size(330, 13)
        Me.PalTLPLabelCopyrightNote.TabIndex = 8
        Me.PalTLPLabelCopyrightNote.Text = "Copyright (c) - Galvator Company, LLC"
        '
        'PalTLPLabelLicenseHeader
        '
        Me.PalTLPLabelLicenseHeader.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelLicenseHeader.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelLicenseHeader.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelLicenseHeader, 2)
        Me.PalTLPLabelLicenseHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelLicenseHeader.Location = New System.Drawing.Point(168, 167)
        Me.PalTLPLabelLicenseHeader.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLicenseHeader.Name = "PalTLPLabelLicenseHeader"
        Me.PalTLPLabelLicenseHeader.Size = New System.Drawing.Size(330, 13)
        Me.PalTLPLabelLicenseHeader.TabIndex = 9
        Me.PalTLPLabelLicenseHeader.Text = "This Product is Licensed to"
        '
        'PalTLPLabelLicenseRegisteredUser
        '
        Me.PalTLPLabelLicenseRegisteredUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PalTLPLabelLicenseRegisteredUser.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelLicenseRegisteredUser.Location = New System.Drawing.Point(446, 198)
        Me.PalTLPLabelLicenseRegisteredUser.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLicenseRegisteredUser.Name = "PalTLPLabelLicenseRegisteredUser"
        Me.PalTLPLabelLicenseRegisteredUser.Size = New System.Drawing.Size(52, 13)
        Me.PalTLPLabelLicenseRegisteredUser.TabIndex = 12
        Me.PalTLPLabelLicenseRegisteredUser.Text = "User Name"
        '
        'SeparatorControl1
        '
        Me.SeparatorControl1.AutoSizeMode = True
        Me.TLPMain.SetColumnSpan(Me.SeparatorControl1, 2)
        Me.SeparatorControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SeparatorControl1.LineAlignment = DevExpress.XtraEditors.Alignment.Center
        Me.SeparatorControl1.Location = New System.Drawing.Point(168, 186)
        Me.SeparatorControl1.Name = "SeparatorControl1"
        Me.SeparatorControl1.Padding = New System.Windows.Forms.Padding(1)
        Me.SeparatorControl1.Size = New System.Drawing.Size(330, 3)
        Me.SeparatorControl1.TabIndex = 10
        '
        'PalTLPLabelTrialMessage
        '
        Me.PalTLPLabelTrialMessage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TLPMain.SetColumnSpan(Me.PalTLPLabelTrialMessage, 2)
        Me.PalTLPLabelTrialMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelTrialMessage.Location = New System.Drawing.Point(168, 266)
        Me.PalTLPLabelTrialMessage.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelTrialMessage.Name = "PalTLPLabelTrialMessage"
        Me.PalTLPLabelTrialMessage.Size = New System.Drawing.Size(330, 78)
        Me.PalTLPLabelTrialMessage.TabIndex = 18
        Me.PalTLPLabelTrialMessage.Text = "Thank you for evaluating @RISK." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "To buy @RISK, click the 'License Manager' button below. For additional info" & _
    "rmation please visit cydavio.com." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Trial versions are for evaluation purposes only."
        '
        'PalTLPLabelDaysUntilExpirationCaption
        '
        Me.PalTLPLabelDaysUntilExpirationCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelDaysUntilExpirationCaption.Location = New System.Drawing.Point(168, 353)
        Me.PalTLPLabelDaysUntilExpirationCaption.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDaysUntilExpirationCaption.Name = "PalTLPLabelDaysUntilExpirationCaption"
        Me.PalTLPLabelDaysUntilExpirationCaption.Size = New System.Drawing.Size(131, 13)
        Me.PalTLPLabelDaysUntilExpirationCaption.TabIndex = 19
        Me.PalTLPLabelDaysUntilExpirationCaption.Text = "Evaluation Time Remaining:"
        '
        'PalTLPLabelDaysUntilExpiration
        '
        Me.PalTLPLabelDaysUntilExpiration.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PalTLPLabelDaysUntilExpiration.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelDaysUntilExpiration.Location = New System.Drawing.Point(455, 353)
        Me.PalTLPLabelDaysUntilExpiration.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDaysUntilExpiration.Name = "PalTLPLabelDaysUntilExpiration"
        Me.PalTLPLabelDaysUntilExpiration.Size = New System.Drawing.Size(43, 13)
        Me.PalTLPLabelDaysUntilExpiration.TabIndex = 20
        Me.PalTLPLabelDaysUntilExpiration.Text = "{0} Days"
        '
        'PalTextLicenseSN
        '
        Me.PalTextLicenseSN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextLicenseSN.Location = New System.Drawing.Point(302, 239)
        Me.PalTextLicenseSN.Name = "PalTextLicenseSN"
        Me.PalTextLicenseSN.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.PalTextLicenseSN.Properties.Appearance.Options.UseBackColor = True
        Me.PalTextLicenseSN.Properties.Appearance.Options.UseTextOptions = True
        Me.PalTextLicenseSN.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PalTextLicenseSN.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalTextLicenseSN.Properties.ReadOnly = True
        Me.PalTextLicenseSN.Size = New System.Drawing.Size(196, 18)
        Me.PalTextLicenseSN.TabIndex = 16
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TLPMain.SetColumnSpan(Me.TableLayoutPanel1, 2)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonLicenseManager, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonOK, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(165, 376)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(336, 30)
        Me.TableLayoutPanel1.TabIndex = 22
        '
        'ButtonLicenseManager
        '
        Me.ButtonLicenseManager.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonLicenseManager.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonLicenseManager.Location = New System.Drawing.Point(3, 3)
        Me.ButtonLicenseManager.Name = "ButtonLicenseManager"
        Me.ButtonLicenseManager.Size = New System.Drawing.Size(162, 24)
        Me.ButtonLicenseManager.TabIndex = 23
        Me.ButtonLicenseManager.Text = "&License Manager..."
        '
        'ButtonOK
        '
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonOK.Location = New System.Drawing.Point(171, 3)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(162, 24)
        Me.ButtonOK.TabIndex = 24
        Me.ButtonOK.Text = "&OK"
        '
        'DXPanelMain
        '
        Me.DXPanelMain.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelMain.Controls.Add(Me.TLPMain)
        Me.DXPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.DXPanelMain.Name = "DXPanelMain"
        Me.DXPanelMain.Size = New System.Drawing.Size(506, 411)
        Me.DXPanelMain.TabIndex = 2
        '
        'AboutDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(506, 411)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.Text = "About"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPMain.ResumeLayout(False)
        Me.TLPMain.PerformLayout()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextLicenseSN.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelProductName As PalTLPLabel
    Friend WithEvents PalTLPLabelProductDescription As PalTLPLabel
    Friend WithEvents PalTLPLabelProductVersion As PalTLPLabel
    Friend WithEvents PalTLPLabelProductEditionOrCopyrightNote As PalTLPLabel
    Friend WithEvents PalTLPLabelCopyrightNote As PalTLPLabel
    Friend WithEvents PalTLPLabelLicenseRegisteredUserCaption As PalTLPLabel
    Friend WithEvents PalTLPLabelLicenseRegisteredCompanyCaption As PalTLPLabel
    Friend WithEvents PalTLPLabelLicenseSNCaption As PalTLPLabel
    Friend WithEvents PalTLPLabelLicenseRegisteredUser As PalTLPLabel
    Friend WithEvents PalTLPLabelLicenseRegisteredCompany As PalTLPLabel
    Friend WithEvents PalTLPLabelLicenseHeader As PalTLPLabel
    Friend WithEvents SeparatorControl1 As SeparatorControl
    Friend WithEvents PalTLPLabelTrialMessage As PalTLPLabel
    Friend WithEvents PalTLPLabelDaysUntilExpirationCaption As PalTLPLabel
    Friend WithEvents PalTLPLabelDaysUntilExpiration As PalTLPLabel
    Friend WithEvents ButtonLicenseManager As SimpleButton
    Friend WithEvents ButtonOK As SimpleButton
    Protected WithEvents DXPanelMain As PanelControl
    Friend WithEvents PalTLPLabelCopyrightWarning As PalTLPLabel
    Friend WithEvents PalTextLicenseSN As PalTextEdit
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
End Class
