<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WelcomeScreen
    Inherits Galvator.DT.CoreUI.GalvatorForm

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
        Me.TimerImageSlider = New System.Windows.Forms.Timer(Me.components)
        Me.TLPMain = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckShowAtStartUp = New DevExpress.XtraEditors.CheckEdit()
        Me.DXPictureEditLogo = New DevExpress.XtraEditors.PictureEdit()
        Me.DXPictureEditLeft = New DevExpress.XtraEditors.PictureEdit()
        Me.DXPictureEditRight = New DevExpress.XtraEditors.PictureEdit()
        Me.TLPMenu = New System.Windows.Forms.TableLayoutPanel()
        Me.DXHLabelRecentFile5 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXHLabelRecentFile4 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXHLabelRecentFile3 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXHLabelRecentFile2 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXHLabelRecentFile1 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXLabelRecentFiles = New DevExpress.XtraEditors.LabelControl()
        Me.DXHLabelResource1 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXHLabelResource2 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXHLabelResource3 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DXLabelResources = New DevExpress.XtraEditors.LabelControl()
        Me.PanelImageSlider = New System.Windows.Forms.Panel()
        Me.DXRadioGroupSliderPager = New DevExpress.XtraEditors.RadioGroup()
        Me.DXImageSliderBanner = New DevExpress.XtraEditors.Controls.ImageSlider()
        Me.WebBrowserDynamicContent = New System.Windows.Forms.WebBrowser()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPMain.SuspendLayout()
        CType(Me.DXCheckShowAtStartUp.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPictureEditLogo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPictureEditLeft.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPictureEditRight.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPMenu.SuspendLayout()
        Me.PanelImageSlider.SuspendLayout()
        CType(Me.DXRadioGroupSliderPager.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXImageSliderBanner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.TLPMain)
        Me.DXPanelRoot.Size = New System.Drawing.Size(718, 577)
        Me.DXPanelRoot.TabIndex = 1
        '
        'TimerImageSlider
        '
        Me.TimerImageSlider.Interval = 500
        '
        'TLPMain
        '
        Me.TLPMain.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TLPMain.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TLPMain.ColumnCount = 5
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPMain.Controls.Add(Me.DXCheckShowAtStartUp, 2, 5)
        Me.TLPMain.Controls.Add(Me.DXPictureEditLogo, 0, 0)
        Me.TLPMain.Controls.Add(Me.DXPictureEditLeft, 2, 2)
        Me.TLPMain.Controls.Add(Me.DXPictureEditRight, 4, 2)
        Me.TLPMain.Controls.Add(Me.TLPMenu, 2, 4)
        Me.TLPMain.Controls.Add(Me.PanelImageSlider, 0, 2)
        Me.TLPMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPMain.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPMain.Name = "TLPMain"
        Me.TLPMain.Padding = New System.Windows.Forms.Padding(15)
        Me.TLPMain.RowCount = 6
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.Size = New System.Drawing.Size(718, 577)
        Me.TLPMain.TabIndex = 2
        '
        'DXCheckShowAtStartUp
        '
        Me.TLPMain.SetColumnSpan(Me.DXCheckShowAtStartUp, 3)
        Me.DXCheckShowAtStartUp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXCheckShowAtStartUp.Location = New System.Drawing.Point(375, 542)
        Me.DXCheckShowAtStartUp.Margin = New System.Windows.Forms.Padding(0)
        Me.DXCheckShowAtStartUp.Name = "DXCheckShowAtStartUp"
        Me.DXCheckShowAtStartUp.Properties.Appearance.Options.UseTextOptions = True
        Me.DXCheckShowAtStartUp.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.DXCheckShowAtStartUp.Properties.Caption = "Show Welcome Screen at Startup"
        Me.DXCheckShowAtStartUp.Properties.GlyphVerticalAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.DXCheckShowAtStartUp.Size = New System.Drawing.Size(328, 20)
        Me.DXCheckShowAtStartUp.TabIndex = 27
        '
        'DXPictureEditLogo
        '
        Me.DXPictureEditLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TLPMain.SetColumnSpan(Me.DXPictureEditLogo, 5)
        Me.DXPictureEditLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPictureEditLogo.EditValue = My.Resources.WelcomeDialogRiskBanner
        Me.DXPictureEditLogo.Location = New System.Drawing.Point(15, 15)
        Me.DXPictureEditLogo.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPictureEditLogo.Name = "DXPictureEditLogo"
        Me.DXPictureEditLogo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXPictureEditLogo.Properties.Appearance.Options.UseBackColor = True
        Me.DXPictureEditLogo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPictureEditLogo.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.DXPictureEditLogo.Size = New System.Drawing.Size(688, 122)
        Me.DXPictureEditLogo.TabIndex = 3
        '
        'DXPictureEditLeft
        '
        Me.DXPictureEditLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPictureEditLeft.Location = New System.Drawing.Point(375, 147)
        Me.DXPictureEditLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPictureEditLeft.Name = "DXPictureEditLeft"
        Me.DXPictureEditLeft.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXPictureEditLeft.Properties.Appearance.Options.UseBackColor = True
        Me.DXPictureEditLeft.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPictureEditLeft.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.DXPictureEditLeft.Size = New System.Drawing.Size(160, 128)
        Me.DXPictureEditLeft.TabIndex = 9
        '
        'DXPictureEditRight
        '
        Me.DXPictureEditRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPictureEditRight.Location = New System.Drawing.Point(543, 147)
        Me.DXPictureEditRight.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPictureEditRight.Name = "DXPictureEditRight"
        Me.DXPictureEditRight.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXPictureEditRight.Properties.Appearance.Options.UseBackColor = True
        Me.DXPictureEditRight.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPictureEditRight.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.DXPictureEditRight.Size = New System.Drawing.Size(160, 128)
        Me.DXPictureEditRight.TabIndex = 12
        '
        'TLPMenu
        '
        Me.TLPMenu.AutoSize = True
        Me.TLPMenu.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPMenu.ColumnCount = 1
        Me.TLPMain.SetColumnSpan(Me.TLPMenu, 3)
        Me.TLPMenu.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPMenu.Controls.Add(Me.DXHLabelRecentFile5, 0, 5)
        Me.TLPMenu.Controls.Add(Me.DXHLabelRecentFile4, 0, 4)
        Me.TLPMenu.Controls.Add(Me.DXHLabelRecentFile3, 0, 3)
        Me.TLPMenu.Controls.Add(Me.DXHLabelRecentFile2, 0, 2)
        Me.TLPMenu.Controls.Add(Me.DXHLabelRecentFile1, 0, 1)
        Me.TLPMenu.Controls.Add(Me.DXLabelRecentFiles, 0, 0)
        Me.TLPMenu.Controls.Add(Me.DXHLabelResource1, 0, 7)
        Me.TLPMenu.Controls.Add(Me.DXHLabelResource2, 0, 8)
        Me.TLPMenu.Controls.Add(Me.DXHLabelResource3, 0, 9)
        Me.TLPMenu.Controls.Add(Me.DXLabelResources, 0, 6)
        Me.TLPMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPMenu.Location = New System.Drawing.Point(375, 285)
        Me.TLPMenu.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPMenu.Name = "TLPMenu"
        Me.TLPMenu.RowCount = 12
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMenu.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPMenu.Size = New System.Drawing.Size(328, 222)
        Me.TLPMenu.TabIndex = 15
        '
        'DXHLabelRecentFile5
        '
        Me.DXHLabelRecentFile5.Location = New System.Drawing.Point(0, 114)
        Me.DXHLabelRecentFile5.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelRecentFile5.Name = "DXHLabelRecentFile5"
        Me.DXHLabelRecentFile5.Size = New System.Drawing.Size(30, 13)
        Me.DXHLabelRecentFile5.TabIndex = 21
        Me.DXHLabelRecentFile5.Text = "[File5]"
        '
        'DXHLabelRecentFile4
        '
        Me.DXHLabelRecentFile4.Location = New System.Drawing.Point(0, 95)
        Me.DXHLabelRecentFile4.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelRecentFile4.Name = "DXHLabelRecentFile4"
        Me.DXHLabelRecentFile4.Size = New System.Drawing.Size(30, 13)
        Me.DXHLabelRecentFile4.TabIndex = 20
        Me.DXHLabelRecentFile4.Text = "[File4]"
        '
        'DXHLabelRecentFile3
        '
        Me.DXHLabelRecentFile3.Location = New System.Drawing.Point(0, 76)
        Me.DXHLabelRecentFile3.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelRecentFile3.Name = "DXHLabelRecentFile3"
        Me.DXHLabelRecentFile3.Size = New System.Drawing.Size(30, 13)
        Me.DXHLabelRecentFile3.TabIndex = 19
        Me.DXHLabelRecentFile3.Text = "[File3]"
        '
        'DXHLabelRecentFile2
        '
        Me.DXHLabelRecentFile2.Location = New System.Drawing.Point(0, 57)
        Me.DXHLabelRecentFile2.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelRecentFile2.Name = "DXHLabelRecentFile2"
        Me.DXHLabelRecentFile2.Size = New System.Drawing.Size(30, 13)
        Me.DXHLabelRecentFile2.TabIndex = 18
        Me.DXHLabelRecentFile2.Text = "[File2]"
        '
        'DXHLabelRecentFile1
        '
        Me.DXHLabelRecentFile1.Location = New System.Drawing.Point(0, 38)
        Me.DXHLabelRecentFile1.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelRecentFile1.Name = "DXHLabelRecentFile1"
        Me.DXHLabelRecentFile1.Size = New System.Drawing.Size(30, 13)
        Me.DXHLabelRecentFile1.TabIndex = 17
        Me.DXHLabelRecentFile1.Text = "[File1]"
        '
        'DXLabelRecentFiles
        '
        Me.DXLabelRecentFiles.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXLabelRecentFiles.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer))
        Me.DXLabelRecentFiles.Appearance.Options.UseFont = True
        Me.DXLabelRecentFiles.Appearance.Options.UseForeColor = True
        Me.DXLabelRecentFiles.Location = New System.Drawing.Point(0, 3)
        Me.DXLabelRecentFiles.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXLabelRecentFiles.Name = "DXLabelRecentFiles"
        Me.DXLabelRecentFiles.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXLabelRecentFiles.Size = New System.Drawing.Size(99, 29)
        Me.DXLabelRecentFiles.TabIndex = 16
        Me.DXLabelRecentFiles.Text = "Recent Files"
        '
        'DXHLabelResource1
        '
        Me.DXHLabelResource1.Location = New System.Drawing.Point(0, 168)
        Me.DXHLabelResource1.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelResource1.Name = "DXHLabelResource1"
        Me.DXHLabelResource1.Size = New System.Drawing.Size(59, 13)
        Me.DXHLabelResource1.TabIndex = 23
        Me.DXHLabelResource1.Text = "[Resource1]"
        '
        'DXHLabelResource2
        '
        Me.DXHLabelResource2.Location = New System.Drawing.Point(0, 187)
        Me.DXHLabelResource2.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelResource2.Name = "DXHLabelResource2"
        Me.DXHLabelResource2.Size = New System.Drawing.Size(59, 13)
        Me.DXHLabelResource2.TabIndex = 24
        Me.DXHLabelResource2.Text = "[Resource2]"
        '
        'DXHLabelResource3
        '
        Me.DXHLabelResource3.Location = New System.Drawing.Point(0, 206)
        Me.DXHLabelResource3.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXHLabelResource3.Name = "DXHLabelResource3"
        Me.DXHLabelResource3.Size = New System.Drawing.Size(59, 13)
        Me.DXHLabelResource3.TabIndex = 25
        Me.DXHLabelResource3.Text = "[Resource3]"
        '
        'DXLabelResources
        '
        Me.DXLabelResources.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXLabelResources.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer))
        Me.DXLabelResources.Appearance.Options.UseFont = True
        Me.DXLabelResources.Appearance.Options.UseForeColor = True
        Me.DXLabelResources.Location = New System.Drawing.Point(0, 133)
        Me.DXLabelResources.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXLabelResources.Name = "DXLabelResources"
        Me.DXLabelResources.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.DXLabelResources.Size = New System.Drawing.Size(83, 29)
        Me.DXLabelResources.TabIndex = 22
        Me.DXLabelResources.Text = "Resources"
        '
        'PanelImageSlider
        '
        Me.PanelImageSlider.AutoSize = True
        Me.PanelImageSlider.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelImageSlider.Controls.Add(Me.DXRadioGroupSliderPager)
        Me.PanelImageSlider.Controls.Add(Me.DXImageSliderBanner)
        Me.PanelImageSlider.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelImageSlider.Location = New System.Drawing.Point(16, 148)
        Me.PanelImageSlider.Margin = New System.Windows.Forms.Padding(1)
        Me.PanelImageSlider.Name = "PanelImageSlider"
        Me.TLPMain.SetRowSpan(Me.PanelImageSlider, 4)
        Me.PanelImageSlider.Size = New System.Drawing.Size(350, 413)
        Me.PanelImageSlider.TabIndex = 6
        '
        'DXRadioGroupSliderPager
        '
        Me.DXRadioGroupSliderPager.AutoSizeInLayoutControl = True
        Me.DXRadioGroupSliderPager.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DXRadioGroupSliderPager.Location = New System.Drawing.Point(0, 391)
        Me.DXRadioGroupSliderPager.Name = "DXRadioGroupSliderPager"
        Me.DXRadioGroupSliderPager.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupSliderPager.Properties.ColumnIndent = 0
        Me.DXRadioGroupSliderPager.Properties.Columns = 4
        Me.DXRadioGroupSliderPager.Properties.ItemHorzAlignment = DevExpress.XtraEditors.RadioItemHorzAlignment.Near
        Me.DXRadioGroupSliderPager.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(True, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(False, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(False, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(False, "")})
        Me.DXRadioGroupSliderPager.Properties.ItemsLayout = DevExpress.XtraEditors.RadioGroupItemsLayout.Columns
        Me.DXRadioGroupSliderPager.Size = New System.Drawing.Size(350, 22)
        Me.DXRadioGroupSliderPager.TabIndex = 8
        '
        'DXImageSliderBanner
        '
        Me.DXImageSliderBanner.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXImageSliderBanner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXImageSliderBanner.Location = New System.Drawing.Point(0, 0)
        Me.DXImageSliderBanner.Margin = New System.Windows.Forms.Padding(0)
        Me.DXImageSliderBanner.Name = "DXImageSliderBanner"
        Me.DXImageSliderBanner.Size = New System.Drawing.Size(350, 413)
        Me.DXImageSliderBanner.TabIndex = 7
        Me.DXImageSliderBanner.Text = "ImageSlider1"
        '
        'WebBrowserDynamicContent
        '
        Me.WebBrowserDynamicContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowserDynamicContent.Location = New System.Drawing.Point(16, 148)
        Me.WebBrowserDynamicContent.Margin = New System.Windows.Forms.Padding(1)
        Me.WebBrowserDynamicContent.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserDynamicContent.Name = "WebBrowserDynamicContent"
        Me.WebBrowserDynamicContent.ScrollBarsEnabled = False
        Me.WebBrowserDynamicContent.Size = New System.Drawing.Size(350, 413)
        Me.WebBrowserDynamicContent.TabIndex = 6
        Me.WebBrowserDynamicContent.Visible = False
        '
        'WelcomeScreen
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(718, 577)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "WelcomeScreen"
        Me.Text = "Welcome"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPMain.ResumeLayout(False)
        Me.TLPMain.PerformLayout()
        CType(Me.DXCheckShowAtStartUp.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPictureEditLogo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPictureEditLeft.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPictureEditRight.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPMenu.ResumeLayout(False)
        Me.TLPMenu.PerformLayout()
        Me.PanelImageSlider.ResumeLayout(False)
        CType(Me.DXRadioGroupSliderPager.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXImageSliderBanner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TLPMain As TableLayoutPanel
    Friend WithEvents DXPictureEditRight As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents DXImageSliderBanner As DevExpress.XtraEditors.Controls.ImageSlider
    Friend WithEvents DXRadioGroupSliderPager As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents PanelImageSlider As Panel
    Friend WithEvents TimerImageSlider As Timer
    Friend WithEvents DXPictureEditLogo As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents DXPictureEditLeft As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents TLPMenu As TableLayoutPanel
    Friend WithEvents DXCheckShowAtStartUp As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXHLabelRecentFile5 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXHLabelRecentFile4 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXHLabelRecentFile3 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXHLabelRecentFile2 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXHLabelRecentFile1 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXLabelRecentFiles As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXHLabelResource1 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXHLabelResource2 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXHLabelResource3 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents DXLabelResources As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WebBrowserDynamicContent As WebBrowser
End Class
