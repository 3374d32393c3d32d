' Supplies cell values, merge decisions and shared helpers for the three grid views of the results
' summary window: inputs, outputs and statistic functions. Outputs and inputs share one flat
' result index. Output rows use their data-source row index directly, while input rows come after
' every output of every completed simulation. The value, merge and selection code must all apply
' the same offset. ApplyCustomizationsToGridView rebuilds a view's unbound columns from a field
' collection, and the CustomUnboundColumnData handlers then fill those columns by field name.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.DT.Simulation.Excel
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class ResultsSummaryWindow
  Inherits ResultGridWindow

  Implements IResultsSummaryWindow

#Region " Member Variables "
#End Region

#Region " Custom Unbound Columns "

  ''' <summary>
  ''' Converts an inputs-grid row to the flat index by skipping all output entries. For example,
  ''' with 3 outputs and 2 completed simulations, input row 0 maps to full index 6. Values are
  ''' computed only for visible columns. If no result is found, the cell value is left unset.
  ''' </summary>
  Private Sub DXGridViewInputs_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewInputs.CustomUnboundColumnData
    If e.IsGetData AndAlso e.Column.Visible Then
      Dim result As SimulatedResult = GetSimulationResultByFullIndex(Context.SimulationResults, e.ListSourceRowIndex + Context.SimulationResults.NumOutputs * Context.SimulationResults.NumCompletedSimulations, -1)
      If result IsNot Nothing Then
        e.Value = GetSimResultPropertyValue(e.Column, result)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Output rows map straight to the flat index, so data-source row 4 reads full index 4.
  ''' </summary>
  Private Sub DXGridViewOutputs_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewOutputs.CustomUnboundColumnData
    If e.IsGetData AndAlso e.Column.Visible Then
      Dim result As SimulatedResult = GetSimulationResultByFullIndex(Context.SimulationResults, e.ListSourceRowIndex, -1)
      If result IsNot Nothing Then
        e.Value = GetSimResultPropertyValue(e.Column, result)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Fills statistic-function cells by matching on the column's FieldName. A field name that
  ''' matches no case, or a row with no resolved function, leaves the cell value unset.
  ''' </summary>
  Private Sub DXGridViewStatisticFunctions_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewStatisticFunctions.CustomUnboundColumnData
    If e.IsGetData AndAlso e.Column.Visible Then
      Dim targetResult As SimulatedStatFunction = GetSimulatedStatFunctionByFullIndex(Context.SimulationResults, e.ListSourceRowIndex, -1)
      If targetResult IsNot Nothing Then
        With targetResult
          Select Case e.Column.FieldName
            Case "Status"
              Dim statusItems As New RiskTableStatusItemCollection
              ' The status cell gets an error item only when error scanning is on and this
              ' function has errors.
              If Context.SimulationResults.ErrorScanningEnabled AndAlso targetResult.HasErrors Then
                statusItems.Add(New RiskTableStatusItem(Context, RiskTableStatusItemType.ErrorExclude, Localizer.MiscText("FunctionReturnsError")))
              End If
              ' An empty collection becomes Nothing, so the cell shows blank instead of an empty
              ' status list.
              e.Value = If(statusItems.Count = 0, Nothing, statusItems)
            Case "Workbook"
              e.Value = targetResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)
            Case "Category"
              e.Value = EnumText.StatFunctionCategory(Context, targetResult.Category, False)
            Case "Name"
              e.Value = targetResult.Name
            Case "Worksheet"
              e.Value = targetResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Worksheet)
            Case "Cell"
              e.Value = targetResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
            Case "Simulation"
              ' SimulationIndex is zero-based and is shown one-based, so index 0 displays as 1.
              e.Value = targetResult.SimulationIndex + 1
            Case "SimulationName"
              e.Value = targetResult.SimulationName
            Case "Function"
              e.Value = targetResult.LocalFunction
            Case "Value"
              ' A NaN value is shown as the common error text, so this column can hold either a
              ' number or a string.
              If Double.IsNaN(targetResult.Value) Then
                e.Value = Context.CommonString(CommonString.CellValueError)
              Else
                e.Value = targetResult.Value
              End If
            Case "Target"
              e.Value = targetResult.TargetName(True)
          End Select
        End With
      End If
    End If
  End Sub

