<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DataSortDialog
    Inherits Galvator.Risk.ResultsUI.BaseResultsDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PalGroupSortBy = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckIteration = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLabelShowByIteration = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelResultName = New DevExpress.XtraEditors.LabelControl()
        Me.DXComboShowByIteration = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXCheckResult = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLabelShowByResult = New DevExpress.XtraEditors.LabelControl()
        Me.DXComboShowByResult = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXCheckHideFiltered = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckHideErrors = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLookUpEditResultName = New DevExpress.XtraEditors.LookUpEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.PalGroupSortBy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupSortBy.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXCheckIteration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboShowByIteration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckResult.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboShowByResult.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckHideFiltered.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckHideErrors.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXLookUpEditResultName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 242)
        Me.DXPanelBottom.Size = New System.Drawing.Size(374, 24)
        Me.DXPanelBottom.TabIndex = 17
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalGroupSortBy)
        Me.DXPanelMain.Size = New System.Drawing.Size(374, 231)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(384, 271)
        '
        'PalGroupSortBy
        '
        Me.PalGroupSortBy.Controls.Add(Me.TableLayoutPanel1)
        Me.PalGroupSortBy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupSortBy.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupSortBy.Name = "PalGroupSortBy"
        Me.PalGroupSortBy.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupSortBy.Size = New System.Drawing.Size(374, 231)
        Me.PalGroupSortBy.TabIndex = 2
        Me.PalGroupSortBy.Text = "Sort By"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXCheckIteration, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelShowByIteration, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelResultName, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DXComboShowByIteration, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXCheckResult, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelShowByResult, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.DXComboShowByResult, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.DXCheckHideFiltered, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.DXCheckHideErrors, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLookUpEditResultName, 1, 4)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(7, 25)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 10
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(360, 199)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'DXCheckIteration
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXCheckIteration, 2)
        Me.DXCheckIteration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckIteration.Location = New System.Drawing.Point(4, 3)
        Me.DXCheckIteration.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.DXCheckIteration.Name = "DXCheckIteration"
        Me.DXCheckIteration.Properties.Caption = "&Iteration Number"
        Me.DXCheckIteration.Size = New System.Drawing.Size(353, 19)
        Me.DXCheckIteration.TabIndex = 4
        '
        'DXLabelShowByIteration
        '
        Me.DXLabelShowByIteration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelShowByIteration.Location = New System.Drawing.Point(22, 28)
        Me.DXLabelShowByIteration.Margin = New System.Windows.Forms.Padding(22, 3, 3, 3)
        Me.DXLabelShowByIteration.Name = "DXLabelShowByIteration"
        Me.DXLabelShowByIteration.Size = New System.Drawing.Size(83, 20)
        Me.DXLabelShowByIteration.TabIndex = 5
        Me.DXLabelShowByIteration.Text = "&Show"
        '
        'DXLabelResultName
        '
        Me.DXLabelResultName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelResultName.Location = New System.Drawing.Point(22, 89)
        Me.DXLabelResultName.Margin = New System.Windows.Forms.Padding(22, 3, 3, 3)
        Me.DXLabelResultName.Name = "DXLabelResultName"
        Me.DXLabelResultName.Size = New System.Drawing.Size(83, 20)
        Me.DXLabelResultName.TabIndex = 9
        Me.DXLabelResultName.Text = "&Name"
        '
        'DXComboShowByIteration
        '
        Me.DXComboShowByIteration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboShowByIteration.Location = New System.Drawing.Point(111, 28)
        Me.DXComboShowByIteration.Name = "DXComboShowByIteration"
        Me.DXComboShowByIteration.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboShowByIteration.Size = New System.Drawing.Size(246, 20)
        Me.DXComboShowByIteration.TabIndex = 6
        '
        'DXCheckResult
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXCheckResult, 2)
        Me.DXCheckResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckResult.Location = New System.Drawing.Point(4, 64)
        Me.DXCheckResult.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.DXCheckResult.Name = "DXCheckResult"
        Me.DXCheckResult.Properties.Caption = "S&pecific Result"
        Me.DXCheckResult.Size = New System.Drawing.Size(353, 19)
        Me.DXCheckResult.TabIndex = 8
        '
        'DXLabelShowByResult
        '
        Me.DXLabelShowByResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelShowByResult.Location = New System.Drawing.Point(22, 115)
        Me.DXLabelShowByResult.Margin = New System.Windows.Forms.Padding(22, 3, 3, 3)
        Me.DXLabelShowByResult.Name = "DXLabelShowByResult"
        Me.DXLabelShowByResult.Size = New System.Drawing.Size(83, 20)
        Me.DXLabelShowByResult.TabIndex = 12
        Me.DXLabelShowByResult.Text = "Sh&ow"
        '
        'DXComboShowByResult
        '
        Me.DXComboShowByResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboShowByResult.Location = New System.Drawing.Point(111, 115)
        Me.DXComboShowByResult.Name = "DXComboShowByResult"
        Me.DXComboShowByResult.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboShowByResult.Size = New System.Drawing.Size(246, 20)
        Me.DXComboShowByResult.TabIndex = 13
        '
        'DXCheckHideFiltered
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXCheckHideFiltered, 2)
        Me.DXCheckHideFiltered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckHideFiltered.Location = New System.Drawing.Point(21, 151)
        Me.DXCheckHideFiltered.Margin = New System.Windows.Forms.Padding(21, 3, 3, 3)
        Me.DXCheckHideFiltered.Name = "DXCheckHideFiltered"
        Me.DXCheckHideFiltered.Properties.Caption = "&Hide Filtered Values for this Result"
        Me.DXCheckHideFiltered.Size = New System.Drawing.Size(336, 19)
        Me.DXCheckHideFiltered.TabIndex = 15
        '
        'DXCheckHideErrors
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXCheckHideErrors, 2)
        Me.DXCheckHideErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckHideErrors.Location = New System.Drawing.Point(21, 176)
        Me.DXCheckHideErrors.Margin = New System.Windows.Forms.Padding(21, 3, 3, 3)
        Me.DXCheckHideErrors.Name = "DXCheckHideErrors"
        Me.DXCheckHideErrors.Properties.Caption = "Hi&de Error for this Result"
        Me.DXCheckHideErrors.Size = New System.Drawing.Size(336, 19)
        Me.DXCheckHideErrors.TabIndex = 16
        '
        'DXLookUpEditResultName
        '
        Me.DXLookUpEditResultName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLookUpEditResultName.Location = New System.Drawing.Point(111, 89)
        Me.DXLookUpEditResultName.Name = "DXLookUpEditResultName"
        Me.DXLookUpEditResultName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXLookUpEditResultName.Size = New System.Drawing.Size(246, 20)
        Me.DXLookUpEditResultName.TabIndex = 10
        '
        'DataSortDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 271)
        Me.Name = "DataSortDialog"
        Me.Text = "DataSortDialog"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.PalGroupSortBy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupSortBy.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXCheckIteration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboShowByIteration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckResult.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboShowByResult.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckHideFiltered.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckHideErrors.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXLookUpEditResultName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PalGroupSortBy As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXCheckIteration As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLabelShowByIteration As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelResultName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXComboShowByIteration As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXCheckResult As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLabelShowByResult As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXComboShowByResult As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXCheckHideFiltered As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckHideErrors As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLookUpEditResultName As DevExpress.XtraEditors.LookUpEdit
End Class
