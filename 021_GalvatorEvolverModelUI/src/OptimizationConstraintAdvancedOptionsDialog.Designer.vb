Partial Class OptimizationConstraintAdvancedOptionsDialog
    Inherits DT.CoreUI.GalvatorDialog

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
        Me.TableLayoutPanelOptions = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPLabelConstraintType = New DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelPrecision = New DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelPenaltyFunction = New DT.CoreUI.PalTLPLabel
        Me.PalEnumComboConstraintType = New DT.CoreUI.PalEnumCombo
        Me.PalComboEditPrecision = New DT.CoreUI.PalComboEdit
        Me.ExcelTextEditPenaltyFunction = New Galvator.DT.XLUtil.ExcelTextEdit
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanelOptions.SuspendLayout()
        CType(Me.PalEnumComboConstraintType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboEditPrecision.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 85)
        Me.DXPanelBottom.Size = New System.Drawing.Size(447, 24)
        Me.DXPanelBottom.TabIndex = 12
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanelOptions)
        Me.DXPanelMain.Size = New System.Drawing.Size(447, 75)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(457, 114)
        '
        'TableLayoutPanelOptions
        '
        Me.TableLayoutPanelOptions.ColumnCount = 3
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.87931!))
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.12069!))
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 231.0!))
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPLabelConstraintType, 0, 0)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPLabelPrecision, 0, 1)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPLabelPenaltyFunction, 0, 2)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalEnumComboConstraintType, 1, 0)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalComboEditPrecision, 1, 1)
        Me.TableLayoutPanelOptions.Controls.Add(Me.ExcelTextEditPenaltyFunction, 1, 2)
        Me.TableLayoutPanelOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelOptions.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelOptions.Name = "TableLayoutPanelOptions"
        Me.TableLayoutPanelOptions.RowCount = 3
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelOptions.Size = New System.Drawing.Size(447, 105)
        Me.TableLayoutPanelOptions.TabIndex = 3
        '
        'PalTLPLabelConstraintType
        '
        Me.PalTLPLabelConstraintType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelConstraintType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelConstraintType.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelConstraintType.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelConstraintType.Name = "PalTLPLabelConstraintType"
        Me.PalTLPLabelConstraintType.Size = New System.Drawing.Size(77, 13)
        Me.PalTLPLabelConstraintType.TabIndex = 4
        Me.PalTLPLabelConstraintType.Text = "Constraint Type"
        '
        'PalTLPLabelPrecision
        '
        Me.PalTLPLabelPrecision.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelPrecision.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelPrecision.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelPrecision.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelPrecision.Name = "PalTLPLabelPrecision"
        Me.PalTLPLabelPrecision.Size = New System.Drawing.Size(42, 13)
        Me.PalTLPLabelPrecision.TabIndex = 7
        Me.PalTLPLabelPrecision.Text = "Precision"
        '
        'PalTLPLabelPenaltyFunction
        '
        Me.PalTLPLabelPenaltyFunction.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelPenaltyFunction.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelPenaltyFunction.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelPenaltyFunction.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelPenaltyFunction.Name = "PalTLPLabelPenaltyFunction"
        Me.PalTLPLabelPenaltyFunction.Size = New System.Drawing.Size(80, 13)
        Me.PalTLPLabelPenaltyFunction.TabIndex = 10
        Me.PalTLPLabelPenaltyFunction.Text = "Penalty Function"
        '
        'PalEnumComboConstraintType
        '
        Me.PalEnumComboConstraintType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboConstraintType.Location = New System.Drawing.Point(119, 3)
        Me.PalEnumComboConstraintType.Name = "PalEnumComboConstraintType"
        Me.PalEnumComboConstraintType.Properties.AutoComplete = False
        Me.PalEnumComboConstraintType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboConstraintType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumComboConstraintType.SelectedEnum = -2147483648
        Me.PalEnumComboConstraintType.Size = New System.Drawing.Size(93, 20)
        Me.PalEnumComboConstraintType.TabIndex = 5
        '
        'PalComboEditPrecision
        '
        Me.TableLayoutPanelOptions.SetColumnSpan(Me.PalComboEditPrecision, 2)
        Me.PalComboEditPrecision.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboEditPrecision.Location = New System.Drawing.Point(119, 29)
        Me.PalComboEditPrecision.Name = "PalComboEditPrecision"
        Me.PalComboEditPrecision.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditPrecision.Size = New System.Drawing.Size(325, 20)
        Me.PalComboEditPrecision.TabIndex = 8
        '
        'ExcelTextEditPenaltyFunction
        '
        Me.ExcelTextEditPenaltyFunction.ButtonToolTip = ""
        Me.TableLayoutPanelOptions.SetColumnSpan(Me.ExcelTextEditPenaltyFunction, 2)
        Me.ExcelTextEditPenaltyFunction.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditPenaltyFunction.Location = New System.Drawing.Point(119, 55)
        Me.ExcelTextEditPenaltyFunction.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditPenaltyFunction.Name = "ExcelTextEditPenaltyFunction"
        Me.ExcelTextEditPenaltyFunction.Size = New System.Drawing.Size(325, 20)
        Me.ExcelTextEditPenaltyFunction.TabIndex = 11
        Me.ExcelTextEditPenaltyFunction.TextEditingAllowed = True
        Me.ExcelTextEditPenaltyFunction.TextEditToolTip = ""
        '
        'OptimizationConstraintAdvancedOptionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(457, 114)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "OptimizationConstraintAdvancedOptionsDialog"
        Me.Text = "OptimizationConstraintAdvancedOptions"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanelOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptions.PerformLayout()
        CType(Me.PalEnumComboConstraintType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboEditPrecision.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanelOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelConstraintType As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelPrecision As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelPenaltyFunction As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumComboConstraintType As DT.CoreUI.PalEnumCombo
    Friend WithEvents PalComboEditPrecision As DT.CoreUI.PalComboEdit
    Friend WithEvents ExcelTextEditPenaltyFunction As DT.XLUtil.ExcelTextEdit
End Class
