<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptimizationGroupSettingsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'This form overrides dispose to clean up the component list.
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
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextNumTimeBlocks = New Galvator.DT.CoreUI.PalTextEdit()
        Me.ExcelTextConstraintRange = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.PalComboSolvingMethod = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXLabelSolvingMethod = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelConstraintRange = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelNumTimeBlocks = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelDescription = New DevExpress.XtraEditors.LabelControl()
        Me.DXMemoDescription = New DevExpress.XtraEditors.MemoEdit()
        Me.DXCheckAllGroupsMustBeUsed = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelMain.SuspendLayout()
        CType(Me.PalTextNumTimeBlocks.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboSolvingMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXMemoDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckAllGroupsMustBeUsed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 130)
        Me.DXPanelBottom.Size = New System.Drawing.Size(394, 24)
        Me.DXPanelBottom.TabIndex = 19
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(394, 120)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(404, 159)
        '
        'TLPanelMain
        '
        Me.TLPanelMain.AutoSize = True
        Me.TLPanelMain.ColumnCount = 3
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 52.21819!))
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 24.41598!))
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 23.36583!))
        Me.TLPanelMain.Controls.Add(Me.PalTextNumTimeBlocks, 1, 3)
        Me.TLPanelMain.Controls.Add(Me.ExcelTextConstraintRange, 1, 2)
        Me.TLPanelMain.Controls.Add(Me.PalComboSolvingMethod, 1, 1)
        Me.TLPanelMain.Controls.Add(Me.DXLabelSolvingMethod, 0, 1)
        Me.TLPanelMain.Controls.Add(Me.DXLabelConstraintRange, 0, 2)
        Me.TLPanelMain.Controls.Add(Me.DXLabelNumTimeBlocks, 0, 3)
        Me.TLPanelMain.Controls.Add(Me.DXLabelDescription, 0, 0)
        Me.TLPanelMain.Controls.Add(Me.DXMemoDescription, 1, 0)
        Me.TLPanelMain.Controls.Add(Me.DXCheckAllGroupsMustBeUsed, 2, 3)
        Me.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelMain.Name = "TLPanelMain"
        Me.TLPanelMain.RowCount = 4
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelMain.Size = New System.Drawing.Size(394, 120)
        Me.TLPanelMain.TabIndex = 3
        '
        'PalTextNumTimeBlocks
        '
        Me.PalTextNumTimeBlocks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextNumTimeBlocks.Location = New System.Drawing.Point(208, 97)
        Me.PalTextNumTimeBlocks.Name = "PalTextNumTimeBlocks"
        Me.PalTextNumTimeBlocks.Size = New System.Drawing.Size(90, 20)
        Me.PalTextNumTimeBlocks.TabIndex = 16
        '
        'ExcelTextConstraintRange
        '
        Me.ExcelTextConstraintRange.ButtonToolTip = ""
        Me.TLPanelMain.SetColumnSpan(Me.ExcelTextConstraintRange, 2)
        Me.ExcelTextConstraintRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcelTextConstraintRange.Location = New System.Drawing.Point(208, 71)
        Me.ExcelTextConstraintRange.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextConstraintRange.Name = "ExcelTextConstraintRange"
        Me.ExcelTextConstraintRange.Size = New System.Drawing.Size(183, 20)
        Me.ExcelTextConstraintRange.TabIndex = 14
        Me.ExcelTextConstraintRange.TextEditingAllowed = True
        Me.ExcelTextConstraintRange.TextEditToolTip = ""
        '
        'PalComboSolvingMethod
        '
        Me.TLPanelMain.SetColumnSpan(Me.PalComboSolvingMethod, 2)
        Me.PalComboSolvingMethod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboSolvingMethod.Location = New System.Drawing.Point(208, 45)
        Me.PalComboSolvingMethod.Name = "PalComboSolvingMethod"
        Me.PalComboSolvingMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboSolvingMethod.Size = New System.Drawing.Size(183, 20)
        Me.PalComboSolvingMethod.TabIndex = 11
        '
        'DXLabelSolvingMethod
        '
        Me.DXLabelSolvingMethod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelSolvingMethod.Location = New System.Drawing.Point(3, 45)
        Me.DXLabelSolvingMethod.Name = "DXLabelSolvingMethod"
        Me.DXLabelSolvingMethod.Size = New System.Drawing.Size(199, 20)
        Me.DXLabelSolvingMethod.TabIndex = 10
        Me.DXLabelSolvingMethod.Text = "Solving Method"
        '
        'DXLabelConstraintRange
        '
        Me.DXLabelConstraintRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelConstraintRange.Location = New System.Drawing.Point(3, 71)
        Me.DXLabelConstraintRange.Name = "DXLabelConstraintRange"
        Me.DXLabelConstraintRange.Size = New System.Drawing.Size(199, 20)
        Me.DXLabelConstraintRange.TabIndex = 13
        Me.DXLabelConstraintRange.Text = "Group IDs (Optional)"
        '
        'DXLabelNumTimeBlocks
        '
        Me.DXLabelNumTimeBlocks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelNumTimeBlocks.Location = New System.Drawing.Point(3, 97)
        Me.DXLabelNumTimeBlocks.Name = "DXLabelNumTimeBlocks"
        Me.DXLabelNumTimeBlocks.Size = New System.Drawing.Size(199, 20)
        Me.DXLabelNumTimeBlocks.TabIndex = 15
        Me.DXLabelNumTimeBlocks.Text = "Number of Time Blocks"
        '
        'DXLabelDescription
        '
        Me.DXLabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelDescription.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelDescription.Name = "DXLabelDescription"
        Me.DXLabelDescription.Size = New System.Drawing.Size(53, 13)
        Me.DXLabelDescription.TabIndex = 4
        Me.DXLabelDescription.Text = "Description"
        '
        'DXMemoDescription
        '
        Me.TLPanelMain.SetColumnSpan(Me.DXMemoDescription, 2)
        Me.DXMemoDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXMemoDescription.Location = New System.Drawing.Point(208, 3)
        Me.DXMemoDescription.Name = "DXMemoDescription"
        Me.DXMemoDescription.Size = New System.Drawing.Size(183, 36)
        Me.DXMemoDescription.TabIndex = 5
        '
        'DXCheckAllGroupsMustBeUsed
        '
        Me.DXCheckAllGroupsMustBeUsed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckAllGroupsMustBeUsed.Location = New System.Drawing.Point(304, 97)
        Me.DXCheckAllGroupsMustBeUsed.Name = "DXCheckAllGroupsMustBeUsed"
        Me.DXCheckAllGroupsMustBeUsed.Properties.Caption = "All Groups Must Be Used"
        Me.DXCheckAllGroupsMustBeUsed.Size = New System.Drawing.Size(87, 20)
        Me.DXCheckAllGroupsMustBeUsed.TabIndex = 18
        '
        'OptimizationGroupSettingsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(404, 159)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "OptimizationGroupSettingsDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelMain.ResumeLayout(False)
        Me.TLPanelMain.PerformLayout()
        CType(Me.PalTextNumTimeBlocks.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboSolvingMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXMemoDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckAllGroupsMustBeUsed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelSolvingMethod As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelConstraintRange As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelNumTimeBlocks As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXMemoDescription As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PalComboSolvingMethod As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents ExcelTextConstraintRange As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalTextNumTimeBlocks As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents DXCheckAllGroupsMustBeUsed As DevExpress.XtraEditors.CheckEdit
End Class
