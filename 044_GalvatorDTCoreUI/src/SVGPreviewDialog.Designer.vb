<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SVGPreviewDialog
    Inherits GalvatorDialog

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SVGPreviewDialog))
        Me.DXButton16BaseDPI150 = New DevExpress.XtraEditors.SimpleButton()
        Me.SvgImageCollectionOnForm = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.DXButton16BaseDPI100 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButton16BaseDPI200 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButton16BaseDPI250 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButton32BaseDPI100 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButton32BaseDPI150 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButton32BaseDPI200 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButton32BaseDPI250 = New DevExpress.XtraEditors.SimpleButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LoadSVGFromDisk = New System.Windows.Forms.Button()
        Me.RadioBaseImageSize = New DevExpress.XtraEditors.RadioGroup()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DXPanel16x16 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanel32x32 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanel32x48 = New DevExpress.XtraEditors.PanelControl()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.DXButtonXBaseDPI100 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonXBaseDPI150 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonXBaseDPI200 = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonXBaseDPI250 = New DevExpress.XtraEditors.SimpleButton()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.DXComboSVGs = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PictureEdit1 = New DevExpress.XtraEditors.PictureEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.SvgImageCollectionOnForm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RadioBaseImageSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanel16x16, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanel16x16.SuspendLayout()
        CType(Me.DXPanel32x32, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanel32x32.SuspendLayout()
        CType(Me.DXPanel32x48, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanel32x48.SuspendLayout()
        CType(Me.DXComboSVGs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 417)
        Me.DXPanelBottom.Size = New System.Drawing.Size(628, 24)
        Me.DXPanelBottom.TabIndex = 37
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PictureEdit1)
        Me.DXPanelMain.Controls.Add(Me.DXComboSVGs)
        Me.DXPanelMain.Controls.Add(Me.DXPanel32x48)
        Me.DXPanelMain.Controls.Add(Me.DXPanel32x32)
        Me.DXPanelMain.Controls.Add(Me.DXPanel16x16)
        Me.DXPanelMain.Controls.Add(Me.Label9)
        Me.DXPanelMain.Controls.Add(Me.RadioBaseImageSize)
        Me.DXPanelMain.Controls.Add(Me.LoadSVGFromDisk)
        Me.DXPanelMain.Size = New System.Drawing.Size(628, 407)
        Me.DXPanelMain.TabIndex = 4
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(638, 446)
        '
        'DXButton16BaseDPI150
        '
        Me.DXButton16BaseDPI150.Location = New System.Drawing.Point(34, 53)
        Me.DXButton16BaseDPI150.Name = "DXButton16BaseDPI150"
        Me.DXButton16BaseDPI150.Size = New System.Drawing.Size(36, 36)
        Me.DXButton16BaseDPI150.TabIndex = 17
        '
        'SvgImageCollectionOnForm
        '
        Me.SvgImageCollectionOnForm.Add("Heart", CType(resources.GetObject("SvgImageCollectionOnForm.Heart"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Settings", CType(resources.GetObject("SvgImageCollectionOnForm.Settings"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Settings1", CType(resources.GetObject("SvgImageCollectionOnForm.Settings1"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Settings2", CType(resources.GetObject("SvgImageCollectionOnForm.Settings2"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Settings3", CType(resources.GetObject("SvgImageCollectionOnForm.Settings3"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Settings4", CType(resources.GetObject("SvgImageCollectionOnForm.Settings4"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("settings16x16-for_screens", CType(resources.GetObject("SvgImageCollectionOnForm.settings16x16-for_screens"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("settings16x16-minimal", CType(resources.GetObject("SvgImageCollectionOnForm.settings16x16-minimal"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("settings16x16-presentation.preserve", CType(resources.GetObject("SvgImageCollectionOnForm.settings16x16-presentation.preserve"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Settings5", CType(resources.GetObject("SvgImageCollectionOnForm.Settings5"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("optimize", CType(resources.GetObject("SvgImageCollectionOnForm.optimize"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("optimize2", CType(resources.GetObject("SvgImageCollectionOnForm.optimize2"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Dice3", CType(resources.GetObject("SvgImageCollectionOnForm.Dice3"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Dice", CType(resources.GetObject("SvgImageCollectionOnForm.Dice"), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImageCollectionOnForm.Add("Dice4", CType(resources.GetObject("SvgImageCollectionOnForm.Dice4"), DevExpress.Utils.Svg.SvgImage))
        '
        'DXButton16BaseDPI100
        '
        Me.DXButton16BaseDPI100.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
        Me.DXButton16BaseDPI100.Location = New System.Drawing.Point(46, 23)
        Me.DXButton16BaseDPI100.Name = "DXButton16BaseDPI100"
        Me.DXButton16BaseDPI100.Size = New System.Drawing.Size(24, 24)
        Me.DXButton16BaseDPI100.TabIndex = 15
        '
        'DXButton16BaseDPI200
        '
        Me.DXButton16BaseDPI200.Location = New System.Drawing.Point(22, 95)
        Me.DXButton16BaseDPI200.Name = "DXButton16BaseDPI200"
        Me.DXButton16BaseDPI200.Size = New System.Drawing.Size(48, 48)
        Me.DXButton16BaseDPI200.TabIndex = 19
        '
        'DXButton16BaseDPI250
        '
        Me.DXButton16BaseDPI250.Location = New System.Drawing.Point(10, 151)
        Me.DXButton16BaseDPI250.Name = "DXButton16BaseDPI250"
        Me.DXButton16BaseDPI250.Size = New System.Drawing.Size(60, 60)
        Me.DXButton16BaseDPI250.TabIndex = 21
        '
        'DXButton32BaseDPI100
        '
        Me.DXButton32BaseDPI100.Location = New System.Drawing.Point(82, 12)
        Me.DXButton32BaseDPI100.Name = "DXButton32BaseDPI100"
        Me.DXButton32BaseDPI100.Size = New System.Drawing.Size(48, 48)
        Me.DXButton32BaseDPI100.TabIndex = 29
        '
        'DXButton32BaseDPI150
        '
        Me.DXButton32BaseDPI150.Location = New System.Drawing.Point(58, 66)
        Me.DXButton32BaseDPI150.Name = "DXButton32BaseDPI150"
        Me.DXButton32BaseDPI150.Size = New System.Drawing.Size(72, 72)
        Me.DXButton32BaseDPI150.TabIndex = 31
        '
        'DXButton32BaseDPI200
        '
        Me.DXButton32BaseDPI200.Location = New System.Drawing.Point(34, 144)
        Me.DXButton32BaseDPI200.Name = "DXButton32BaseDPI200"
        Me.DXButton32BaseDPI200.Size = New System.Drawing.Size(96, 96)
        Me.DXButton32BaseDPI200.TabIndex = 33
        '
        'DXButton32BaseDPI250
        '
        Me.DXButton32BaseDPI250.Location = New System.Drawing.Point(18, 246)
        Me.DXButton32BaseDPI250.Name = "DXButton32BaseDPI250"
        Me.DXButton32BaseDPI250.Size = New System.Drawing.Size(112, 112)
        Me.DXButton32BaseDPI250.TabIndex = 35
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(136, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 13)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "32 x 32 Base Size - 100% DPI"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(136, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 13)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "32 x 32 Base Size - 150% DPI"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(136, 144)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 13)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "32 x 32 Base Size - 200% DPI"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(136, 246)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 13)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "32 x 32 Base Size - 250% DPI"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(87, 28)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(150, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "16 x 16 Base Size - 100% DPI"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(87, 64)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "16 x 16 Base Size - 150% DPI"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(87, 112)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(150, 13)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "16 x 16 Base Size - 200% DPI"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(87, 165)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(150, 13)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "16 x 16 Base Size - 250% DPI"
        '
        'LoadSVGFromDisk
        '
        Me.LoadSVGFromDisk.Location = New System.Drawing.Point(7, 107)
        Me.LoadSVGFromDisk.Name = "LoadSVGFromDisk"
        Me.LoadSVGFromDisk.Size = New System.Drawing.Size(191, 34)
        Me.LoadSVGFromDisk.TabIndex = 25
        Me.LoadSVGFromDisk.Text = "Load SVG Icon From Disk..."
        Me.LoadSVGFromDisk.UseVisualStyleBackColor = True
        '
        'RadioBaseImageSize
        '
        Me.RadioBaseImageSize.Location = New System.Drawing.Point(7, 26)
        Me.RadioBaseImageSize.Name = "RadioBaseImageSize"
        Me.RadioBaseImageSize.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.RadioBaseImageSize.Properties.Appearance.Options.UseBackColor = True
        Me.RadioBaseImageSize.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "16 x 16"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "32 x 32"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "32 x 48")})
        Me.RadioBaseImageSize.Size = New System.Drawing.Size(191, 75)
        Me.RadioBaseImageSize.TabIndex = 24
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(7, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(109, 13)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "100% DPI Base-Size:"
        '
        'DXPanel16x16
        '
        Me.DXPanel16x16.Controls.Add(Me.DXButton16BaseDPI100)
        Me.DXPanel16x16.Controls.Add(Me.DXButton16BaseDPI150)
        Me.DXPanel16x16.Controls.Add(Me.DXButton16BaseDPI200)
        Me.DXPanel16x16.Controls.Add(Me.DXButton16BaseDPI250)
        Me.DXPanel16x16.Controls.Add(Me.Label8)
        Me.DXPanel16x16.Controls.Add(Me.Label5)
        Me.DXPanel16x16.Controls.Add(Me.Label7)
        Me.DXPanel16x16.Controls.Add(Me.Label6)
        Me.DXPanel16x16.Location = New System.Drawing.Point(204, 8)
        Me.DXPanel16x16.Name = "DXPanel16x16"
        Me.DXPanel16x16.Size = New System.Drawing.Size(420, 396)
        Me.DXPanel16x16.TabIndex = 14
        '
        'DXPanel32x32
        '
        Me.DXPanel32x32.Controls.Add(Me.Label4)
        Me.DXPanel32x32.Controls.Add(Me.DXButton32BaseDPI100)
        Me.DXPanel32x32.Controls.Add(Me.DXButton32BaseDPI150)
        Me.DXPanel32x32.Controls.Add(Me.DXButton32BaseDPI200)
        Me.DXPanel32x32.Controls.Add(Me.DXButton32BaseDPI250)
        Me.DXPanel32x32.Controls.Add(Me.Label2)
        Me.DXPanel32x32.Controls.Add(Me.Label3)
        Me.DXPanel32x32.Controls.Add(Me.Label1)
        Me.DXPanel32x32.Location = New System.Drawing.Point(10, 287)
        Me.DXPanel32x32.Name = "DXPanel32x32"
        Me.DXPanel32x32.Size = New System.Drawing.Size(420, 396)
        Me.DXPanel32x32.TabIndex = 28
        '
        'DXPanel32x48
        '
        Me.DXPanel32x48.Controls.Add(Me.Label10)
        Me.DXPanel32x48.Controls.Add(Me.DXButtonXBaseDPI100)
        Me.DXPanel32x48.Controls.Add(Me.DXButtonXBaseDPI150)
        Me.DXPanel32x48.Controls.Add(Me.DXButtonXBaseDPI200)
        Me.DXPanel32x48.Controls.Add(Me.DXButtonXBaseDPI250)
        Me.DXPanel32x48.Controls.Add(Me.Label11)
        Me.DXPanel32x48.Controls.Add(Me.Label12)
        Me.DXPanel32x48.Controls.Add(Me.Label13)
        Me.DXPanel32x48.Location = New System.Drawing.Point(204, 7)
        Me.DXPanel32x48.Name = "DXPanel32x48"
        Me.DXPanel32x48.Size = New System.Drawing.Size(420, 396)
        Me.DXPanel32x48.TabIndex = 5
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(139, 366)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(150, 13)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "32 x 48 Base Size - 250% DPI"
        '
        'DXButtonXBaseDPI100
        '
        Me.DXButtonXBaseDPI100.Location = New System.Drawing.Point(53, 5)
        Me.DXButtonXBaseDPI100.Name = "DXButtonXBaseDPI100"
        Me.DXButtonXBaseDPI100.Size = New System.Drawing.Size(48, 72)
        Me.DXButtonXBaseDPI100.TabIndex = 6
        '
        'DXButtonXBaseDPI150
        '
        Me.DXButtonXBaseDPI150.Location = New System.Drawing.Point(29, 83)
        Me.DXButtonXBaseDPI150.Name = "DXButtonXBaseDPI150"
        Me.DXButtonXBaseDPI150.Size = New System.Drawing.Size(72, 108)
        Me.DXButtonXBaseDPI150.TabIndex = 8
        '
        'DXButtonXBaseDPI200
        '
        Me.DXButtonXBaseDPI200.Location = New System.Drawing.Point(5, 197)
        Me.DXButtonXBaseDPI200.Name = "DXButtonXBaseDPI200"
        Me.DXButtonXBaseDPI200.Size = New System.Drawing.Size(96, 144)
        Me.DXButtonXBaseDPI200.TabIndex = 10
        '
        'DXButtonXBaseDPI250
        '
        Me.DXButtonXBaseDPI250.Location = New System.Drawing.Point(295, 211)
        Me.DXButtonXBaseDPI250.Name = "DXButtonXBaseDPI250"
        Me.DXButtonXBaseDPI250.Size = New System.Drawing.Size(120, 180)
        Me.DXButtonXBaseDPI250.TabIndex = 12
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(107, 5)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(150, 13)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "32 x 48 Base Size - 100% DPI"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(107, 197)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(150, 13)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "32 x 48 Base Size - 200% DPI"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(107, 83)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(150, 13)
        Me.Label13.TabIndex = 9
        Me.Label13.Text = "32 x 48 Base Size - 150% DPI"
        '
        'DXComboSVGs
        '
        Me.DXComboSVGs.Location = New System.Drawing.Point(7, 147)
        Me.DXComboSVGs.Name = "DXComboSVGs"
        Me.DXComboSVGs.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboSVGs.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DXComboSVGs.Size = New System.Drawing.Size(191, 20)
        Me.DXComboSVGs.TabIndex = 26
        '
        'PictureEdit1
        '
        Me.PictureEdit1.Location = New System.Drawing.Point(28, 173)
        Me.PictureEdit1.Name = "PictureEdit1"
        Me.PictureEdit1.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.PictureEdit1.Size = New System.Drawing.Size(100, 96)
        Me.PictureEdit1.TabIndex = 29
        '
        'SVGPreviewDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(638, 446)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SVGPreviewDialog"
        Me.Text = "SVG Previewer"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.SvgImageCollectionOnForm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RadioBaseImageSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanel16x16, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanel16x16.ResumeLayout(False)
        Me.DXPanel16x16.PerformLayout()
        CType(Me.DXPanel32x32, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanel32x32.ResumeLayout(False)
        Me.DXPanel32x32.PerformLayout()
        CType(Me.DXPanel32x48, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanel32x48.ResumeLayout(False)
        Me.DXPanel32x48.PerformLayout()
        CType(Me.DXComboSVGs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXButton16BaseDPI150 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SvgImageCollectionOnForm As DevExpress.Utils.SvgImageCollection
    Friend WithEvents DXButton16BaseDPI200 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButton16BaseDPI100 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButton16BaseDPI250 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButton32BaseDPI100 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButton32BaseDPI200 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButton32BaseDPI150 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButton32BaseDPI250 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents RadioBaseImageSize As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LoadSVGFromDisk As Button
    Friend WithEvents DXPanel16x16 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXPanel32x32 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXPanel32x48 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents Label10 As Label
    Friend WithEvents DXButtonXBaseDPI100 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonXBaseDPI150 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonXBaseDPI200 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonXBaseDPI250 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents DXComboSVGs As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PictureEdit1 As DevExpress.XtraEditors.PictureEdit
End Class
