<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerOptionsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupBorrowingCryptlex = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelBorrowingCryptlex = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextMaxBorrowingPeriodCryptlex = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalComboConcurrentBorrowingLimitCryptlex = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXCheckBorrowingAllowedCryptlex = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckBorrowingNotAllowedCryptlex = New DevExpress.XtraEditors.CheckEdit()
        Me.PalGroupCryptlexCommunication = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelCryptlexAPIKey = New DevExpress.XtraEditors.LabelControl()
        Me.PalTextCryptlexAPIKey = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXLabelCryptlexPort = New DevExpress.XtraEditors.LabelControl()
        Me.PalTextCryptlexPort = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextServerName = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalGroupBorrowing = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckBorrowingAllowed = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextMaxBorrowingPeriod = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXCheckBorrowingNotAllowed = New DevExpress.XtraEditors.CheckEdit()
        Me.PalGroupVDPort = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckSpecificVDPort = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextSpecificVDPort = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXCheckDynamicVDPort = New DevExpress.XtraEditors.CheckEdit()
        Me.PalGroupLmgrdPort = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckSpecificLmgrdPort = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextSpecificLmgrdPort = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXCheckDynamicLmgrdPort = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLabelServerName = New DevExpress.XtraEditors.LabelControl()
        Me.TimerFirstUpdate = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanelMain.SuspendLayout()
        CType(Me.PalGroupBorrowingCryptlex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupBorrowingCryptlex.SuspendLayout()
        Me.TableLayoutPanelBorrowingCryptlex.SuspendLayout()
        CType(Me.PalTextMaxBorrowingPeriodCryptlex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboConcurrentBorrowingLimitCryptlex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckBorrowingAllowedCryptlex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckBorrowingNotAllowedCryptlex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupCryptlexCommunication, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupCryptlexCommunication.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.PalTextCryptlexAPIKey.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextCryptlexPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextServerName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupBorrowing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupBorrowing.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.DXCheckBorrowingAllowed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextMaxBorrowingPeriod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckBorrowingNotAllowed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupVDPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupVDPort.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.DXCheckSpecificVDPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextSpecificVDPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckDynamicVDPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupLmgrdPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupLmgrdPort.SuspendLayout()
        Me.TableLayoutPanelFilter.SuspendLayout()
        CType(Me.DXCheckSpecificLmgrdPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextSpecificLmgrdPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckDynamicLmgrdPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 579)
        Me.DXPanelBottom.Size = New System.Drawing.Size(331, 24)
        Me.DXPanelBottom.TabIndex = 43
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(331, 569)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(341, 608)
        '
        'TableLayoutPanelMain
        '
        Me.TableLayoutPanelMain.AutoSize = True
        Me.TableLayoutPanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelMain.ColumnCount = 2
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupBorrowingCryptlex, 0, 5)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupCryptlexCommunication, 0, 3)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalTextServerName, 1, 0)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupBorrowing, 0, 4)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupVDPort, 0, 2)
        Me.TableLayoutPanelMain.Controls.Add(Me.PalGroupLmgrdPort, 0, 1)
        Me.TableLayoutPanelMain.Controls.Add(Me.DXLabelServerName, 0, 0)
        Me.TableLayoutPanelMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelMain.Name = "TableLayoutPanelMain"
        Me.TableLayoutPanelMain.RowCount = 6
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.TableLayoutPanelMain.Size = New System.Drawing.Size(331, 564)
        Me.TableLayoutPanelMain.TabIndex = 3
        '
        'PalGroupBorrowingCryptlex
        '
        Me.PalGroupBorrowingCryptlex.AutoSize = True
        Me.PalGroupBorrowingCryptlex.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelMain.SetColumnSpan(Me.PalGroupBorrowingCryptlex, 2)
        Me.PalGroupBorrowingCryptlex.Controls.Add(Me.TableLayoutPanelBorrowingCryptlex)
        Me.PalGroupBorrowingCryptlex.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupBorrowingCryptlex.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupBorrowingCryptlex.Location = New System.Drawing.Point(0, 424)
        Me.PalGroupBorrowingCryptlex.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupBorrowingCryptlex.Name = "PalGroupBorrowingCryptlex"
        Me.PalGroupBorrowingCryptlex.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupBorrowingCryptlex.Size = New System.Drawing.Size(331, 140)
        Me.PalGroupBorrowingCryptlex.TabIndex = 33
        Me.PalGroupBorrowingCryptlex.Text = "Borrowing for Off-Network Use"
        '
        'TableLayoutPanelBorrowingCryptlex
        '
        Me.TableLayoutPanelBorrowingCryptlex.AutoSize = True
        Me.TableLayoutPanelBorrowingCryptlex.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelBorrowingCryptlex.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelBorrowingCryptlex.ColumnCount = 3
        Me.TableLayoutPanelBorrowingCryptlex.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.TableLayoutPanelBorrowingCryptlex.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TableLayoutPanelBorrowingCryptlex.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanelBorrowingCryptlex.Controls.Add(Me.PalTLPLabelMaxBorrowingPeriodCryptlex, 1, 3)
        Me.TableLayoutPanelBorrowingCryptlex.Controls.Add(Me.PalTLPLabelConcurrentBorrowingLimitCryptlex, 1, 2)
        Me.TableLayoutPanelBorrowingCryptlex.Controls.Add(Me.PalTextMaxBorrowingPeriodCryptlex, 2, 3)
        Me.TableLayoutPanelBorrowingCryptlex.Controls.Add(Me.PalComboConcurrentBorrowingLimitCryptlex, 2, 2)
        Me.TableLayoutPanelBorrowingCryptlex.Controls.Add(Me.DXCheckBorrowingAllowedCryptlex, 0, 1)
        Me.TableLayoutPanelBorrowingCryptlex.Controls.Add(Me.DXCheckBorrowingNotAllowedCryptlex, 0, 0)
        Me.TableLayoutPanelBorrowingCryptlex.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelBorrowingCryptlex.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelBorrowingCryptlex.Name = "TableLayoutPanelBorrowingCryptlex"
        Me.TableLayoutPanelBorrowingCryptlex.RowCount = 4
        Me.TableLayoutPanelBorrowingCryptlex.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelBorrowingCryptlex.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelBorrowingCryptlex.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelBorrowingCryptlex.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelBorrowingCryptlex.Size = New System.Drawing.Size(313, 108)
        Me.TableLayoutPanelBorrowingCryptlex.TabIndex = 34
        '
        'PalTLPLabelMaxBorrowingPeriodCryptlex
        '
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.Location = New System.Drawing.Point(18, 88)
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.Name = "PalTLPLabelMaxBorrowingPeriodCryptlex"
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.Size = New System.Drawing.Size(197, 17)
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.TabIndex = 40
        Me.PalTLPLabelMaxBorrowingPeriodCryptlex.Text = "&Maximum Period (Days)"
        '
        'PalTLPLabelConcurrentBorrowingLimitCryptlex
        '
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.Location = New System.Drawing.Point(18, 58)
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.Name = "PalTLPLabelConcurrentBorrowingLimitCryptlex"
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.Size = New System.Drawing.Size(197, 21)
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.TabIndex = 37
        Me.PalTLPLabelConcurrentBorrowingLimitCryptlex.Text = "&Limit on Number of Users"
        '
        'PalTextMaxBorrowingPeriodCryptlex
        '
        Me.PalTextMaxBorrowingPeriodCryptlex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextMaxBorrowingPeriodCryptlex.Location = New System.Drawing.Point(221, 85)
        Me.PalTextMaxBorrowingPeriodCryptlex.Name = "PalTextMaxBorrowingPeriodCryptlex"
        Me.PalTextMaxBorrowingPeriodCryptlex.Size = New System.Drawing.Size(89, 20)
        Me.PalTextMaxBorrowingPeriodCryptlex.TabIndex = 41
        '
        'PalComboConcurrentBorrowingLimitCryptlex
        '
        Me.PalComboConcurrentBorrowingLimitCryptlex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboConcurrentBorrowingLimitCryptlex.Location = New System.Drawing.Point(221, 59)
        Me.PalComboConcurrentBorrowingLimitCryptlex.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.PalComboConcurrentBorrowingLimitCryptlex.Name = "PalComboConcurrentBorrowingLimitCryptlex"
        Me.PalComboConcurrentBorrowingLimitCryptlex.Properties.AutoComplete = False
        Me.PalComboConcurrentBorrowingLimitCryptlex.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboConcurrentBorrowingLimitCryptlex.Size = New System.Drawing.Size(89, 20)
        Me.PalComboConcurrentBorrowingLimitCryptlex.TabIndex = 38
        '
        'DXCheckBorrowingAllowedCryptlex
        '
        Me.TableLayoutPanelBorrowingCryptlex.SetColumnSpan(Me.DXCheckBorrowingAllowedCryptlex, 2)
        Me.DXCheckBorrowingAllowedCryptlex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckBorrowingAllowedCryptlex.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckBorrowingAllowedCryptlex.Name = "DXCheckBorrowingAllowedCryptlex"
        Me.DXCheckBorrowingAllowedCryptlex.Properties.Caption = "&Allowed"
        Me.DXCheckBorrowingAllowedCryptlex.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckBorrowingAllowedCryptlex.Properties.RadioGroupIndex = 3
        Me.DXCheckBorrowingAllowedCryptlex.Size = New System.Drawing.Size(212, 20)
        Me.DXCheckBorrowingAllowedCryptlex.TabIndex = 36
        Me.DXCheckBorrowingAllowedCryptlex.TabStop = False
        '
        'DXCheckBorrowingNotAllowedCryptlex
        '
        Me.TableLayoutPanelBorrowingCryptlex.SetColumnSpan(Me.DXCheckBorrowingNotAllowedCryptlex, 2)
        Me.DXCheckBorrowingNotAllowedCryptlex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckBorrowingNotAllowedCryptlex.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckBorrowingNotAllowedCryptlex.Name = "DXCheckBorrowingNotAllowedCryptlex"
        Me.DXCheckBorrowingNotAllowedCryptlex.Properties.Caption = "Not Allowed"
        Me.DXCheckBorrowingNotAllowedCryptlex.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckBorrowingNotAllowedCryptlex.Properties.RadioGroupIndex = 3
        Me.DXCheckBorrowingNotAllowedCryptlex.Size = New System.Drawing.Size(212, 20)
        Me.DXCheckBorrowingNotAllowedCryptlex.TabIndex = 35
        Me.DXCheckBorrowingNotAllowedCryptlex.TabStop = False
        '
        'PalGroupCryptlexCommunication
        '
        Me.PalGroupCryptlexCommunication.AutoSize = True
        Me.PalGroupCryptlexCommunication.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelMain.SetColumnSpan(Me.PalGroupCryptlexCommunication, 2)
        Me.PalGroupCryptlexCommunication.Controls.Add(Me.TableLayoutPanel4)
        Me.PalGroupCryptlexCommunication.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupCryptlexCommunication.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupCryptlexCommunication.Location = New System.Drawing.Point(0, 230)
        Me.PalGroupCryptlexCommunication.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupCryptlexCommunication.Name = "PalGroupCryptlexCommunication"
        Me.PalGroupCryptlexCommunication.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupCryptlexCommunication.Size = New System.Drawing.Size(331, 87)
        Me.PalGroupCryptlexCommunication.TabIndex = 19
        Me.PalGroupCryptlexCommunication.Text = "Communications (lexfloatserver)"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.DXLabelCryptlexAPIKey, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTextCryptlexAPIKey, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.DXLabelCryptlexPort, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.PalTextCryptlexPort, 1, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(313, 52)
        Me.TableLayoutPanel4.TabIndex = 20
        '
        'DXLabelCryptlexAPIKey
        '
        Me.DXLabelCryptlexAPIKey.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelCryptlexAPIKey.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelCryptlexAPIKey.Name = "DXLabelCryptlexAPIKey"
        Me.DXLabelCryptlexAPIKey.Size = New System.Drawing.Size(150, 20)
        Me.DXLabelCryptlexAPIKey.TabIndex = 21
        Me.DXLabelCryptlexAPIKey.Text = "API &Key"
        '
        'PalTextCryptlexAPIKey
        '
        Me.TableLayoutPanel4.SetColumnSpan(Me.PalTextCryptlexAPIKey, 2)
        Me.PalTextCryptlexAPIKey.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextCryptlexAPIKey.Location = New System.Drawing.Point(159, 3)
        Me.PalTextCryptlexAPIKey.Name = "PalTextCryptlexAPIKey"
        Me.PalTextCryptlexAPIKey.Size = New System.Drawing.Size(151, 20)
        Me.PalTextCryptlexAPIKey.TabIndex = 22
        '
        'DXLabelCryptlexPort
        '
        Me.DXLabelCryptlexPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelCryptlexPort.Location = New System.Drawing.Point(3, 29)
        Me.DXLabelCryptlexPort.Name = "DXLabelCryptlexPort"
        Me.DXLabelCryptlexPort.Size = New System.Drawing.Size(150, 20)
        Me.DXLabelCryptlexPort.TabIndex = 24
        Me.DXLabelCryptlexPort.Text = "&Communication Port"
        '
        'PalTextCryptlexPort
        '
        Me.PalTextCryptlexPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextCryptlexPort.Location = New System.Drawing.Point(159, 29)
        Me.PalTextCryptlexPort.Name = "PalTextCryptlexPort"
        Me.PalTextCryptlexPort.Size = New System.Drawing.Size(72, 20)
        Me.PalTextCryptlexPort.TabIndex = 25
        '
        'PalTextServerName
        '
        Me.PalTextServerName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextServerName.Enabled = False
        Me.PalTextServerName.Location = New System.Drawing.Point(78, 3)
        Me.PalTextServerName.Name = "PalTextServerName"
        Me.PalTextServerName.Size = New System.Drawing.Size(250, 20)
        Me.PalTextServerName.TabIndex = 5
        '
        'PalGroupBorrowing
        '
        Me.PalGroupBorrowing.AutoSize = True
        Me.PalGroupBorrowing.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelMain.SetColumnSpan(Me.PalGroupBorrowing, 2)
        Me.PalGroupBorrowing.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupBorrowing.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupBorrowing.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupBorrowing.Location = New System.Drawing.Point(0, 327)
        Me.PalGroupBorrowing.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupBorrowing.Name = "PalGroupBorrowing"
        Me.PalGroupBorrowing.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupBorrowing.Size = New System.Drawing.Size(331, 87)
        Me.PalGroupBorrowing.TabIndex = 27
        Me.PalGroupBorrowing.Text = "Borrowing for Off-Network Use"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.DXCheckBorrowingAllowed, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTextMaxBorrowingPeriod, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.DXCheckBorrowingNotAllowed, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(313, 52)
        Me.TableLayoutPanel3.TabIndex = 28
        '
        'DXCheckBorrowingAllowed
        '
        Me.DXCheckBorrowingAllowed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckBorrowingAllowed.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckBorrowingAllowed.Name = "DXCheckBorrowingAllowed"
        Me.DXCheckBorrowingAllowed.Properties.Caption = "&Allowed: Maximum Period (Days)"
        Me.DXCheckBorrowingAllowed.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckBorrowingAllowed.Properties.RadioGroupIndex = 3
        Me.DXCheckBorrowingAllowed.Size = New System.Drawing.Size(228, 20)
        Me.DXCheckBorrowingAllowed.TabIndex = 30
        Me.DXCheckBorrowingAllowed.TabStop = False
        '
        'PalTextMaxBorrowingPeriod
        '
        Me.PalTextMaxBorrowingPeriod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextMaxBorrowingPeriod.Location = New System.Drawing.Point(237, 29)
        Me.PalTextMaxBorrowingPeriod.Name = "PalTextMaxBorrowingPeriod"
        Me.PalTextMaxBorrowingPeriod.Size = New System.Drawing.Size(73, 20)
        Me.PalTextMaxBorrowingPeriod.TabIndex = 31
        '
        'DXCheckBorrowingNotAllowed
        '
        Me.DXCheckBorrowingNotAllowed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckBorrowingNotAllowed.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckBorrowingNotAllowed.Name = "DXCheckBorrowingNotAllowed"
        Me.DXCheckBorrowingNotAllowed.Properties.Caption = "Not Allowed"
        Me.DXCheckBorrowingNotAllowed.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckBorrowingNotAllowed.Properties.RadioGroupIndex = 3
        Me.DXCheckBorrowingNotAllowed.Size = New System.Drawing.Size(228, 20)
        Me.DXCheckBorrowingNotAllowed.TabIndex = 29
        Me.DXCheckBorrowingNotAllowed.TabStop = False
        '
        'PalGroupVDPort
        '
        Me.PalGroupVDPort.AutoSize = True
        Me.PalGroupVDPort.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelMain.SetColumnSpan(Me.PalGroupVDPort, 2)
        Me.PalGroupVDPort.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupVDPort.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupVDPort.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupVDPort.Location = New System.Drawing.Point(0, 133)
        Me.PalGroupVDPort.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupVDPort.Name = "PalGroupVDPort"
        Me.PalGroupVDPort.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupVDPort.Size = New System.Drawing.Size(331, 87)
        Me.PalGroupVDPort.TabIndex = 13
        Me.PalGroupVDPort.Text = "Communications Port Number (Vendor Daemon)"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.DXCheckSpecificVDPort, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTextSpecificVDPort, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DXCheckDynamicVDPort, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(313, 52)
        Me.TableLayoutPanel2.TabIndex = 14
        '
        'DXCheckSpecificVDPort
        '
        Me.DXCheckSpecificVDPort.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckSpecificVDPort.Name = "DXCheckSpecificVDPort"
        Me.DXCheckSpecificVDPort.Properties.Caption = "S&pecific Port"
        Me.DXCheckSpecificVDPort.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckSpecificVDPort.Properties.RadioGroupIndex = 2
        Me.DXCheckSpecificVDPort.Size = New System.Drawing.Size(109, 20)
        Me.DXCheckSpecificVDPort.TabIndex = 16
        Me.DXCheckSpecificVDPort.TabStop = False
        '
        'PalTextSpecificVDPort
        '
        Me.PalTextSpecificVDPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextSpecificVDPort.Location = New System.Drawing.Point(237, 29)
        Me.PalTextSpecificVDPort.Name = "PalTextSpecificVDPort"
        Me.PalTextSpecificVDPort.Size = New System.Drawing.Size(73, 20)
        Me.PalTextSpecificVDPort.TabIndex = 17
        '
        'DXCheckDynamicVDPort
        '
        Me.DXCheckDynamicVDPort.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckDynamicVDPort.Name = "DXCheckDynamicVDPort"
        Me.DXCheckDynamicVDPort.Properties.Caption = "Dynamic"
        Me.DXCheckDynamicVDPort.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckDynamicVDPort.Properties.RadioGroupIndex = 2
        Me.DXCheckDynamicVDPort.Size = New System.Drawing.Size(75, 20)
        Me.DXCheckDynamicVDPort.TabIndex = 15
        Me.DXCheckDynamicVDPort.TabStop = False
        '
        'PalGroupLmgrdPort
        '
        Me.PalGroupLmgrdPort.AutoSize = True
        Me.PalGroupLmgrdPort.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelMain.SetColumnSpan(Me.PalGroupLmgrdPort, 2)
        Me.PalGroupLmgrdPort.Controls.Add(Me.TableLayoutPanelFilter)
        Me.PalGroupLmgrdPort.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupLmgrdPort.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupLmgrdPort.Location = New System.Drawing.Point(0, 36)
        Me.PalGroupLmgrdPort.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupLmgrdPort.Name = "PalGroupLmgrdPort"
        Me.PalGroupLmgrdPort.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupLmgrdPort.Size = New System.Drawing.Size(331, 87)
        Me.PalGroupLmgrdPort.TabIndex = 7
        Me.PalGroupLmgrdPort.Text = "Communications Port Number (lmgrd)"
        '
        'TableLayoutPanelFilter
        '
        Me.TableLayoutPanelFilter.AutoSize = True
        Me.TableLayoutPanelFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelFilter.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelFilter.ColumnCount = 2
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelFilter.Controls.Add(Me.DXCheckSpecificLmgrdPort, 0, 1)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextSpecificLmgrdPort, 1, 1)
        Me.TableLayoutPanelFilter.Controls.Add(Me.DXCheckDynamicLmgrdPort, 0, 0)
        Me.TableLayoutPanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelFilter.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelFilter.Name = "TableLayoutPanelFilter"
        Me.TableLayoutPanelFilter.RowCount = 2
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.Size = New System.Drawing.Size(313, 52)
        Me.TableLayoutPanelFilter.TabIndex = 8
        '
        'DXCheckSpecificLmgrdPort
        '
        Me.DXCheckSpecificLmgrdPort.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckSpecificLmgrdPort.Name = "DXCheckSpecificLmgrdPort"
        Me.DXCheckSpecificLmgrdPort.Properties.Caption = "S&pecific Port"
        Me.DXCheckSpecificLmgrdPort.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckSpecificLmgrdPort.Properties.RadioGroupIndex = 1
        Me.DXCheckSpecificLmgrdPort.Size = New System.Drawing.Size(109, 20)
        Me.DXCheckSpecificLmgrdPort.TabIndex = 10
        Me.DXCheckSpecificLmgrdPort.TabStop = False
        '
        'PalTextSpecificLmgrdPort
        '
        Me.PalTextSpecificLmgrdPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextSpecificLmgrdPort.Location = New System.Drawing.Point(237, 29)
        Me.PalTextSpecificLmgrdPort.Name = "PalTextSpecificLmgrdPort"
        Me.PalTextSpecificLmgrdPort.Size = New System.Drawing.Size(73, 20)
        Me.PalTextSpecificLmgrdPort.TabIndex = 11
        '
        'DXCheckDynamicLmgrdPort
        '
        Me.DXCheckDynamicLmgrdPort.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckDynamicLmgrdPort.Name = "DXCheckDynamicLmgrdPort"
        Me.DXCheckDynamicLmgrdPort.Properties.Caption = "Dynamic"
        Me.DXCheckDynamicLmgrdPort.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.DXCheckDynamicLmgrdPort.Properties.RadioGroupIndex = 1
        Me.DXCheckDynamicLmgrdPort.Size = New System.Drawing.Size(75, 20)
        Me.DXCheckDynamicLmgrdPort.TabIndex = 9
        Me.DXCheckDynamicLmgrdPort.TabStop = False
        '
        'DXLabelServerName
        '
        Me.DXLabelServerName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelServerName.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelServerName.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me.DXLabelServerName.Name = "DXLabelServerName"
        Me.DXLabelServerName.Size = New System.Drawing.Size(62, 20)
        Me.DXLabelServerName.TabIndex = 4
        Me.DXLabelServerName.Text = "Server Name"
        '
        'TimerFirstUpdate
        '
        Me.TimerFirstUpdate.Interval = 200
        '
        'ServerOptionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(341, 608)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ServerOptionsDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanelMain.ResumeLayout(False)
        Me.TableLayoutPanelMain.PerformLayout()
        CType(Me.PalGroupBorrowingCryptlex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupBorrowingCryptlex.ResumeLayout(False)
        Me.PalGroupBorrowingCryptlex.PerformLayout()
        Me.TableLayoutPanelBorrowingCryptlex.ResumeLayout(False)
        Me.TableLayoutPanelBorrowingCryptlex.PerformLayout()
        CType(Me.PalTextMaxBorrowingPeriodCryptlex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboConcurrentBorrowingLimitCryptlex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckBorrowingAllowedCryptlex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckBorrowingNotAllowedCryptlex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupCryptlexCommunication, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupCryptlexCommunication.ResumeLayout(False)
        Me.PalGroupCryptlexCommunication.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.PalTextCryptlexAPIKey.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextCryptlexPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextServerName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupBorrowing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupBorrowing.ResumeLayout(False)
        Me.PalGroupBorrowing.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        CType(Me.DXCheckBorrowingAllowed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextMaxBorrowingPeriod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckBorrowingNotAllowed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupVDPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupVDPort.ResumeLayout(False)
        Me.PalGroupVDPort.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.DXCheckSpecificVDPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextSpecificVDPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDynamicVDPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupLmgrdPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupLmgrdPort.ResumeLayout(False)
        Me.PalGroupLmgrdPort.PerformLayout()
        Me.TableLayoutPanelFilter.ResumeLayout(False)
        CType(Me.DXCheckSpecificLmgrdPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextSpecificLmgrdPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDynamicLmgrdPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupBorrowing As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckBorrowingAllowed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextMaxBorrowingPeriod As CoreUI.PalTextEdit
    Friend WithEvents DXCheckBorrowingNotAllowed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalGroupVDPort As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckSpecificVDPort As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextSpecificVDPort As CoreUI.PalTextEdit
    Friend WithEvents DXCheckDynamicVDPort As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalGroupLmgrdPort As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelFilter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckSpecificLmgrdPort As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextSpecificLmgrdPort As CoreUI.PalTextEdit
    Friend WithEvents DXCheckDynamicLmgrdPort As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextServerName As CoreUI.PalTextEdit
    Friend WithEvents DXLabelServerName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalGroupCryptlexCommunication As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTextCryptlexPort As CoreUI.PalTextEdit
    Friend WithEvents PalTextCryptlexAPIKey As CoreUI.PalTextEdit
    Friend WithEvents DXLabelCryptlexPort As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelCryptlexAPIKey As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TimerFirstUpdate As Timer
    Friend WithEvents PalGroupBorrowingCryptlex As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelBorrowingCryptlex As TableLayoutPanel
    Friend WithEvents DXCheckBorrowingAllowedCryptlex As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckBorrowingNotAllowedCryptlex As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextMaxBorrowingPeriodCryptlex As CoreUI.PalTextEdit
    Friend WithEvents PalComboConcurrentBorrowingLimitCryptlex As CoreUI.PalComboEdit
    Friend WithEvents PalTLPLabelConcurrentBorrowingLimitCryptlex As CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMaxBorrowingPeriodCryptlex As CoreUI.PalTLPLabel
End Class
