<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalFitResultSelector
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.DXGridMain = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewMain = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnStatistic = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnSelected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXRepItemCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.GridColumnName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXRepItemText = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.DXToolTipController = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXRepItemCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXRepItemText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXGridMain
        '
        Me.DXGridMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridMain.Location = New System.Drawing.Point(0, 0)
        Me.DXGridMain.MainView = Me.DXGridViewMain
        Me.DXGridMain.Name = "DXGridMain"
        Me.DXGridMain.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.DXRepItemCheck, Me.DXRepItemText})
        Me.DXGridMain.Size = New System.Drawing.Size(226, 369)
        Me.DXGridMain.TabIndex = 5
        Me.DXGridMain.ToolTipController = Me.DXToolTipController
        Me.DXGridMain.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewMain})
        '
        'DXGridViewMain
        '
        Me.DXGridViewMain.AutoFillColumn = Me.GridColumnStatistic
        Me.DXGridViewMain.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnSelected, Me.GridColumnName, Me.GridColumnStatistic})
        Me.DXGridViewMain.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.DXGridViewMain.GridControl = Me.DXGridMain
        Me.DXGridViewMain.Name = "DXGridViewMain"
        Me.DXGridViewMain.OptionsCustomization.AllowFilter = False
        Me.DXGridViewMain.OptionsCustomization.AllowGroup = False
        Me.DXGridViewMain.OptionsCustomization.AllowSort = False
        Me.DXGridViewMain.OptionsMenu.EnableColumnMenu = False
        Me.DXGridViewMain.OptionsNavigation.EnterMoveNextColumn = True
        Me.DXGridViewMain.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DXGridViewMain.OptionsView.ColumnAutoWidth = False
        Me.DXGridViewMain.OptionsView.ShowGroupPanel = False
        Me.DXGridViewMain.OptionsView.ShowIndicator = False
        '
        'GridColumnStatistic
        '
        Me.GridColumnStatistic.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumnStatistic.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.GridColumnStatistic.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumnStatistic.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.GridColumnStatistic.Caption = "Value"
        Me.GridColumnStatistic.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnStatistic.FieldName = "StatisticValue"
        Me.GridColumnStatistic.MinWidth = 40
        Me.GridColumnStatistic.Name = "GridColumnStatistic"
        Me.GridColumnStatistic.OptionsColumn.AllowEdit = False
        Me.GridColumnStatistic.OptionsColumn.AllowIncrementalSearch = False
        Me.GridColumnStatistic.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnStatistic.OptionsColumn.AllowMove = False
        Me.GridColumnStatistic.OptionsColumn.AllowShowHide = False
        Me.GridColumnStatistic.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnStatistic.Visible = True
        Me.GridColumnStatistic.VisibleIndex = 2
        Me.GridColumnStatistic.Width = 40
        '
        'GridColumnSelected
        '
        Me.GridColumnSelected.Caption = " "
        Me.GridColumnSelected.ColumnEdit = Me.DXRepItemCheck
        Me.GridColumnSelected.FieldName = "Selected"
        Me.GridColumnSelected.Name = "GridColumnSelected"
        Me.GridColumnSelected.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnSelected.OptionsColumn.AllowMove = False
        Me.GridColumnSelected.OptionsColumn.AllowShowHide = False
        Me.GridColumnSelected.OptionsColumn.AllowSize = False
        Me.GridColumnSelected.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnSelected.OptionsColumn.FixedWidth = True
        Me.GridColumnSelected.UnboundType = DevExpress.Data.UnboundColumnType.[Boolean]
        Me.GridColumnSelected.Visible = True
        Me.GridColumnSelected.VisibleIndex = 0
        Me.GridColumnSelected.Width = 24
        '
        'DXRepItemCheck
        '
        Me.DXRepItemCheck.AutoHeight = False
        Me.DXRepItemCheck.Name = "DXRepItemCheck"
        '
        'GridColumnName
        '
        Me.GridColumnName.Caption = "Name"
        Me.GridColumnName.FieldName = "Name"
        Me.GridColumnName.MinWidth = 60
        Me.GridColumnName.Name = "GridColumnName"
        Me.GridColumnName.OptionsColumn.AllowEdit = False
        Me.GridColumnName.OptionsColumn.AllowMove = False
        Me.GridColumnName.OptionsColumn.AllowShowHide = False
        Me.GridColumnName.OptionsColumn.AllowSize = False
        Me.GridColumnName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnName.Visible = True
        Me.GridColumnName.VisibleIndex = 1
        Me.GridColumnName.Width = 60
        '
        'DXRepItemText
        '
        Me.DXRepItemText.AutoHeight = False
        Me.DXRepItemText.Name = "DXRepItemText"
        '
        'DXToolTipController
        '
        Me.DXToolTipController.AutoPopDelay = 50000
        '
        'PalFitResultSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXGridMain)
        Me.Name = "PalFitResultSelector"
        Me.Size = New System.Drawing.Size(226, 369)
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXRepItemCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXRepItemText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DXGridMain As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewMain As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumnSelected As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXRepItemCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents GridColumnName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnStatistic As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXRepItemText As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents DXToolTipController As DevExpress.Utils.ToolTipController
End Class
