Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Events
Imports DevExpress.XtraVerticalGrid.Rows
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.CoreUI
Imports Native = Galvator.DT.Native
Imports Galvator.DT.Native.TimesSeries
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Public Class PalTimeSeriesPanel
  Inherits XtraUserControl

#Region " Control Overrides "

  ''' <summary>
  ''' This must run before Definition is assigned, because DefinitionUpdated fills rows created
  ''' here. Calling it again rebuilds all rows and display items with default values.
  ''' </summary>
  Public Sub Initialize(ByVal p_Context As RiskContext, ByVal p_SeriesRange As Excel.Range, ByVal p_BarManager As BarManager)

    Me.m_Context = p_Context
    Me.m_BarManager = p_BarManager
    Me.m_Localizer = New FormLocalizer(p_Context, Me)

    ' Unlike its grandpa, this control it's not sensitive to the excel ActiveCell.

    Me.m_SeriesRange = p_SeriesRange
    ' The context cell is the first cell of the series range, or Nothing when no range is given.
    ' Cells(1) returns Object, hence the TryCast.
    Me.m_ContextCell = TryCast(Me.m_SeriesRange?.Cells?(1), Excel.Range)

    Me.DXGridMain.BeginUpdate()
    Me.DXGridMain_Initialize()
    Me.InitializeRows()
    Me.DXGridMain.EndUpdate()
    Me.DXGridMain.RefreshDataSource()

  End Sub

  Public Sub InitializeRows()

    ' Creates all the DisplayItems do not add any specific distribution rows

    ' Define the rows that are common to all distributions.
    Me.m_DisplayItemModel = New DistPanelSimpleItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                                    "ModelName", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Model"), Nothing, "",
                                                    PalDistributionPanel.RowEditorStyle.FunctionSelector)
    Me.m_DisplayItemFunction = New DistPanelComboValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                                           "TrFunc", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Function"), Nothing,
                                                           PalDistributionPanel.RowEditorStyle.ComboEdit,
                                                           {Me.m_Localizer.ComboBoxItem("DXGridMainComboFunction", "None"),
                                                            Me.m_Localizer.ComboBoxItem("DXGridMainComboFunction", "Exponential"),
                                                            Me.m_Localizer.ComboBoxItem("DXGridMainComboFunction", "Square")},
                                                           New FlexibleValue(Me.m_Context, 0))
    Me.m_DisplayItemShift = New DistPanelValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain, "Shift", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Shift"), Nothing,
                                                  DistPanelValueItem.ValueType.DoubleValue, New FlexibleValue(Me.m_Context, 0))
    Me.m_DisplayItemTrend = New DistPanelComboValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                                        "Trend", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Trend"), Nothing,
                                                        PalDistributionPanel.RowEditorStyle.ComboEdit,
                                                        {Me.m_Localizer.ComboBoxItem("DXGridMainComboTrend", "None"),
                                                         Me.m_Localizer.ComboBoxItem("DXGridMainComboTrend", "First"),
                                                         Me.m_Localizer.ComboBoxItem("DXGridMainComboTrend", "Second")},
                                                        New FlexibleValue(Me.m_Context, 0))
    Me.m_DisplayItemC0 = New DistPanelValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain, "C0", "C0", Nothing,
                                                  DistPanelValueItem.ValueType.DoubleValue, New FlexibleValue(Me.m_Context, 1))
    Me.m_DisplayItemCN1 = New DistPanelValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain, "CN1", "C-1", Nothing,
                                                  DistPanelValueItem.ValueType.DoubleValue, New FlexibleValue(Me.m_Context, 0))
    Me.m_DisplayItemSeasonalize = New DistPanelComboValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                                              "Seasonalize", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Seasonalize"), Nothing,
                                                              PalDistributionPanel.RowEditorStyle.ComboEdit,
                                                              {Me.m_Localizer.ComboBoxItem("DXGridMainComboSeasonalize", "None"),
                                                               Me.m_Localizer.ComboBoxItem("DXGridMainComboSeasonalize", "First"),
                                                               Me.m_Localizer.ComboBoxItem("DXGridMainComboSeasonalize", "Second"),
                                                               Me.m_Localizer.ComboBoxItem("DXGridMainComboSeasonalize", "Additive")},
                                                              New FlexibleValue(Me.m_Context, 0))
    Me.m_DisplayItemSeasonalPeriod = New DistPanelValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain, "SeasonalPeriod", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Period"), Nothing,
                                                  DistPanelValueItem.ValueType.IntegerValue, New FlexibleValue(Me.m_Context, 2))
    ' New Double(1) {} is a two-element zero array, matching the default period of 2.
    Me.m_DisplayItemSeasonalTerm = New DistPanelTableItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain, "SeasonalTerm", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "SeasonalTerm"), Nothing, False,
                                                  New FlexibleValue(Me.m_Context, New Double(1) {}, Nothing))
    Me.m_DisplayItemSeasonalIndex = New DistPanelValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain, "SeasonalIndex", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "StartingIndex"), Nothing,
                                                  DistPanelValueItem.ValueType.IntegerValue, New FlexibleValue(Me.m_Context, 1))
    Me.m_DisplayItemSeriesRange = New DistPanelRangeItem(Me.m_Context, Me.m_Context.ExcelApplication.ActiveCell, Me.DXGridMain,
                                               "SeriesRange", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "SeriesRange"), Nothing,
                                                     New FlexibleValue(Me.m_Context, Me.m_SeriesRange))
    Me.m_DisplayItemCategory = New DistPanelTextItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                        PalDistributionPanel.RowEditorStyle.ExcelSelector, "Category", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Category"), Nothing)
    Me.m_DisplayItemName = New DistPanelTextItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                        PalDistributionPanel.RowEditorStyle.ExcelSelector, "Name", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Name"), Nothing)
    Me.m_DisplayItemSynchronization = New DistPanelComboValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                                                  "Synchronization", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Synchronization"), Nothing,
                                                        PalDistributionPanel.RowEditorStyle.ComboEdit,
                                                        {Me.m_Localizer.ComboBoxItem("DXGridMainComboSync", "No"),
                                                         Me.m_Localizer.ComboBoxItem("DXGridMainComboSync", "Last"),
                                                         Me.m_Localizer.ComboBoxItem("DXGridMainComboSync", "First"),
                                                         Me.m_Localizer.ComboBoxItem("DXGridMainComboSync", "Any")},
                                                        New FlexibleValue(Me.m_Context, 0))
    Me.m_DisplayItemSyncRange = New DistPanelRangeItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                               "SyncRange", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "SyncRange"), Nothing, Nothing)
    Me.m_DisplayItemSyncIndex = New DistPanelValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain, "SyncIndex", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "SyncIndex"), Nothing,
                                                  DistPanelValueItem.ValueType.IntegerValue)
    Me.m_DisplayItemSyncLabels = New DistPanelTextItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                              PalDistributionPanel.RowEditorStyle.ExcelSelector, "SyncLabels", Me.m_Localizer.GridRowHeader(Me.DXGridMain, "SyncLabels"), Nothing)

    ' Define the top level rows in the grid.

    Me.DXGridMain.Rows.Clear()

    Me.m_CategoryRowTimeSeries = Me.ConfigureGridDisplayItems_AddCategoryRow(Me.m_Localizer.GridRowHeader(Me.DXGridMain, "TimeSeries"), Nothing)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemModel, Me.m_CategoryRowTimeSeries)
    Me.m_CategoryRowDescription = Me.ConfigureGridDisplayItems_AddCategoryRow(Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Description"), Nothing)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemName, Me.m_CategoryRowDescription)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemCategory, Me.m_CategoryRowDescription)
    Me.m_CategoryRowTransformations = Me.ConfigureGridDisplayItems_AddCategoryRow(Me.m_Localizer.GridRowHeader(Me.DXGridMain, "Transformations"), Nothing)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemFunction, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemShift, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemTrend, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemC0, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemCN1, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSeasonalize, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSeasonalPeriod, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSeasonalTerm, Me.m_CategoryRowTransformations)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSeasonalIndex, Me.m_CategoryRowTransformations)
    Me.m_CategoryRowGeneral = Me.ConfigureGridDisplayItems_AddCategoryRow(Me.m_Localizer.GridRowHeader(Me.DXGridMain, "General"), Nothing)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSeriesRange, Me.m_CategoryRowGeneral)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSynchronization, Me.m_CategoryRowGeneral)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSyncRange, Me.m_CategoryRowGeneral)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSyncIndex, Me.m_CategoryRowGeneral)
    Me.ConfigureGridDisplayItems_AddOneRow(Me.m_DisplayItemSyncLabels, Me.m_CategoryRowGeneral)

    Me.AutoSizeGridColumns()

  End Sub

  ''' <summary>
  ''' Assigning Nothing leaves the grid unchanged. Assigning the same object again rebuilds the
  ''' parameter rows from it.
  ''' </summary>
  Public WriteOnly Property Definition As TSDefinition
    Set(ByVal value As TSDefinition)
      Me.m_Definition = value
      Me.DefinitionUpdated()
    End Set
  End Property

  Public Sub DefinitionUpdated()

    ' If it is not the first time we assign the distribution object to the control
    If Me.m_Definition IsNot Nothing Then

      Me.DXGridMain.BeginUpdate()
      Try

        ' Clear any variables.

        Me.m_DisplayItemsModelParameters.Clear()
        Me.m_DisplayItemsStartValues.Clear()
        ' Clearing the category removes the previous model's parameter rows. The model row is
        ' re-added first so it stays on top.
        Me.m_CategoryRowTimeSeries.ChildRows.Clear()

        ' Configure the basic rows.
        Me.m_DisplayItemModel.GridValue = Me.m_Definition.ModelDisplayName
        Me.m_CategoryRowTimeSeries.ChildRows.Add(Me.m_DisplayItemModel.GridRow)

        ' Configure time-series-model specific rows.  First parameters;
        Dim l_InputsSeen As Boolean = False
        For i As Integer = 0 To Me.m_Definition.ParametersInfo.Length - 1
          Dim l_ParameterInfo As ParameterInfo = Me.m_Definition.ParametersInfo(i)
          Dim l_Parameters As FlexibleValue = Me.m_Definition.Parameters(i)
          ' Add a separator to the first parameters after the model params
          Dim l_Category As String = ""
          ' Only the first start value gets the "|" name prefix. DXGridMain_Paint draws it as
          ' the separator between model parameters and start values.
          If Not l_InputsSeen AndAlso Not l_ParameterInfo.ModelParameter Then
            l_Category = "|"
            l_InputsSeen = True
          End If
          Dim l_Param As New DistPanelValueItem(Me.m_Context, Me.m_ContextCell, Me.DXGridMain,
                                                l_Category & l_ParameterInfo.Name,
                                                l_ParameterInfo.DisplayName, l_ParameterInfo.Description,
                                                DistPanelValueItem.ValueType.DoubleValue, l_Parameters,
                                                False, l_ParameterInfo.DisplayNameHTML)
          l_Param.MinimumAllowedValue = l_ParameterInfo.MinValue
          l_Param.MaximumAllowedValue = l_ParameterInfo.MaxValue
          If l_ParameterInfo.ModelParameter Then
            Me.m_DisplayItemsModelParameters.Add(l_Param)
          Else
            Me.m_DisplayItemsStartValues.Add(l_Param)
          End If
          Me.ConfigureGridDisplayItems_AddOneRow(l_Param, Me.m_CategoryRowTimeSeries)

        Next i

        Me.ComboValueFunction = Me.m_Definition.Func
        Me.m_DisplayItemShift.FlexValue = Me.m_Definition.Shift

        Me.ComboValueIntegrationOrder = Me.m_Definition.IntegrationOrder
        Me.m_DisplayItemC0.FlexValue = Me.m_Definition.C0
        Me.m_DisplayItemCN1.FlexValue = Me.m_Definition.CN1

        Me.ComboValueSeasonalize = Me.m_Definition.Seasonalize
        Me.m_DisplayItemSeasonalPeriod.FlexValue = Me.m_Definition.SeasonalPeriod
        Me.m_DisplayItemSeasonalTerm.FlexValue = Me.m_Definition.SeasonalTerm
        Me.m_DisplayItemSeasonalIndex.FlexValue = Me.m_Definition.SeasonalIndex

        Me.m_DisplayItemCategory.FlexValue = Me.m_Definition.Category
        Me.m_DisplayItemName.FlexValue = Me.m_Definition.Name

        Me.ComboValueSynchronization = Me.m_Definition.Synchronization
        Me.m_DisplayItemSyncRange.FlexValue = Me.m_Definition.SyncRange
        Me.m_DisplayItemSyncIndex.FlexValue = Me.m_Definition.SyncIndex
        Me.m_DisplayItemSyncLabels.FlexValue = Me.m_Definition.SyncLabels

        ' Change the edit status according to what type of definition we are dealing with
        ' take away the ability to edit the trade function from various known logReturn series
        Dim l_EditParam As Boolean = Not Me.m_Definition.IsLogReturnRequired
        Me.ConfigureGridDisplayItems_EnableEdit(Me.m_DisplayItemFunction, l_EditParam)
        Me.ConfigureGridDisplayItems_EnableEdit(Me.m_DisplayItemTrend, l_EditParam)

        ' UpdateControl also writes the panel values back into m_Definition and runs the error
        ' check, so assigning a definition can change it. An IntegrationOrder of 3 comes back as
        ' 0, and Parameters is reordered with model parameters first. If synchronization is set
        ' without a sync range, the range selector is requested during load.
        Me.UpdateControl()

      Finally
        Me.DXGridMain.EndUpdate()
        Me.DXGridMain.RefreshDataSource()
      End Try

    End If

  End Sub