#End Region

#Region " Cell Merge Handlers "

  ''' <summary>
  ''' Adjacent output rows merge only when both resolve to results with the same ItemIndex, such as
  ''' the same output in different simulations.
  ''' </summary>
  Private Sub DXGridViewOutputs_CellMerge(sender As Object, e As CellMergeEventArgs) Handles DXGridViewOutputs.CellMerge
    Dim grid As GridView = DirectCast(sender, GridView)
    Dim index1 As Integer = grid.GetDataSourceRowIndex(e.RowHandle1)
    Dim index2 As Integer = grid.GetDataSourceRowIndex(e.RowHandle2)

    Dim result1 As SimulatedResult = GetSimulationResultByFullIndex(Context.SimulationResults, index1, -1)
    Dim result2 As SimulatedResult = GetSimulationResultByFullIndex(Context.SimulationResults, index2, -1)

    ' Merge defaults to False, so a row that resolves to no result never merges.
    e.Merge = False
    If result1 IsNot Nothing And result2 IsNot Nothing Then
      If (result1.ItemIndex = result2.ItemIndex) Then
        e.Merge = True
      End If
    End If

    ' Marking the event handled makes the grid use this decision instead of its own value
    ' comparison.
    e.Handled = True
  End Sub

  Private Sub DXGridViewInputs_CellMerge(sender As Object, e As CellMergeEventArgs) Handles DXGridViewInputs.CellMerge
    Dim grid As GridView = DirectCast(sender, GridView)
    ' The offset must match the one used in DXGridViewInputs_CustomUnboundColumnData, or merging
    ' would compare different items than the ones displayed.
    Dim index1 As Integer = grid.GetDataSourceRowIndex(e.RowHandle1) + Context.SimulationResults.NumOutputs * Context.SimulationResults.NumCompletedSimulations
    Dim index2 As Integer = grid.GetDataSourceRowIndex(e.RowHandle2) + Context.SimulationResults.NumOutputs * Context.SimulationResults.NumCompletedSimulations

    Dim result1 As SimulatedResult = GetSimulationResultByFullIndex(Context.SimulationResults, index1, -1)
    Dim result2 As SimulatedResult = GetSimulationResultByFullIndex(Context.SimulationResults, index2, -1)

    e.Merge = False
    If result1 IsNot Nothing And result2 IsNot Nothing Then
      If (result1.ItemIndex = result2.ItemIndex) Then
        e.Merge = True
      ElseIf result1.IsTimeSeriesInput And result2.IsTimeSeriesInput Then
        If DirectCast(result1.NativeInput, Input).FirstInputInTimeSeries = _
           DirectCast(result2.NativeInput, Input).FirstInputInTimeSeries Then
          e.Merge = True
        End If
      End If
    End If

    e.Handled = True
  End Sub

  ''' <summary>
  ''' Statistic-function rows use no offset and merge on equal ItemIndex, just like outputs.
  ''' </summary>
  Private Sub DXGridViewStatisticFunctions_CellMerge(sender As Object, e As CellMergeEventArgs) Handles DXGridViewStatisticFunctions.CellMerge
    Dim grid As GridView = DirectCast(sender, GridView)
    Dim index1 As Integer = grid.GetDataSourceRowIndex(e.RowHandle1)
    Dim index2 As Integer = grid.GetDataSourceRowIndex(e.RowHandle2)

    Dim targetResult As SimulatedStatFunction = GetSimulatedStatFunctionByFullIndex(Context.SimulationResults, index1, -1)
    Dim resultToMerge As SimulatedStatFunction = GetSimulatedStatFunctionByFullIndex(Context.SimulationResults, index2, -1)

    e.Merge = False
    If targetResult IsNot Nothing And resultToMerge IsNot Nothing Then
      If targetResult.ItemIndex = resultToMerge.ItemIndex Then
        e.Merge = True
      End If
    End If

    e.Handled = True
  End Sub

#End Region

#Region " Generic GridView Utility Functions "

  ''' <summary>
  ''' Applies the shared grid defaults and then rebuilds every column from p_Fields as an unbound
  ''' column. Because the existing columns are cleared first, calling this again replaces the
  ''' columns rather than duplicating them.
  ''' </summary>
  Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView, ByVal p_Fields As RiskFieldInfoCollection)
    Dim gridView As GridView = p_GridView
    MainUI.Utilities.ApplyGridViewDefaults(Context, p_GridView, False, False, True, False, True, True)
    RemoveIconsFromFindPanelPopups(gridView.GridControl, BarManager)
    gridView.ViewCaption = p_Fields.Caption
    gridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
    gridView.FocusRectStyle = DrawFocusRectStyle.CellFocus

    gridView.GridControl.ForceInitialize()

    gridView.Columns.Clear()

    For Each field As RiskFieldInfo In p_Fields
      Dim column As GridColumn = DXGridUtil.AddUnboundGridColumn(p_GridView, field, True)
      ' Display formatting is turned off, so cells show the values exactly as the unbound handlers
      ' supply them.
      column.DisplayFormat.FormatType = FormatType.None

      Select Case column.FieldName
        Case "Graph"
          Dim PictureEdit As RepositoryItemPictureEdit = New RepositoryItemPictureEdit()
          PictureEdit.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip
          column.ColumnEdit = PictureEdit
        Case "Name", "Function", "SimulationName"
          ' Text columns get a non-wrapping memo editor only when the field set also includes a
          ' Graph column. Without a Graph column, these columns keep their default editor.
          If p_Fields.Any(Function(x) x.Name = "Graph") Then
            Dim memoEdit As RepositoryItemMemoEdit = New RepositoryItemMemoEdit()
            With memoEdit.Appearance
              .Options.UseTextOptions = True
              .TextOptions.WordWrap = WordWrap.NoWrap
            End With
            column.ColumnEdit = memoEdit
          End If
      End Select
    Next field

  End Sub

  ''' <summary>
  ''' Returns Nothing for a display mode it does not recognize, whereas GetGridViewFromDisplayMode
  ''' throws.
  ''' </summary>
  Private Function GetActiveGridView() As GridView
    Dim gridView As GridView = Nothing
    Select Case WindowConfiguration.DisplayMode
      Case ResultsSummaryWindowDisplayMode.Inputs : gridView = DXGridViewInputs
      Case ResultsSummaryWindowDisplayMode.Outputs : gridView = DXGridViewOutputs
      Case ResultsSummaryWindowDisplayMode.StatisticFunctions : gridView = DXGridViewStatisticFunctions
    End Select
    Return gridView
  End Function

  Private Function GetGridViewFromDisplayMode(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode) As GridView
    Select Case p_DisplayMode
      Case ResultsSummaryWindowDisplayMode.Inputs : Return DXGridViewInputs
      Case ResultsSummaryWindowDisplayMode.Outputs : Return DXGridViewOutputs
      Case ResultsSummaryWindowDisplayMode.StatisticFunctions : Return DXGridViewStatisticFunctions
      Case Else
        Throw New ArgumentOutOfRangeException("DisplayMode")
    End Select
  End Function

  ''' <summary>
  ''' For statistic functions, the total is the simulation-result functions plus the six-sigma
  ''' functions. For example, 5 + 2 gives 7.
  ''' </summary>
  Private Function GetTotalCountByDisplayMode(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode) As Integer
    Select Case p_DisplayMode
      Case ResultsSummaryWindowDisplayMode.Inputs : Return Context.SimulationResults.NumInputsWithSavedSamples
      Case ResultsSummaryWindowDisplayMode.Outputs : Return Context.SimulationResults.NumOutputs
      Case ResultsSummaryWindowDisplayMode.StatisticFunctions : Return (Context.SimulationResults.NumSimResultStatFunctions + Context.SimulationResults.NumSixSigmaStatFunctions)
      Case Else
        Throw New ArgumentOutOfRangeException("DisplayMode")
    End Select
  End Function

  ''' <summary>
  ''' Error counts are taken for the single simulation given by p_SimIndex.
  ''' </summary>
  Private Function GetIssueCountByDisplayMode(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode, ByVal p_SimIndex As Integer) As Integer
    Select Case p_DisplayMode
      Case ResultsSummaryWindowDisplayMode.Inputs : Return Context.SimulationResults.NumInputsWithErrors(p_SimIndex)
      Case ResultsSummaryWindowDisplayMode.Outputs : Return Context.SimulationResults.NumOutputsWithErrors(p_SimIndex)
      Case ResultsSummaryWindowDisplayMode.StatisticFunctions : Return Context.SimulationResults.NumStatFunctionsWithErrors(p_SimIndex)
      Case Else
        Throw New ArgumentOutOfRangeException("DisplayMode")
    End Select
  End Function

  Private Sub UpdateTabCaption(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode, ByVal p_TotalCount As Integer, ByVal p_PartialCount As Integer)
    ' The tab is picked by the display mode's integer value, so the tab order must match the enum
    ' order.
    Dim page As XtraTabPage = DXTabMain.TabPages(CInt(p_DisplayMode))
    ' When only part of the items are shown, the caption uses both counts. For example, total 1250
    ' and partial 300 pass "1,250" and "300" formatted with N0 to the "PartialCount" text.
    If p_PartialCount < p_TotalCount Then
      Localizer.SetControlText(page, "PartialCount", p_TotalCount.ToString("N0"), p_PartialCount.ToString("N0"))
    Else
      Localizer.SetControlText(page, "TotalCount", p_TotalCount.ToString("N0"))
    End If
  End Sub

  ''' <summary>
  ''' Converts the active view's selected rows into result references, using the selection helper
  ''' that belongs to the current display mode. Any exception returns Nothing, so callers must
  ''' handle both Nothing and an empty array.
  ''' </summary>
  Private Function GetSelectedResultsFromGridView() As IEnumerable(Of Main.SimulatedResultReference)
    Try

      Dim grid As GridView = GetActiveGridView()

      Dim rowHandles() As Integer = Nothing
      Select Case WindowConfiguration.DisplayMode
        Case ResultsSummaryWindowDisplayMode.Inputs : rowHandles = m_InputsSelectionHelper.GetSelectedRows()
        Case ResultsSummaryWindowDisplayMode.Outputs : rowHandles = m_OutputsSelectionHelper.GetSelectedRows()
        Case ResultsSummaryWindowDisplayMode.StatisticFunctions : rowHandles = m_StatFuncsSelectionHelper.GetSelectedRows()
      End Select


      Dim selectedResults As New List(Of SimulatedResultReference)
      ' If no selection helper matched the mode, rowHandles is Nothing, this loop throws, and the
      ' catch returns Nothing.
      For Each myRowHandle As Integer In rowHandles
        ' Invalid handles and group rows are skipped, because they have no data-source row to map.
        If grid.IsValidRowHandle(myRowHandle) AndAlso Not grid.IsGroupRow(myRowHandle) Then
          Dim reference As SimulatedResultReference
          Dim index As Integer
          Select Case WindowConfiguration.DisplayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
              ' Uses the same inputs offset as the value and merge handlers, so the reference
              ' matches the row the user sees.
              index = grid.GetDataSourceRowIndex(myRowHandle) + Context.SimulationResults.NumOutputs * Context.SimulationResults.NumCompletedSimulations
              reference = GetSimulationResultReferenceByFullIndex(Context.SimulationResults, index, -1)
            Case ResultsSummaryWindowDisplayMode.Outputs
              index = grid.GetDataSourceRowIndex(myRowHandle)
              reference = GetSimulationResultReferenceByFullIndex(Context.SimulationResults, index, -1)
            Case ResultsSummaryWindowDisplayMode.StatisticFunctions
              index = grid.GetDataSourceRowIndex(myRowHandle)
              ' Statistic functions are resolved through GetSimulationResultReferenceByFullIndex2
              ' instead of the lookup used for outputs and inputs.
              reference = GetSimulationResultReferenceByFullIndex2(Context.SimulationResults, index, -1)
          End Select

          selectedResults.Add(reference)
        End If

      Next myRowHandle

      Return selectedResults.ToArray()

    Catch ex As Exception
      Return Nothing
    End Try
  End Function

#End Region

End Class
