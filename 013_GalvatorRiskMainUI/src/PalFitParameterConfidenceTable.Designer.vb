<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalFitParameterConfidenceTable
  Inherits DevExpress.XtraEditors.XtraUserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Control Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.DXGridMain = New DevExpress.XtraGrid.GridControl()
    Me.DXGridViewMain = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.GridColumnParameter = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.GridColumnFitValue = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.GridColumnLowerLimit = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.GridColumnUpperLimit = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.GridColumnConfidenceIntervalWidth = New DevExpress.XtraGrid.Columns.GridColumn()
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
    Me.DXGridMain.Size = New System.Drawing.Size(677, 150)
    Me.DXGridMain.TabIndex = 6
    Me.DXGridMain.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewMain})
    '
    'DXGridViewMain
    '
    Me.DXGridViewMain.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnParameter, Me.GridColumnFitValue, Me.GridColumnLowerLimit, Me.GridColumnUpperLimit, Me.GridColumnConfidenceIntervalWidth})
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
    'GridColumnParameter
    '
    Me.GridColumnParameter.Caption = "Parameter"
    Me.GridColumnParameter.FieldName = "Name"
    Me.GridColumnParameter.MinWidth = 60
    Me.GridColumnParameter.Name = "GridColumnParameter"
    Me.GridColumnParameter.OptionsColumn.AllowEdit = False
    Me.GridColumnParameter.OptionsColumn.AllowMove = False
    Me.GridColumnParameter.OptionsColumn.AllowShowHide = False
    Me.GridColumnParameter.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
    Me.GridColumnParameter.OptionsColumn.FixedWidth = True
    Me.GridColumnParameter.Visible = True
    Me.GridColumnParameter.VisibleIndex = 0
    Me.GridColumnParameter.Width = 72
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
    'GridColumnLowerLimit
    '
    Me.GridColumnLowerLimit.AppearanceCell.Options.UseTextOptions = True
    Me.GridColumnLowerLimit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
    Me.GridColumnLowerLimit.AppearanceHeader.Options.UseTextOptions = True
    Me.GridColumnLowerLimit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
    Me.GridColumnLowerLimit.Caption = "X% Lower Limit"
    Me.GridColumnLowerLimit.FieldName = "LowerLimit"
    Me.GridColumnLowerLimit.Name = "GridColumnLowerLimit"
    Me.GridColumnLowerLimit.OptionsColumn.AllowFocus = False
    Me.GridColumnLowerLimit.Visible = True
    Me.GridColumnLowerLimit.VisibleIndex = 2
    Me.GridColumnLowerLimit.Width = 100
    '
    'GridColumnUpperLimit
    '
    Me.GridColumnUpperLimit.AppearanceHeader.Options.UseTextOptions = True
    Me.GridColumnUpperLimit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
    Me.GridColumnUpperLimit.Caption = "X% Upper Limit"
    Me.GridColumnUpperLimit.FieldName = "UpperLimit"
    Me.GridColumnUpperLimit.Name = "GridColumnUpperLimit"
    Me.GridColumnUpperLimit.OptionsColumn.AllowFocus = False
    Me.GridColumnUpperLimit.Visible = True
    Me.GridColumnUpperLimit.VisibleIndex = 3
    Me.GridColumnUpperLimit.Width = 100
    '
    'GridColumnConfidenceIntervalWidth
    '
    Me.GridColumnConfidenceIntervalWidth.AppearanceHeader.Options.UseTextOptions = True
    Me.GridColumnConfidenceIntervalWidth.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
    Me.GridColumnConfidenceIntervalWidth.Caption = "Conf. Interval Width"
    Me.GridColumnConfidenceIntervalWidth.FieldName = "IntervalWidth"
    Me.GridColumnConfidenceIntervalWidth.Name = "GridColumnConfidenceIntervalWidth"
    Me.GridColumnConfidenceIntervalWidth.OptionsColumn.AllowFocus = False
    Me.GridColumnConfidenceIntervalWidth.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
    Me.GridColumnConfidenceIntervalWidth.Visible = True
    Me.GridColumnConfidenceIntervalWidth.VisibleIndex = 4
    Me.GridColumnConfidenceIntervalWidth.Width = 100
    '
    'DXRepItemCheck
    '
    Me.DXRepItemCheck.AutoHeight = False
    Me.DXRepItemCheck.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Default
    Me.DXRepItemCheck.Name = "DXRepItemCheck"
    '
    'DXRepItemText
    '
    Me.DXRepItemText.AutoHeight = False
    Me.DXRepItemText.Name = "DXRepItemText"
    '
    'PalFitParameterConfidenceTable
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.DXGridMain)
    Me.Name = "PalFitParameterConfidenceTable"
    Me.Size = New System.Drawing.Size(677, 150)
    CType(Me.DXGridMain, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXGridViewMain, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXRepItemCheck, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXRepItemText, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents DXGridMain As DevExpress.XtraGrid.GridControl
  Friend WithEvents DXGridViewMain As DevExpress.XtraGrid.Views.Grid.GridView
  Friend WithEvents GridColumnFitValue As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents DXRepItemCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
  Friend WithEvents GridColumnParameter As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents DXRepItemText As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
  Friend WithEvents GridColumnLowerLimit As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents GridColumnUpperLimit As DevExpress.XtraGrid.Columns.GridColumn
  Friend WithEvents GridColumnConfidenceIntervalWidth As DevExpress.XtraGrid.Columns.GridColumn

End Class
