Namespace Dialog
Partial Class ScatterOptionsControl
    Inherits OptionsControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupStandardization As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckStandardizeYValues As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckStandardizeXValues As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalGroupConfidenceEllipses As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelConfidenceLevel As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelConfEllipseDisplayMode As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents ComboConfidenceLevel As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents ComboConfEllipseDisplayMode As Galvator.DT.CoreUI.PalEnumCombo
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupConfidenceEllipses = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelConfidenceLevel = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelConfEllipseDisplayMode = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ComboConfEllipseDisplayMode = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.ComboConfidenceLevel = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalGroupStandardization = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckStandardizeYValues = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.CheckStandardizeXValues = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupConfidenceEllipses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupConfidenceEllipses.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.ComboConfEllipseDisplayMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupStandardization, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupStandardization.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.CheckStandardizeYValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckStandardizeXValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupConfidenceEllipses, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupStandardization, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 421)
        Me.TableLayoutPanel1.TabIndex = 10
        '
        'PalGroupConfidenceEllipses
        '
        Me.PalGroupConfidenceEllipses.AutoSize = True
        Me.PalGroupConfidenceEllipses.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupConfidenceEllipses, 2)
        Me.PalGroupConfidenceEllipses.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupConfidenceEllipses.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupConfidenceEllipses.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupConfidenceEllipses.Location = New System.Drawing.Point(0, 104)
        Me.PalGroupConfidenceEllipses.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupConfidenceEllipses.Name = "PalGroupConfidenceEllipses"
        Me.PalGroupConfidenceEllipses.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupConfidenceEllipses.Size = New System.Drawing.Size(417, 87)
        Me.PalGroupConfidenceEllipses.TabIndex = 31
        Me.PalGroupConfidenceEllipses.Text = "Confidence Ellipses (Assuming Underlying Bivariate Normal)"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.LabelConfidenceLevel, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelConfEllipseDisplayMode, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboConfEllipseDisplayMode, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboConfidenceLevel, 1, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 31)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 52)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'LabelConfidenceLevel
        '
        Me.LabelConfidenceLevel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelConfidenceLevel.Location = New System.Drawing.Point(3, 32)
        Me.LabelConfidenceLevel.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelConfidenceLevel.Name = "LabelConfidenceLevel"
        Me.LabelConfidenceLevel.Size = New System.Drawing.Size(82, 13)
        Me.LabelConfidenceLevel.TabIndex = 18
        Me.LabelConfidenceLevel.Text = "&Confidence Level"
        '
        'LabelConfEllipseDisplayMode
        '
        Me.LabelConfEllipseDisplayMode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelConfEllipseDisplayMode.Location = New System.Drawing.Point(3, 6)
        Me.LabelConfEllipseDisplayMode.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelConfEllipseDisplayMode.Name = "LabelConfEllipseDisplayMode"
        Me.LabelConfEllipseDisplayMode.Size = New System.Drawing.Size(34, 13)
        Me.LabelConfEllipseDisplayMode.TabIndex = 0
        Me.LabelConfEllipseDisplayMode.Text = "&Display"
        '
        'ComboConfEllipseDisplayMode
        '
        Me.ComboConfEllipseDisplayMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboConfEllipseDisplayMode.Location = New System.Drawing.Point(202, 3)
        Me.ComboConfEllipseDisplayMode.Name = "ComboConfEllipseDisplayMode"
        Me.ComboConfEllipseDisplayMode.Properties.AutoComplete = False
        Me.ComboConfEllipseDisplayMode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboConfEllipseDisplayMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboConfEllipseDisplayMode.SelectedEnum = Integer.MinValue
        Me.ComboConfEllipseDisplayMode.Size = New System.Drawing.Size(194, 20)
        Me.ComboConfEllipseDisplayMode.TabIndex = 19
        '
        'ComboConfidenceLevel
        '
        Me.ComboConfidenceLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboConfidenceLevel.Location = New System.Drawing.Point(202, 29)
        Me.ComboConfidenceLevel.Name = "ComboConfidenceLevel"
        Me.ComboConfidenceLevel.Properties.AutoComplete = False
        Me.ComboConfidenceLevel.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboConfidenceLevel.Size = New System.Drawing.Size(194, 20)
        Me.ComboConfidenceLevel.TabIndex = 20
        '
        'PalGroupStandardization
        '
        Me.PalGroupStandardization.AutoSize = True
        Me.PalGroupStandardization.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupStandardization.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupStandardization.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupStandardization.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupStandardization.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupStandardization.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupStandardization.Name = "PalGroupStandardization"
        Me.PalGroupStandardization.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupStandardization.Size = New System.Drawing.Size(417, 89)
        Me.PalGroupStandardization.TabIndex = 30
        Me.PalGroupStandardization.Text = "Standardization"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.CheckStandardizeYValues, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.CheckStandardizeXValues, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 31)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(399, 54)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'CheckStandardizeYValues
        '
        Me.CheckStandardizeYValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckStandardizeYValues.Location = New System.Drawing.Point(2, 31)
        Me.CheckStandardizeYValues.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckStandardizeYValues.Name = "CheckStandardizeYValues"
        Me.CheckStandardizeYValues.Properties.Caption = "&Y Values"
        Me.CheckStandardizeYValues.Size = New System.Drawing.Size(194, 20)
        Me.CheckStandardizeYValues.TabIndex = 14
        '
        'CheckStandardizeXValues
        '
        Me.CheckStandardizeXValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckStandardizeXValues.Location = New System.Drawing.Point(2, 4)
        Me.CheckStandardizeXValues.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckStandardizeXValues.Name = "CheckStandardizeXValues"
        Me.CheckStandardizeXValues.Properties.Caption = "&X Values"
        Me.CheckStandardizeXValues.Size = New System.Drawing.Size(194, 20)
        Me.CheckStandardizeXValues.TabIndex = 11
        '
        'ScatterOptionsControl
        '
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ScatterOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Size = New System.Drawing.Size(427, 431)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupConfidenceEllipses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupConfidenceEllipses.ResumeLayout(False)
        Me.PalGroupConfidenceEllipses.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.ComboConfEllipseDisplayMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupStandardization, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupStandardization.ResumeLayout(False)
        Me.PalGroupStandardization.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.CheckStandardizeYValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckStandardizeXValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