#End Region

#Region " Events "

  ''' <summary>
  ''' This is raised after a user edit has been written into m_Definition.
  ''' </summary>
  Public Event DistributionParametersUpdated()
  Public Event SeriesRangeUpdateRequested(ByVal p_SeriesRange As Excel.Range)
  Public Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)
  Public Event AboutToDisplayFunctionSelector(ByVal p_FunctionName As String)

#End Region

#Region " Member Variables "

  Private m_Context As RiskContext
  Private m_Localizer As FormLocalizer
  Private m_BarManager As BarManager

  ' These buttons hide themselves when the editor box is not active.  We need to keep track of them to change
  '  their visibility.
  Private WithEvents m_ExcelSelector, m_ModelSelector, m_TableEditButton, m_SpinButtonUp, m_SpinButtonDown As EditorButton
  Private WithEvents m_CheckItem As RepositoryItemCheckEdit
  Private WithEvents m_ComboItem As RepositoryItemComboBox
  ''' <summary>
  ''' This stays Nothing until the first editor is requested for the active cell.
  ''' </summary>
  Private m_HiddenButtonsDisabled_EndTime As Date?

  ' Reference to the current TimeSeriesDefinition object for this control
  Private m_Definition As TSDefinition
  Private m_SeriesRange As Excel.Range
  Private m_ContextCell As Excel.Range

  ' category rows
  Private m_CategoryRowTimeSeries As CategoryRow
  Private m_CategoryRowTransformations As CategoryRow
  Private m_CategoryRowGeneral As CategoryRow
  Private m_CategoryRowDescription As CategoryRow

  ' These are the display items.
  Private m_DisplayItemModel As DistPanelSimpleItem
  Private m_DisplayItemFunction As DistPanelComboValueItem      ' "TrFunc"
  Private m_DisplayItemShift As DistPanelValueItem              ' "Shift"
  Private m_DisplayItemTrend As DistPanelComboValueItem         ' "Trend"
  Private m_DisplayItemC0 As DistPanelValueItem                 ' "C0"
  Private m_DisplayItemCN1 As DistPanelValueItem                ' "CN1"
  Private m_DisplayItemSeasonalize As DistPanelComboValueItem   ' "Seasonalize"
  Private m_DisplayItemSeasonalPeriod As DistPanelValueItem      ' "SeasonalPeriod"
  Private m_DisplayItemSeasonalTerm As DistPanelTableItem   ' "SeasonalTerm"
  Private m_DisplayItemSeasonalIndex As DistPanelValueItem  ' "SeasonalIndex"
  Private m_DisplayItemSeriesRange As DistPanelRangeItem           ' "SeriesRange"
  Private m_DisplayItemCategory As DistPanelTextItem            ' "Category"
  Private m_DisplayItemName As DistPanelTextItem                ' "Name"
  Private m_DisplayItemSynchronization As DistPanelComboValueItem  ' "Synchronization"
  Private m_DisplayItemSyncRange As DistPanelRangeItem             ' "SyncRange"
  Private m_DisplayItemSyncIndex As DistPanelValueItem             ' "SyncIndex"
  Private m_DisplayItemSyncLabels As DistPanelTextItem             ' "SyncLabels"

  ''' <summary>
  ''' Each list keeps the ParametersInfo order. Together, model parameters then start values, they
  ''' define the argument numbering used by the error check and the Parameters array.
  ''' </summary>
  Private m_DisplayItemsModelParameters As New List(Of DistPanelValueItem)
  Private m_DisplayItemsStartValues As New List(Of DistPanelValueItem)

  Private m_RepositoryItems As Dictionary(Of PalDistributionPanel.RowEditorStyle, RepositoryItem)

