<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectVariablesDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.ItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.DXGridViewVariables = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXGridColumnChecked = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXGridColumnVariable = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXGridColumnType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXGridVariables = New DevExpress.XtraGrid.GridControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.ItemCheckEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(4, 240)
        Me.DXPanelBottom.Size = New System.Drawing.Size(340, 24)
        Me.DXPanelBottom.TabIndex = 8
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGridVariables)
        Me.DXPanelMain.Size = New System.Drawing.Size(338, 228)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(348, 268)
        '
        'ItemCheckEdit
        '
        Me.ItemCheckEdit.AutoHeight = False
        Me.ItemCheckEdit.Name = "ItemCheckEdit"
        '
        'DXGridViewVariables
        '
        Me.DXGridViewVariables.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DXGridColumnChecked, Me.DXGridColumnVariable, Me.DXGridColumnType})
        Me.DXGridViewVariables.DetailHeight = 284
        Me.DXGridViewVariables.GridControl = Me.DXGridVariables
        Me.DXGridViewVariables.Name = "DXGridViewVariables"
        Me.DXGridViewVariables.OptionsView.ShowGroupPanel = False
        Me.DXGridViewVariables.OptionsView.ShowIndicator = False
        '
        'DXGridColumnChecked
        '
        Me.DXGridColumnChecked.ColumnEdit = Me.ItemCheckEdit
        Me.DXGridColumnChecked.FieldName = "Checked"
        Me.DXGridColumnChecked.Name = "DXGridColumnChecked"
        Me.DXGridColumnChecked.OptionsColumn.ShowCaption = False
        Me.DXGridColumnChecked.OptionsColumn.AllowSize = False
        Me.DXGridColumnChecked.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXGridColumnChecked.Visible = True
        Me.DXGridColumnChecked.VisibleIndex = 0
        Me.DXGridColumnChecked.MaxWidth = 24
        '
        'DXGridColumnVariable
        '
        Me.DXGridColumnVariable.Caption = "Variable"
        Me.DXGridColumnVariable.FieldName = "Name"
        Me.DXGridColumnVariable.Name = "DXGridColumnVariable"
        Me.DXGridColumnVariable.Visible = True
        Me.DXGridColumnVariable.VisibleIndex = 1
        Me.DXGridColumnVariable.OptionsColumn.AllowEdit = False
        Me.DXGridColumnVariable.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        '
        'DXGridColumnType
        '
        Me.DXGridColumnType.Caption = "Type"
        Me.DXGridColumnType.FieldName = "Format"
        Me.DXGridColumnType.Name = "DXGridColumnType"
        Me.DXGridColumnType.OptionsColumn.ReadOnly = True
        Me.DXGridColumnType.Visible = True
        Me.DXGridColumnType.VisibleIndex = 2
        Me.DXGridColumnType.OptionsColumn.AllowEdit = False
        Me.DXGridColumnType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        '
        'DXGridVariables
        '
        Me.DXGridVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridVariables.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXGridVariables.Location = New System.Drawing.Point(0, 0)
        Me.DXGridVariables.MainView = Me.DXGridViewVariables
        Me.DXGridVariables.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXGridVariables.Name = "DXGridVariables"
        Me.DXGridVariables.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ItemCheckEdit})
        Me.DXGridVariables.Size = New System.Drawing.Size(338, 228)
        Me.DXGridVariables.TabIndex = 3
        Me.DXGridVariables.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewVariables})
        '
        'SelectVariablesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(348, 268)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SelectVariablesDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SelectVariablesDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.ItemCheckEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewVariables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridVariables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents DXGridVariables As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewVariables As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXGridColumnChecked As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ItemCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents DXGridColumnVariable As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXGridColumnType As DevExpress.XtraGrid.Columns.GridColumn
End Class
