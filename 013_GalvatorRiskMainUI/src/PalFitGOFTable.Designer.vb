<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalFitGOFTable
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
        Me.DXGridMain = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewMain = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnStatistic = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnFitValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnPValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXRepItemCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.DXRepItemText = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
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
        Me.DXGridMain.Size = New System.Drawing.Size(750, 150)
        Me.DXGridMain.TabIndex = 7
        Me.DXGridMain.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewMain})
        '
        'DXGridViewMain
        '
        Me.DXGridViewMain.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnStatistic, Me.GridColumnFitValue, Me.GridColumnPValue})
        Me.DXGridViewMain.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.DXGridViewMain.GridControl = Me.DXGridMain
        Me.DXGridViewMain.Name = "DXGridViewMain"
        Me.DXGridViewMain.OptionsCustomization.AllowFilter = False
        Me.DXGridViewMain.OptionsCustomization.AllowGroup = False
        Me.DXGridViewMain.OptionsCustomization.AllowSort = False
        Me.DXGridViewMain.OptionsMenu.EnableColumnMenu = False
        Me.DXGridViewMain.OptionsNavigation.EnterMoveNextColumn = True
        Me.DXGridViewMain.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DXGridViewMain.OptionsView.ShowGroupPanel = False
        Me.DXGridViewMain.OptionsView.ShowIndicator = False
        '
        'GridColumnStatistic
        '
        Me.GridColumnStatistic.Caption = "Statistic"
        Me.GridColumnStatistic.FieldName = "StatisticName"
        Me.GridColumnStatistic.MinWidth = 60
        Me.GridColumnStatistic.Name = "GridColumnStatistic"
        Me.GridColumnStatistic.OptionsColumn.AllowEdit = False
        Me.GridColumnStatistic.OptionsColumn.AllowMove = False
        Me.GridColumnStatistic.OptionsColumn.AllowShowHide = False
        Me.GridColumnStatistic.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnStatistic.OptionsColumn.FixedWidth = True
        Me.GridColumnStatistic.Visible = True
        Me.GridColumnStatistic.VisibleIndex = 0
        Me.GridColumnStatistic.Width = 72
        '
        'GridColumnFitValue
        '
        Me.GridColumnFitValue.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumnFitValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.GridColumnFitValue.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumnFitValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.GridColumnFitValue.Caption = "Fit Value"
        Me.GridColumnFitValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumnFitValue.FieldName = "FitValue"
        Me.GridColumnFitValue.MinWidth = 40
        Me.GridColumnFitValue.Name = "GridColumnFitValue"
        Me.GridColumnFitValue.OptionsColumn.AllowEdit = False
        Me.GridColumnFitValue.OptionsColumn.AllowFocus = False
        Me.GridColumnFitValue.OptionsColumn.AllowIncrementalSearch = False
        Me.GridColumnFitValue.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnFitValue.OptionsColumn.AllowMove = False
        Me.GridColumnFitValue.OptionsColumn.AllowShowHide = False
        Me.GridColumnFitValue.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnFitValue.Visible = True
        Me.GridColumnFitValue.VisibleIndex = 1
        Me.GridColumnFitValue.Width = 100
        '
        'GridColumnPValue
        '
        Me.GridColumnPValue.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumnPValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.GridColumnPValue.Caption = "P-Value"
        Me.GridColumnPValue.FieldName = "PValue"
        Me.GridColumnPValue.Name = "GridColumnPValue"
        Me.GridColumnPValue.OptionsColumn.AllowFocus = False
        Me.GridColumnPValue.Visible = True
        Me.GridColumnPValue.VisibleIndex = 2
        Me.GridColumnPValue.Width = 100
        '
        'DXRepItemCheck
        '
        Me.DXRepItemCheck.AutoHeight = False
        Me.DXRepItemCheck.CheckStyle = CType(-1, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.DXRepItemCheck.Name = "DXRepItemCheck"
        '
        'DXRepItemText
        '
        Me.DXRepItemText.AutoHeight = False
        Me.DXRepItemText.Name = "DXRepItemText"
        '
        'PalFitGOFTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXGridMain)
        Me.Name = "PalFitGOFTable"
        Me.Size = New System.Drawing.Size(750, 150)
        CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXRepItemCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXRepItemText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DXGridMain As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewMain As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumnStatistic As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnFitValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnPValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DXRepItemCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents DXRepItemText As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
End Class