#End Region

#Region " Combo Box Value Functions "

  ''' <summary>
  ''' The combo index follows the item order built in InitializeRows (None, Exponential, Square),
  ''' and any other index reads as None. Reordering the items there requires changing both the
  ''' getter and the setter here.
  ''' </summary>
  Private Property ComboValueFunction As FunctionalType
    Get
      Select Case Me.m_DisplayItemFunction.FlexValue.ValueAsInteger
        Case 1 : Return FunctionalType.ln
        Case 2 : Return FunctionalType.sqrt
        Case Else : Return FunctionalType.None
      End Select
    End Get
    Set(ByVal value As FunctionalType)
      Select Case value
        Case FunctionalType.ln : Me.m_DisplayItemFunction.FlexValue = New FlexibleValue(Me.m_Context, 1)
        Case FunctionalType.sqrt : Me.m_DisplayItemFunction.FlexValue = New FlexibleValue(Me.m_Context, 2)
        Case Else : Me.m_DisplayItemFunction.FlexValue = New FlexibleValue(Me.m_Context, 0)
      End Select
    End Set
  End Property

  ''' <summary>
  ''' The combo index is the integration order itself, 0 to 2. Values outside that range become 0
  ''' rather than the nearest bound, so 3 reads and stores as 0.
  ''' </summary>
  Private Property ComboValueIntegrationOrder As Integer
    Get
      Dim l_CInt As Integer = Me.m_DisplayItemTrend.FlexValue.ValueAsInteger
      If l_CInt <= 2 AndAlso l_CInt >= 0 Then Return l_CInt
      Return 0
    End Get
    Set(ByVal value As Integer)
      Me.m_DisplayItemTrend.FlexValue = New FlexibleValue(Me.m_Context, If(value > 2 OrElse value < 0, 0, value))
    End Set
  End Property

  ''' <summary>
  ''' Indices 0 to 3 follow the item order None, First, Second, Additive in InitializeRows.
  ''' Unknown indices read as None.
  ''' </summary>
  Private Property ComboValueSeasonalize As Native.TimesSeries.SeasonalityType
    Get
      Select Case Me.m_DisplayItemSeasonalize.FlexValue.ValueAsInteger
        Case 1 : Return Native.TimesSeries.SeasonalityType.differenced
        Case 2 : Return Native.TimesSeries.SeasonalityType.doubly_differenced
        Case 3 : Return Native.TimesSeries.SeasonalityType.Additive
        Case Else : Return Native.TimesSeries.SeasonalityType.None
      End Select
    End Get
    Set(ByVal p_NewValue As Native.TimesSeries.SeasonalityType)
      Select Case p_NewValue
        Case Native.TimesSeries.SeasonalityType.differenced : Me.m_DisplayItemSeasonalize.FlexValue = New FlexibleValue(Me.m_Context, 1)
        Case Native.TimesSeries.SeasonalityType.doubly_differenced : Me.m_DisplayItemSeasonalize.FlexValue = New FlexibleValue(Me.m_Context, 2)
        Case Native.TimesSeries.SeasonalityType.Additive : Me.m_DisplayItemSeasonalize.FlexValue = New FlexibleValue(Me.m_Context, 3)
        Case Else : Me.m_DisplayItemSeasonalize.FlexValue = New FlexibleValue(Me.m_Context, 0)
      End Select
    End Set
  End Property

  ''' <summary>
  ''' Indices follow the items No, Last, First, Any, and the fourth item, "Any", maps to
  ''' SpecificPeriod.
  ''' </summary>
  Private Property ComboValueSynchronization As TSDefinition.SynchronizationType
    Get
      Select Case Me.m_DisplayItemSynchronization.FlexValue.ValueAsInteger
        Case 1 : Return TSDefinition.SynchronizationType.LastValue
        Case 2 : Return TSDefinition.SynchronizationType.FirstValue
        Case 3 : Return TSDefinition.SynchronizationType.AnyValue
        Case Else : Return TSDefinition.SynchronizationType.None
      End Select
    End Get
    Set(ByVal p_NewValue As TSDefinition.SynchronizationType)
      Select Case p_NewValue
        Case TSDefinition.SynchronizationType.LastValue : Me.m_DisplayItemSynchronization.FlexValue = New FlexibleValue(Me.m_Context, 1)
        Case TSDefinition.SynchronizationType.FirstValue : Me.m_DisplayItemSynchronization.FlexValue = New FlexibleValue(Me.m_Context, 2)
        Case TSDefinition.SynchronizationType.AnyValue : Me.m_DisplayItemSynchronization.FlexValue = New FlexibleValue(Me.m_Context, 3)
        Case Else : Me.m_DisplayItemSynchronization.FlexValue = New FlexibleValue(Me.m_Context, 0)
      End Select
    End Set
  End Property

#End Region

#Region " DXGrid Configuration "

  Private Sub AutoSizeGridColumns()
    ' Make all the columns big enough to fit the contents, which we should know because any fields that are not used for the current distribution are hidden
    'Compile a list of visible rows
    Dim l_Rows As List(Of BaseRow) = Me.DXGridMain.Rows.ToList
    ' This is breadth-first flattening. The list grows while it is walked by index, so nested
    ' child rows are reached too, and the loop stops once no row adds more.
    Dim l_Index As Integer = 0
    Do While l_Index < l_Rows.Count()
      l_Rows.AddRange(l_Rows(l_Index).ChildRows)
      l_Index += 1
    Loop
    ' Hidden rows are shown during BestFit so that the header width fits every row and does not
    ' jump when later edits toggle row visibility.
    Dim l_HiddenRows() As BaseRow = (From row As BaseRow In l_Rows Where Not row.Visible).ToArray
    'Show these rows
    For Each row As BaseRow In l_HiddenRows
      row.Visible = True
    Next row
    Me.DXGridMain.BestFit()
    'Now hide them again
    For Each row As BaseRow In l_HiddenRows
      row.Visible = False
    Next
    ' Add a little bit because BestFit seems to be too snug for some reason.
    Me.DXGridMain.RowHeaderWidth += 16
  End Sub

  Private Function CreateRowIconRect(ByVal p_BoundRect As Rectangle, ByVal p_IconSize As Size) As Rectangle

    ' The icon sits at the right edge with a gap of 5% of its width and is centred vertically.
    ' Example: bounds with right 200, top 10 and height 22 and a 16-pixel icon give x = 183 and
    ' y = 13.
    Return New Rectangle(p_BoundRect.Right - CInt(1.05 * p_IconSize.Width), p_BoundRect.Top + (p_BoundRect.Height - p_IconSize.Height) \ 2, p_IconSize.Width, p_IconSize.Height)

  End Function

#End Region

#Region " Event Handlers "

  '''<summary>
  ''' Checks the definition for errors and shows them as tooltips on the parameter rows.
  '''</summary>
  Private Sub CheckDistributionForErrors(ByVal p_DistDefinition As TSDefinition)

    Dim l_DistErrInfo As RunningExcelSimLibContext.DistributionErrInfo
    Try

      l_DistErrInfo = RunningExcelSimLibContext.CheckDistributionForErrors(Me.m_ContextCell, p_DistDefinition.ExcelFunction(False, False), True)

      ' Clear out any existing tool tip information from prior checks.
      For Each l_ItemValue As DistPanelValueItem In Me.m_DisplayItemsModelParameters
        ' Tooltips are cleared before each check, so arguments that are now valid lose their
        ' marker.
        l_ItemValue.ErrorTooltip = Nothing
      Next l_ItemValue
      For Each l_ItemValue As DistPanelValueItem In Me.m_DisplayItemsStartValues
        l_ItemValue.ErrorTooltip = Nothing
      Next l_ItemValue

      If l_DistErrInfo IsNot Nothing AndAlso l_DistErrInfo.ErrType = RunningExcelSimLibContext.DistributionErrInfo.ErrorType.BadArgs Then
        For Each l_ArgInfo As RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo In l_DistErrInfo.BadArgsInfo
          Dim l_ZeroBasedArgNum As Integer = l_ArgInfo.ArgNum
          Dim l_ErrorMsg As String
          Select Case l_ArgInfo.ErrType
            Case RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.Missing
              l_ErrorMsg = Me.m_Localizer.MiscText("ParameterIsMissing")
            Case RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidType
              l_ErrorMsg = Me.m_Localizer.MiscText("ParameterIsInvalidType")
            Case RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidValue
              l_ErrorMsg = Me.m_Localizer.MiscText("ParameterIsInvalidValue")
            Case Else
              ' An unknown error type throws and, through the catch below, stops marking the
              ' remaining arguments.
              Throw New ArgumentOutOfRangeException("ErrType")
          End Select

          ' The tooltip is HTML-formatted: a bold label, then the message.
          l_ErrorMsg = "<b>" & Me.m_Localizer.MiscText("ErrorLabel") & "</b> " & l_ErrorMsg
          ' Argument numbers below the model-parameter count address model parameters, and the
          ' rest address start values. Example: with 3 model parameters, argument 4 marks the
          ' second start value. An argument number past both lists throws and ends the loop
          ' through the outer catch, leaving tooltips already set in place.
          If l_ZeroBasedArgNum < Me.m_DisplayItemsModelParameters.Count Then
            Me.m_DisplayItemsModelParameters(l_ZeroBasedArgNum).ErrorTooltip = l_ErrorMsg
          Else
            Me.m_DisplayItemsStartValues(l_ZeroBasedArgNum - Me.m_DisplayItemsModelParameters.Count).ErrorTooltip = l_ErrorMsg
          End If
        Next l_ArgInfo
      End If

    Catch ex As Exception
    End Try

  End Sub

  ''' <summary>
  ''' Configures the grid: its unbound data source, repository items and options.
  ''' </summary>
  Private Sub DXGridMain_Initialize()

    ' Give the PropertyGridControl an unbound data source of 1 record and add event handlers for requests for the property values, etc.
    Dim l_UnboundSource = New DevExpress.Data.UnboundSource
    ' There is a single unbound record: the vertical grid shows one column of values, one row
    ' per property, all supplied through CustomUnboundData.
    l_UnboundSource.SetRowCount(1)
    Me.DXGridMain.DataSource = l_UnboundSource

    Me.ConfigureRepositoryItemsAndButtons()
    With Me.DXGridMain

      ' Configure Filtering, Menus, Layout, View, Header Panel.
      .OptionsFilter.AllowFilter = False
      .OptionsMenu.EnableContextMenu = False
      .LayoutStyle = LayoutViewStyle.SingleRecordView
      .OptionsView.AutoScaleBands = True
      .OptionsView.FixRowHeaderPanelWidth = True
      .OptionsView.ShowRootLevelIndent = False
      .OptionsView.LevelIndent = 0
      .OptionsView.ShowButtons = False
      .OptionsBehavior.ResizeRowValues = False
      .OptionsBehavior.ResizeRowHeaders = False
      .OptionsBehavior.ShowEditorOnMouseUp = False
      .OptionsBehavior.AutoSelectAllInEditor = True
      ' Enter moves to the next row, while Tab is not used for moving between rows.
      .OptionsBehavior.UseEnterAsTab = True
      .OptionsBehavior.UseTabKey = False
      .Appearance.RowHeaderPanel.BackColor = System.Drawing.Color.Beige
      ' The beige header colour is turned off in high-contrast mode so the system colours apply.
      .Appearance.RowHeaderPanel.Options.UseBackColor = Not SystemInformation.HighContrast
      .OptionsView.MinRowAutoHeight = 22
      .ShowButtonMode = ShowButtonModeEnum.Default

    End With

    ' Set the ToolTipController to be the tooltip controller used by the VGridControl.  This is so we don't
    '  have a per-object tooltip controller appearing on all the forms.
    Me.DXGridMain.ToolTipController = Me.DXToolTipController

  End Sub

  Private Sub ConfigureRepositoryItemsAndButtons()

    ' Create a set of repository items so that we can set different edit behavior for certain
    '  rows, like DropDown Combo boxes etc.  The repository item for a row is chosen in
    '  CustomRecordCellEdit according to the row's editor style.
    If Me.m_RepositoryItems IsNot Nothing Then
      For Each l_OldItem As RepositoryItem In Me.m_RepositoryItems.Values
        Dim l_OldButtonEdit As RepositoryItemButtonEdit = TryCast(l_OldItem, RepositoryItemButtonEdit)
        If l_OldButtonEdit IsNot Nothing Then RemoveHandler l_OldButtonEdit.ButtonPressed, AddressOf Me.RepositoryItemButtonEdit_ButtonPressed
        Me.DXGridMain.RepositoryItems.Remove(l_OldItem)
      Next l_OldItem
    End If
    Me.m_RepositoryItems = New Dictionary(Of PalDistributionPanel.RowEditorStyle, RepositoryItem)

    ' A single EditorButton instance of each kind is shared by several repository items. Its
    ' Click handler cannot tell which item raised it and works from DXGridMain.FocusedRow.
    Me.m_ExcelSelector = Me.CreateCustomEditorButton(SVGButtonImage.Grid, "DXGridMainExcelSelector")
    Me.m_ModelSelector = Me.CreateStandardEllipsisButton("DXGridMainModelSelector")
    Me.m_TableEditButton = Me.CreateStandardEllipsisButton("DXGridMainTableEditButton")
    Me.m_SpinButtonDown = New EditorButton(ButtonPredefines.SpinDown)
    Me.m_SpinButtonUp = New EditorButton(ButtonPredefines.SpinUp)

    Me.SetEditorButtonAlwaysVisible(False, Me.m_ExcelSelector)
    Me.SetEditorButtonAlwaysVisible(True, Me.m_ModelSelector)
    Me.SetEditorButtonAlwaysVisible(True, Me.m_TableEditButton)
    Me.SetEditorButtonAlwaysVisible(False, Me.m_SpinButtonDown)
    Me.SetEditorButtonAlwaysVisible(False, Me.m_SpinButtonUp)

    Me.CreateButtonRepositoryItem(PalDistributionPanel.RowEditorStyle.ExcelSelector, False,
                                  Me.m_ExcelSelector)
    Me.CreateButtonRepositoryItem(PalDistributionPanel.RowEditorStyle.FunctionSelector, True,
                                  Me.m_ModelSelector)
    Me.CreateButtonRepositoryItem(PalDistributionPanel.RowEditorStyle.NumericParameter, False,
                                  Me.m_SpinButtonDown, Me.m_SpinButtonUp, Me.m_ExcelSelector)
    Me.CreateButtonRepositoryItem(PalDistributionPanel.RowEditorStyle.TableEdit, False,
                                  Me.m_ExcelSelector, Me.m_TableEditButton)
    Me.CreateButtonRepositoryItem(PalDistributionPanel.RowEditorStyle.TableEditNotFocused, False,
                                  Me.m_TableEditButton)

    ' Set up the checkbox editor.
    Me.m_CheckItem = New RepositoryItemCheckEdit
    Me.m_CheckItem.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
    Me.m_CheckItem.Caption = ""
    Me.DXGridMain.RepositoryItems.Add(Me.m_CheckItem)
    Me.m_RepositoryItems.Add(PalDistributionPanel.RowEditorStyle.CheckEdit, Me.m_CheckItem)

    Me.m_ComboItem = New RepositoryItemComboBox
    ' Typing is disabled, so a combo value can only come from the list.
    Me.m_ComboItem.TextEditStyle = TextEditStyles.DisableTextEditor
    Me.DXGridMain.RepositoryItems.Add(Me.m_ComboItem)
    Me.m_RepositoryItems.Add(PalDistributionPanel.RowEditorStyle.ComboEdit, Me.m_ComboItem)

  End Sub

  Private Sub SetEditorButtonAlwaysVisible(ByVal p_AlwaysVisible As Boolean, ByVal p_Button As EditorButton)
    ' The flag lives in the button's Tag. GetEditorButtonAlwaysVisible reads it back and treats
    ' a Tag that is not a Boolean as False.
    p_Button.Tag = p_AlwaysVisible
  End Sub

  Private Function GetEditorButtonAlwaysVisible(ByVal p_Button As EditorButton) As Boolean
    Try
      Return DirectCast(p_Button.Tag, Boolean)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Private Function CreateButtonRepositoryItem(ByVal p_Style As PalDistributionPanel.RowEditorStyle,
                                              ByVal p_DisableText As Boolean,
                                              ByVal ParamArray p_ButtonsToAdd() As EditorButton) As RepositoryItemButtonEdit
    Dim l_Item As New RepositoryItemButtonEdit()
    ' With the text editor disabled, the model row can change only through its selector button.
    If p_DisableText Then l_Item.TextEditStyle = TextEditStyles.DisableTextEditor
    ' A new RepositoryItemButtonEdit carries a default ellipsis button. Clearing it leaves only
    ' the listed buttons.
    l_Item.Buttons.Clear()
    l_Item.Buttons.AddRange(p_ButtonsToAdd)
    Me.DXGridMain.RepositoryItems.Add(l_Item)
    Me.m_RepositoryItems.Add(p_Style, l_Item)
    AddHandler l_Item.ButtonPressed, AddressOf Me.RepositoryItemButtonEdit_ButtonPressed
    Return l_Item
  End Function

  Private Function CreateCustomEditorButton(ByVal p_SVGImage As SVGButtonImage, ByVal p_ButtonId As String) As EditorButton
    Dim l_Button As New EditorButton(ButtonPredefines.Glyph)
    l_Button.ToolTip = m_Localizer.RepositoryButtonToolTip(p_ButtonId)
    SVGImages.ApplySVGButtonImage(l_Button.ImageOptions, p_SVGImage, 16)
    Return l_Button
  End Function

  Private Function CreateStandardEllipsisButton(ByVal p_ButtonId As String) As EditorButton
    Dim l_Button As New EditorButton(ButtonPredefines.Ellipsis)
    l_Button.ToolTip = m_Localizer.RepositoryButtonToolTip(p_ButtonId)
    Return l_Button
  End Function

  Private Sub PalTimeSeriesPanel_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
    Me.AutoSizeGridColumns()
  End Sub

  ''' <summary>
  ''' Handles the Excel combo button on the distribution panel.  It requests an excel selector
  ''' for the appropriate object and applies it to the grid cell triggered.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ExcelSelector_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_ExcelSelector.Click

    ' The shared Excel selector reaches this handler from every row style that carries it, so
    ' the focused row decides the target.
    Dim l_DisplayItem As DistPanelGridItem = Me.IdentifyDisplayItem(Me.DXGridMain.FocusedRow)
    If l_DisplayItem IsNot Nothing Then
      If l_DisplayItem Is Me.m_DisplayItemSeriesRange Then
        Me.InvokeExcelSelector_SeriesRange()
      Else
        Me.InvokeExcelSelector_GridValue(l_DisplayItem)
      End If
    End If

  End Sub

  Private Sub InvokeExcelSelector_SeriesRange()

    Try
      Dim l_Args As New ExcelRangeSelectorEventArgs(m_Context, Sub(p_Info As RangeQueryResult)
                                                                 ' Reselecting an equivalent range does nothing,
                                                                 ' which avoids a full rebuild.
                                                                 If Not XLRange.Equivalent(p_Info.Range, Me.m_SeriesRange) Then
                                                                   RaiseEvent SeriesRangeUpdateRequested(p_Info.Range)
                                                                 End If
                                                               End Sub)
      RaiseEvent DisplayExcelRangeSelector(l_Args)
    Catch ex As Exception
    End Try

  End Sub

  Private Sub InvokeExcelSelector_GridValue(ByVal p_DisplayItem As DistPanelGridItem)

    Try
      Dim l_Args As New ExcelRangeSelectorEventArgs(m_Context, Sub(p_Info As RangeQueryResult)
                                                                 ' The range is stored as a reference with a leading
                                                                 ' "=".
                                                                 Dim l_DisplayValue As String = StringUtil.AddLeadingString(XLRange.ToDialogDisplayString(p_Info.Range), "=")
                                                                 p_DisplayItem.GridValue = l_DisplayValue
                                                                 Me.DXGridMain.PostEditor()
                                                                 Me.UpdateControl()
                                                                 RaiseEvent DistributionParametersUpdated()
                                                               End Sub)
      RaiseEvent DisplayExcelRangeSelector(l_Args)
    Catch ex As Exception
    End Try

  End Sub

  Private Sub DistributionTypeSelector_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles m_ModelSelector.Click
    RaiseEvent AboutToDisplayFunctionSelector(Me.m_Definition.ModelId)
  End Sub

  Private Sub TableEditButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_TableEditButton.Click

    ' The open editor is closed first so that a value still being typed is committed before the
    ' terms are read.
    Me.DXGridMain.CloseEditor()

    ' Get existing data
    Dim l_CaptionPrefix As String = Me.m_Localizer.MiscText("SeasonalTermEditor_WindowCaption")
    Dim l_Fields As New PalFieldInfoCollection("SeasonalTerms", l_CaptionPrefix)
    With l_Fields
      .Add(New RiskFieldInfo("Index", Me.m_Localizer.MiscText("SeasonalTermEditor_ColumnHeader_Index"), -1) With {.IsFixed = True, .Width = 50, .AllowFocus = False, .CellBackColor = System.Drawing.Color.Beige, .DataType = PalFieldDataType.Double})
      .Add(New RiskFieldInfo("Term", Me.m_Localizer.MiscText("SeasonalTermEditor_ColumnHeader_Term"), -1) With {.AllowEdit = True, .DataType = PalFieldDataType.Double})
    End With

    Dim l_Data As List(Of Double()) = Me.GetSeasonalTermsForEdit()
    If l_Data Is Nothing Then Return

    Dim l_TableEditor As IEditTableDialog = m_Context.CreateTableEditor(l_Fields, l_Data,
                                                True, Nothing, Me.ParentForm, Nothing)
    If Not l_TableEditor.DisplayEditor() Then Return

    ' using the editor results update the display item and return the data
    l_Data = l_TableEditor.Data
    ' Only the Term column is written back. The Index column is display-only and is regenerated
    ' on the next edit.
    Me.m_DisplayItemSeasonalTerm.FlexValue = New FlexibleValue(Me.m_Context, (From d As Double() In l_Data Select d(1)).ToArray(), Nothing)
    Me.DXGridMain.RefreshDataSource()
    Me.UpdateControl()

    RaiseEvent DistributionParametersUpdated()
    Me.DXGridMain.ShowEditor()

  End Sub

  ''' <summary>
  ''' The seasonality check throws rather than returning Nothing, and TableEditButton_Click does
  ''' not catch it. The table editor must therefore be reachable only while seasonality is set.
  ''' </summary>
  Private Function GetSeasonalTermsForEdit() As List(Of Double())

    ' We can only do this if a seasonality is specified.
    If Me.m_Definition.Seasonalize = Native.TimesSeries.SeasonalityType.None Then Throw New Exception("Invalid window state.")

    ' How many rows -- derived from seasonality and period.
    Dim l_SeasonalCount As Integer
    Try
      ' Second-order seasonality needs two terms per period, so period 12 gives 24 rows. If the
      ' period cannot be resolved, the message is shown to the user and returning Nothing
      ' cancels the edit.
      If Me.m_Definition.Seasonalize = Native.TimesSeries.SeasonalityType.doubly_differenced Then
        l_SeasonalCount = 2 * m_Definition.GetResolvedSeasonalPeriod()
      Else
        l_SeasonalCount = m_Definition.GetResolvedSeasonalPeriod()
      End If
    Catch ex As Exception
      Me.m_Context.DisplayAppMessage(ex.Message)
      Return Nothing
    End Try

    Dim l_SeasonalTerm() As Double
    Try
      l_SeasonalTerm = Me.m_Definition.GetResolvedSeasonalTerms(True)
    Catch ex As Exception
      l_SeasonalTerm = {}
    End Try
    ' The term list is cut or zero-padded to exactly l_SeasonalCount entries: for 3 terms and a
    ' count of 4, one 0 is appended. Terms that cannot be resolved start as an empty array, so
    ' every row becomes 0.
    If l_SeasonalTerm.Length > l_SeasonalCount Then
      l_SeasonalTerm = l_SeasonalTerm.Take(l_SeasonalCount).ToArray
    ElseIf l_SeasonalTerm.Length < l_SeasonalCount Then
      ' New Double(n - 1) {} holds n zeros, here exactly the missing count.
      l_SeasonalTerm = l_SeasonalTerm.Concat(New Double(l_SeasonalCount - l_SeasonalTerm.Length - 1) {}).ToArray
    End If

    ' rows are [start]...[end]; columns are [index+start][value]
    Dim l_IndexFirst As Integer
    If Me.m_Definition.Seasonalize = Native.TimesSeries.SeasonalityType.Additive Then
      l_IndexFirst = 1
    Else
      ' Non-additive terms are indexed so that the last one is 0, and additive terms start at 1.
      ' Example: period 4 with Second gives 8 rows indexed -7 to 0, Additive gives 1 to 4, and
      ' First gives -3 to 0.
      l_IndexFirst = -l_SeasonalCount + 1
    End If
    Dim l_RetVal As New List(Of Double())(l_SeasonalCount)
    For i As Integer = 0 To l_SeasonalCount - 1
      l_RetVal.Add({l_IndexFirst + i, l_SeasonalTerm(i)})
    Next
    Return l_RetVal

  End Function

  Private Sub SpinButtonUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SpinButtonUp.Click
    Me.DoSpinnerChange(0)
  End Sub

  Private Sub SpinButtonDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SpinButtonDown.Click
    Me.DoSpinnerChange(1)
  End Sub

  Private Sub DoSpinnerChange(ByVal p_UpOrDown As Integer)
    Try
      Me.DXGridMain.HideEditor()
      ' Any failure, such as a focused row that is not a value item, is ignored. The editor is
      ' reopened in every case.
      CType(Me.IdentifyDisplayItem(Me.DXGridMain.FocusedRow), DistPanelValueItem).ApplySpinnerIncrement(p_UpOrDown)
      Me.UpdateControl()
      RaiseEvent DistributionParametersUpdated()
    Catch ex As Exception
    Finally
      Me.DXGridMain.ShowEditor()
    End Try
  End Sub

  Private Sub DXGridMain_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles DXGridMain.FocusedRowChanged

    If e.Row IsNot Nothing Then

      Try

        Dim l_DisplayItem As DistPanelGridItem = Me.IdentifyDisplayItem(e.Row)
        l_DisplayItem.EditorActivated()

        ' Fill the combo box with the items of this row.
        If l_DisplayItem.RowEditorStyle = PalDistributionPanel.RowEditorStyle.ComboEdit Then
          ' m_ComboItem is shared by every combo row, so its list is reloaded from the focused
          ' row each time focus moves. The item order defines the index that the ComboValue
          ' properties map.
          Me.m_ComboItem.Items.Clear()
          Me.m_ComboItem.Items.AddRange(TryCast(l_DisplayItem, DistPanelComboValueItem)?.ComboItems)
        End If

      Catch ex As Exception
      End Try

    End If

  End Sub

  ''' <summary>
  ''' Handles the drawing of the row headers to mark rows with invalid data with an error icon.
  ''' </summary>
  Private Sub DXGridMain_CustomDrawRowHeaderCell(sender As Object, e As CustomDrawRowHeaderCellEventArgs) Handles DXGridMain.CustomDrawRowHeaderCell

    Try

      Dim l_DisplayItem As DistPanelGridItem = Me.IdentifyDisplayItem(e.Row)

      If l_DisplayItem Is Nothing Then

        Return

      ElseIf l_DisplayItem.HasErrorTooltip Then

        Dim l_ScaleFactor As SizeF = e.Row.Grid.ScaleFactor
        ' The 16-pixel icon is scaled with the grid, so a 1.5 scale factor renders it at 24 by
        ' 24.
        Dim l_ImageSize As New Size(CInt(16 * l_ScaleFactor.Width), CInt(16 * l_ScaleFactor.Height))
        Using l_Image As Image = SVGImages.GetButtonImage(SVGButtonImage.ErrorPoint).Render(l_ImageSize)
        ' Default drawing runs first and the icon is painted over it. Handled stops the grid
        ' from drawing the header a second time.
        e.DefaultDraw()
        e.Graphics.DrawImage(l_Image, Me.CreateRowIconRect(e.Bounds, l_ImageSize))
        End Using
        e.Handled = True

      End If
    Catch ex As Exception
      e.Handled = False
    End Try

  End Sub

  ''' <summary>
  ''' Handles the requesting of data from the Unbound source. 
  ''' </summary>
  Private Sub DXGridViewMain_CustomUnboundColumnData(sender As Object, e As CustomDataEventArgs) Handles DXGridMain.CustomUnboundData

    Try
      Dim l_DisplayItem As DistPanelGridItem = Me.IdentifyDisplayItem(e.Row)
      If e.IsGetData Then
        ' Every cell value is read from the display item tagged on its row.
        e.Value = l_DisplayItem.GridValue
        Return
      ElseIf e.IsSetData Then

        ' The series range item is special -- it classifies the whole model.  If this changes, must re-init everything.
        If l_DisplayItem Is Me.m_DisplayItemSeriesRange Then
          ' Text that cannot be parsed, or a range equivalent to the current one, is ignored.
          ' Otherwise the new range is only reported through SeriesRangeUpdateRequested and
          ' nothing is stored here.
          Dim l_NewSeriesRange As Excel.Range = XLRange.FromDialogDisplayString(CStr(e.Value), Me.m_Context.ExcelApplication)
          If l_NewSeriesRange Is Nothing OrElse XLRange.Equivalent(l_NewSeriesRange, Me.m_SeriesRange) Then Return
          RaiseEvent SeriesRangeUpdateRequested(l_NewSeriesRange)

        Else

          ' Other rows store the value, refresh the visibility and sync rules, write the
          ' definition back and rerun the error check, all before listeners are notified.
          l_DisplayItem.GridValue = e.Value
          Me.UpdateControl()
          RaiseEvent DistributionParametersUpdated()

        End If
      End If
    Catch ex As Exception
    End Try

  End Sub

  Private Sub DXGridMain_CustomRecordCellEdit(sender As Object, e As GetCustomRowCellEditEventArgs) Handles DXGridMain.CustomRecordCellEdit
    ' Handle the grid event to set the cells that need a different RepositoryItem to a custom one.
    ' The standard ones are still shown for the other rows etc.
    ' Go through the criteria for showing the special repository items, like ExcelSelectors, ColumnSelectors etc.
    Try
      e.RepositoryItem = Me.DetermineRepositoryItem(e.Row, False)
    Catch ex As Exception
    End Try
  End Sub

  Private Sub DXGridMain_CustomRecordCellEditForEditing(sender As Object, e As GetCustomRowCellEditEventArgs) Handles DXGridMain.CustomRecordCellEditForEditing
    ' Handle the grid event to set the cells that need a different RepositoryItem to a custom one.
    ' The standard ones are still shown for the other rows etc.
    ' Go through the criteria for showing the special repository items, like ExcelSelectors, ColumnSelectors etc.
    Try
      e.RepositoryItem = Me.DetermineRepositoryItem(e.Row, True)
      ' Each time the active cell gets its editor, a 25 ms window opens. During it,
      ' RepositoryItemButtonEdit_ButtonPressed ignores presses on buttons that are not always
      ' visible.
      Me.m_HiddenButtonsDisabled_EndTime = Date.Now.AddMilliseconds(25)
    Catch ex As Exception
    End Try
  End Sub

  Private Function DetermineRepositoryItem(ByVal p_Row As BaseRow, ByVal p_ForActiveEditor As Boolean) As RepositoryItem
    ' Query the given row to see what RepositoryItem should be used for the edit.  The p_ForActiveEditor
    '  flag is True if we are looking for the edit repository item for the ACTIVE cell, which means
    '  we want to show the buttons on the RepositoryItem even if we normally hide them.
    Try
      Dim l_DisplayItem As DistPanelGridItem = Me.IdentifyDisplayItem(p_Row)
      ' Rows that cannot be edited, or whose source is read-only, always use the default editor.
      Dim l_EditorStyle As PalDistributionPanel.RowEditorStyle = If(l_DisplayItem.GridRow.Properties.AllowEdit AndAlso Not l_DisplayItem.GridRow.Properties.IsSourceReadOnly,
        l_DisplayItem.RowEditorStyle,
        0)
      ' Outside the active cell, styles whose buttons hide when inactive fall back to the grid's
      ' default editor (style 0, returned as Nothing). Their buttons therefore appear only while
      ' editing.
      If l_EditorStyle <> 0 AndAlso Not p_ForActiveEditor AndAlso Not Me.RepositoryButtonsAlwaysVisible(l_EditorStyle) Then
        l_EditorStyle = 0
      End If
      ' An inactive table row shows only the table button. The Excel selector joins it once the
      ' row is being edited.
      If Not p_ForActiveEditor AndAlso l_EditorStyle = PalDistributionPanel.RowEditorStyle.TableEdit Then
        l_EditorStyle = PalDistributionPanel.RowEditorStyle.TableEditNotFocused
      End If
      ' A style with no entry in m_RepositoryItems makes the lookup throw, and the catch returns
      ' Nothing, giving the default editor.
      Return If(l_EditorStyle = 0, Nothing, Me.m_RepositoryItems(l_EditorStyle))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Private Function RepositoryButtonsAlwaysVisible(ByVal p_RowEditorStyle As PalDistributionPanel.RowEditorStyle) As Boolean
    Select Case p_RowEditorStyle
      Case PalDistributionPanel.RowEditorStyle.None : Return False
      Case PalDistributionPanel.RowEditorStyle.ExcelSelector : Return False
      Case PalDistributionPanel.RowEditorStyle.NumericParameter : Return False
      Case PalDistributionPanel.RowEditorStyle.FunctionSelector : Return True
      Case PalDistributionPanel.RowEditorStyle.ParameterizationSelector : Return True
      Case PalDistributionPanel.RowEditorStyle.SeedSelector : Return True
      Case PalDistributionPanel.RowEditorStyle.CheckEdit : Return True
      Case PalDistributionPanel.RowEditorStyle.VaryRangeType : Return True
      Case PalDistributionPanel.RowEditorStyle.VaryFunctionType : Return True
      Case PalDistributionPanel.RowEditorStyle.ComboEdit : Return True
      Case PalDistributionPanel.RowEditorStyle.TableEdit : Return True
      Case Else
        ' Only the styles listed here are accepted. Any other style throws, which
        ' DetermineRepositoryItem turns into the default editor.
        Throw New ArgumentOutOfRangeException("RowEditorStyle")
    End Select
  End Function

  Private Sub RepositoryItemButtonEdit_ButtonPressed(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

    ' Before any editor has been shown, m_HiddenButtonsDisabled_EndTime is Nothing, so the
    ' comparison below yields Nothing and no press is ignored.
    Dim l_Now As Date = Date.Now

    ' When "navigating away" from a text editor (such as selecting a different cell while using the text editor),
    '  the _other_ editor will immediately have control.  In practice that means that when you click on cell B1 while
    '  editing cell A1, the buttons in cell B1 will execute for a fraction of an second before reverting to normal mode
    '  (hiding buttons).  That was causing the Model Selector dialog to be displayed when it was not intended to on
    '  mouse-up.  Rather than disable the button, this code ignores the click for a short time after the buttons
    '  are hidden to filter out the unwanted click from this "navigating away" behavior.
    If Not Me.GetEditorButtonAlwaysVisible(e.Button) AndAlso (Me.m_HiddenButtonsDisabled_EndTime >= l_Now) Then
      ' Restart editor -- still inactive, button doesn't have always visible attribute set.
      Me.DXGridMain.HideEditor()
      Me.DXGridMain.ShowEditor()
    End If

  End Sub

  Public Sub ComboItem_EditValueChanged(sender As Object, e As EventArgs) Handles m_ComboItem.EditValueChanged
    ' Force a refresh of the editor when an item is selected so all values update.
    Me.DXGridMain.CloseEditor()
    Me.DXGridMain.ShowEditor()
  End Sub

  Private Sub DXGridMain_ShownEditor(ByVal sender As Object, ByVal e As EventArgs) Handles DXGridMain.ShownEditor
    Dim l_EditorToSync As BaseEdit = Me.DXGridMain.ActiveEditor
    If l_EditorToSync Is Nothing Then Return
    ' remove specified items from the menu
    WinFormUtil.RemoveIconsFromTextEditContextMenu(l_EditorToSync, Me.m_BarManager)
  End Sub

  Private Sub DXGridMain_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles DXGridMain.Paint
    ' Draw the separators of the rows marked with "|".
    DXGridUtil.DrawRowSeparator(CType(sender, VGridControl), e.Graphics, "|"c)
  End Sub

  Private Sub DXToolTipController_GetActiveObjectInfo(sender As Object, e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs) Handles DXToolTipController.GetActiveObjectInfo
    Try
      If e.SelectedControl IsNot Me.DXGridMain Then Return
      ' Tooltip is already assigned -- move on.
      If e.Info IsNot Nothing Then Return

      Dim l_HitInfo As VGridHitInfo = Me.DXGridMain.CalcHitInfo(e.ControlMousePosition)
      ' Tooltips come from the display item only over row headers, and a tooltip already
      ' supplied takes precedence.
      If l_HitInfo.HitInfoType <> HitInfoTypeEnum.HeaderCell Then Return

      Dim l_Item As DistPanelGridItem = Me.IdentifyDisplayItem(l_HitInfo.Row)
      If l_Item Is Nothing Then Return

      e.Info = l_Item.CreateTooltip
    Catch ex As Exception
    End Try
  End Sub

#End Region

#Region " Support routines "

  Private Function IdentifyDisplayItem(ByVal p_Row As BaseRow) As DistPanelGridItem
    ' Category rows and untagged rows give Nothing.
    Return If(p_Row Is Nothing, Nothing, TryCast(p_Row.Tag, DistPanelGridItem))
  End Function

  Private Sub SelectSyncRange()

    ' Turn synchronization off while the sync range is selected.

    Dim l_CurrentType As TSDefinition.SynchronizationType = Me.ComboValueSynchronization
    Me.ComboValueSynchronization = TSDefinition.SynchronizationType.None

    ' Synchronization is set to None first so that this UpdateControl call does not reach the
    ' check in UpdateControl_SynchronizedFields that opens the selector again. Without it the
    ' selector would be requested recursively. The previous type is put back only inside the
    ' callback.
    Me.UpdateControl()
    Dim l_Args As New ExcelRangeSelectorEventArgs(m_Context, Sub(p_Info As RangeQueryResult)
                                                               Dim l_DisplayValue As String = StringUtil.AddLeadingString(XLRange.ToDialogDisplayString(p_Info.Range), "=")
                                                               Me.m_DisplayItemSyncRange.GridValue = l_DisplayValue
                                                               Me.ComboValueSynchronization = l_CurrentType
                                                               Me.UpdateControl()
                                                               RaiseEvent DistributionParametersUpdated()
                                                             End Sub)
    RaiseEvent DisplayExcelRangeSelector(l_Args)

  End Sub

  Private Sub UpdateControl()

    ' Order matters. Visibility comes first, then the sync step, which may fill a default
    ' SyncIndex. Only then is the definition written, so that default is included.
    Me.UpdateControl_RowsVisibility()
    Me.UpdateControl_SynchronizedFields()
    Me.UpdateControl_Definition()

  End Sub

  Private Sub UpdateControl_RowsVisibility()

    ' Shift shows only when a transform is chosen. C0 shows from order 1 and C-1 only at order
    ' 2. The starting index shows only for additive seasonality, and the sync index only for the
    ' specific-period type.
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemShift, Me.ComboValueFunction <> FunctionalType.None)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemC0, Me.ComboValueIntegrationOrder > 0)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemCN1, Me.ComboValueIntegrationOrder > 1)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemSeasonalPeriod, Me.ComboValueSeasonalize <> Native.TimesSeries.SeasonalityType.None)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemSeasonalTerm, Me.ComboValueSeasonalize <> Native.TimesSeries.SeasonalityType.None)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemSeasonalIndex, Me.ComboValueSeasonalize = Native.TimesSeries.SeasonalityType.Additive)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemSyncRange, Me.ComboValueSynchronization <> TSDefinition.SynchronizationType.None)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemSyncIndex, Me.ComboValueSynchronization = TSDefinition.SynchronizationType.AnyValue)
    Me.ConfigureGridDisplayItems_SetVisibility(Me.m_DisplayItemSyncLabels, Me.ComboValueSynchronization <> TSDefinition.SynchronizationType.None)

  End Sub

  Private Sub UpdateControl_Definition()

    If Me.m_Definition IsNot Nothing Then
      With Me.m_Definition

        ' Parameters is rebuilt as all model parameters followed by all start values, whatever
        ' the interleaving in ParametersInfo. CheckDistributionForErrors relies on this order to
        ' map argument numbers back to rows.
        .Parameters = (From gridItem As DistPanelValueItem In Me.m_DisplayItemsModelParameters.Concat(Me.m_DisplayItemsStartValues) Select gridItem.FlexValue).ToArray
        .Func = Me.ComboValueFunction
        .Shift = Me.m_DisplayItemShift.FlexValue
        .IntegrationOrder = Me.ComboValueIntegrationOrder
        .C0 = Me.m_DisplayItemC0.FlexValue
        .CN1 = Me.m_DisplayItemCN1.FlexValue
        .Seasonalize = Me.ComboValueSeasonalize
        .SeasonalPeriod = Me.m_DisplayItemSeasonalPeriod.FlexValue
        .SeasonalTerm = Me.m_DisplayItemSeasonalTerm.FlexValue
        .SeasonalIndex = Me.m_DisplayItemSeasonalIndex.FlexValue
        .Category = Me.m_DisplayItemCategory.FlexValue
        .Name = Me.m_DisplayItemName.FlexValue
        .Synchronization = Me.ComboValueSynchronization
        .SyncRange = Me.m_DisplayItemSyncRange.FlexValue
        .SyncIndex = Me.m_DisplayItemSyncIndex.FlexValue
        .SyncLabels = Me.m_DisplayItemSyncLabels.FlexValue

      End With
      Me.CheckDistributionForErrors(Me.m_Definition)
    End If

  End Sub

  ''' <summary> 
  ''' Enables or disables the fields that depend on synchronization and sets the valid domain of the
  ''' sync index based on the given sync range.
  ''' </summary>
  Private Sub UpdateControl_SynchronizedFields()

    ' Conditionally enable start fields.  Set the boolean to TRUE to ENABLE a parameter.
    Dim l_C0Control As Boolean = (Me.ComboValueSynchronization = TSDefinition.SynchronizationType.None)
    ' With synchronization on, C0, C-1 and all start values are locked. The seasonal term stays
    ' editable for no or additive seasonality. For First or Second it follows the same rule as
    ' C0.
    Dim l_ZIndex As Boolean
    Select Case Me.ComboValueSeasonalize
      Case Native.TimesSeries.SeasonalityType.None
        l_ZIndex = True
      Case Native.TimesSeries.SeasonalityType.Additive
        l_ZIndex = True
      Case Else
        l_ZIndex = l_C0Control
    End Select
    Dim l_ZeroIndex As Boolean = l_ZIndex

    ' Enable or disable the start fields
    Me.ConfigureGridDisplayItems_EnableEdit(Me.m_DisplayItemC0, l_C0Control)
    Me.ConfigureGridDisplayItems_EnableEdit(Me.m_DisplayItemCN1, l_C0Control)
    Me.ConfigureGridDisplayItems_EnableEdit(Me.m_DisplayItemSeasonalTerm, l_ZeroIndex)

    For Each l_Display As DistPanelValueItem In Me.m_DisplayItemsStartValues
      Me.ConfigureGridDisplayItems_EnableEdit(l_Display, l_C0Control)
    Next

    ' Choosing a synchronization type while no sync range is set opens the range selector at
    ' once.
    If Me.ComboValueSynchronization <> TSDefinition.SynchronizationType.None AndAlso Me.m_DisplayItemSyncRange.FlexValue Is Nothing Then Me.SelectSyncRange()

    ' Set the valid domain for the sync index based on the given sync range.
    If Me.m_DisplayItemSyncRange.FlexValue IsNot Nothing Then
      ' The sync index is limited to 1 through the number of cells in the sync range. A null
      ' index starts in the middle: 12 cells give 6, and 7 cells give 3 by integer division.
      Dim l_Min As Integer = 1
      Dim l_Max As Integer = Me.m_DisplayItemSyncRange.FlexValue.ValueAsRange.Cells.Count
      Dim l_Default As Integer = l_Max \ 2
      With Me.m_DisplayItemSyncIndex
        .MinimumAllowedValue = New DomainLimit(l_Min, True)
        .MaximumAllowedValue = New DomainLimit(l_Max, True)
        ' If the current value is Null we set the initial value to the center of the range
        If Me.m_DisplayItemSyncIndex.FlexValue Is Nothing Then
          Me.m_DisplayItemSyncIndex.FlexValue = New FlexibleValue(Me.m_Context, CDbl(l_Default))
        End If
      End With
    End If

  End Sub

  ''' <summary>
  ''' Adds the grid row of a display item to the given parent row, or to the grid if there is no parent.
  ''' </summary>
  Private Function ConfigureGridDisplayItems_AddOneRow(p_Item As DistPanelGridItem, Optional p_Parent As BaseRow = Nothing) As EditorRow

    ' Tag the row with its display item.
    Dim l_GridRow As EditorRow = p_Item.GridRow
    ' The tag is how IdentifyDisplayItem finds the item for a row. Category rows are never
    ' tagged.
    l_GridRow.Tag = p_Item

    ' Add row to the parent
    If p_Parent Is Nothing Then
      Me.DXGridMain.Rows.Add(l_GridRow)
    Else
      p_Parent.ChildRows.Add(l_GridRow)
    End If

    Return l_GridRow

  End Function

  Private Function ConfigureGridDisplayItems_AddCategoryRow(p_Caption As String, Optional p_Parent As BaseRow = Nothing) As CategoryRow

    Dim l_Row = New CategoryRow(p_Caption)
    l_Row.OptionsRow.AllowFocus = False
    ' Category rows take no focus and do not collapse on double-click.
    l_Row.OptionsRow.DblClickExpanding = False
    ' Add row to the parent
    If p_Parent Is Nothing Then
      Me.DXGridMain.Rows.Add(l_Row)
    Else
      p_Parent.ChildRows.Add(l_Row)
    End If

    Return l_Row

  End Function

  Private Sub ConfigureGridDisplayItems_EnableEdit(p_DisplayItem As DistPanelGridItem, p_Enable As Boolean)

    ' Change the edit status of a particular grid element.  In the old system this was just an IsCellReadOnly call,
    ' now permissions have to be done on the row (OptionsRow.AllowFocus = False turns a row into a category row
    ' as well as preventing editing in the row.  I have to set both AllowFocus and ReadOnly to turn a category row into a 
    ' non-category edit row)
    Dim l_Row As EditorRow = p_DisplayItem.GridRow
    l_Row.OptionsRow.AllowFocus = p_Enable
    l_Row.Properties.ReadOnly = Not p_Enable

  End Sub

  Private Sub ConfigureGridDisplayItems_SetVisibility(p_DisplayItem As DistPanelGridItem, p_Visible As Boolean)

    ' This doesn't really have an analog in the old system because you couldn't make rows full categories and
    ' lines of buttons, but now I just set the Visible property of the row.  Probably not very efficient to
    ' do this every time I redraw the dialog but I don't see any other method to do it.
    p_DisplayItem.GridRow.Visible = p_Visible

  End Sub

  Public Sub UpdateSeriesRange(p_SeriesRange As Excel.Range)

    Me.m_DisplayItemSeriesRange.GridValue = XLRange.ToDialogDisplayString(p_SeriesRange)
    ' Initialize recreates every display item with its default value, so the definition must be
    ' reassigned afterwards to refill them.
    Me.Initialize(Me.m_Context, p_SeriesRange, Me.m_BarManager)
    ' If you change the series range, the entire time series index rows changes; need to re-propogate
    '  start values and things.
    Me.Definition = Me.m_Definition

  End Sub

#End Region

End Class
