' The partial class fills and formats two DevExpress grids in the optimization watcher window: a
' log grid whose unbound cells are read on demand from the optimization log file, and a summary
' grid of adjustable cell values per solution or efficient frontier point. For the log grid, the
' data handler fetches the record for the grid row, and the display handler turns raw values into
' text. For that it uses cached formatters, and it uses live progress info while the run is going
' and stopping info once m_OptimizationStopMode is set. m_IDForEvLogReadRecordVB, set from the
' trials combo, picks which record set both the row reads and the row count use. LoggingTab_Update
' must set the row count before refreshing, so the grid requests exactly that many rows.
#Region "Imports"

Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports System.Diagnostics.CodeAnalysis
Imports Galvator.DT.CoreUI

#End Region 'Imports

Partial Friend Class OptWatcherWindow
  Inherits GalvatorForm
  Implements IOptWatcherWindowStopped

#Region "Event handlers for the Data Grid control on the logging tab"

#Region "Custom Unbound Columns"

  ''' <summary>
  ''' Fills each unbound log cell by reading the record for the cell's row from the log. If no
  ''' record comes back, the cell stays empty, and the display handler then shows empty text.
  ''' </summary>
  Private Sub DXGridViewLog_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles DXGridViewLog.CustomUnboundColumnData
    ' Only get requests are served; edits from the grid are never written back to the log.
    If e.IsSetData Or Not e.IsGetData Then
      Return
    End If
    ' The list source row index is used directly as the record index, and m_IDForEvLogReadRecordVB
    ' selects all trials (-1) or a progress-step set.
    Dim lOptimizationRecord As OptTrialInfo = GetOptimizationRecord(e.ListSourceRowIndex, m_IDForEvLogReadRecordVB)
    If (lOptimizationRecord Is Nothing) Then
      Return
    End If
    ' Gene columns sit consecutively after this column, so a gene column's absolute index minus
    ' this one gives its GeneValues index. For example, if this column is at absolute index 8, the
    ' column at 10 reads GeneValues(2).
    Dim lFirstInputIndex As Integer = DXGridViewLog.Columns("LOGColumnKeyGenesPrefix_0").AbsoluteIndex
    Select Case e.Column.FieldName
      Case LOGColumnKeyTrial
        e.Value = lOptimizationRecord.Trial
      Case LOGColumnKeyElapsedTime
        e.Value = lOptimizationRecord.ElapsedTime
      Case LOGColumnKeyIterations
        e.Value = lOptimizationRecord.Iterations
      Case LOGColumnKeyResult
        e.Value = lOptimizationRecord.ValueWithPenalties
      Case LOGColumnKeyOutputMean
        e.Value = lOptimizationRecord.OutputMean
      Case LOGColumnKeyOutputStdDev
        e.Value = lOptimizationRecord.OutputStdDev
      Case LOGColumnKeyOutputMin
        e.Value = lOptimizationRecord.OutputMin
      Case LOGColumnKeyOutputMax
        e.Value = lOptimizationRecord.OutputMax
      Case LOGColumnKeyEFFormula
        ' An efficient frontier value whose constraint was not met gets a leading "*".
        ' FormatConstraintValue recognises this marker and keeps it after formatting.
        If lOptimizationRecord.EFConstraintMetForSomeConstrainingValue = 1 Then
          e.Value = lOptimizationRecord.EFConstrainedValue
        Else
          e.Value = String.Format("*{0}", lOptimizationRecord.EFConstrainedValue)
        End If
      Case Else
        ' The three prefix tests are independent; a field name matching none of them leaves
        ' e.Value unset.
        If e.Column.FieldName.StartsWith(LOGColumnKeyGenesPrefix) Then
          e.Value = lOptimizationRecord.GeneValues(e.Column.AbsoluteIndex - lFirstInputIndex)
        End If
        If e.Column.FieldName.StartsWith(LOGColumnKeyHardConstraintPrefix) Then
          ' Hard constraints (ConstraintType 0) are found by matching the column's field name to
          ' NameOrExcelAddress. CollectionIndex then indexes the record's per-constraint arrays.
          Dim lOPTConstraintInfo As OptProgressConstraintInfo =
              m_ConstraintsInfo.FirstOrDefault(Function(LookChecker As OptProgressConstraintInfo)
                                                 Return (LookChecker.NameOrExcelAddress.Equals(e.Column.FieldName) AndAlso (LookChecker.ConstraintType = 0))
                                               End Function)
          ' In constraint solver mode a hard constraint shows only met/not met text, and a
          ' ConstrainValues entry of zero means not met.
          If m_Configuration.ConstraintSolverMode Then
            e.Value = If(lOptimizationRecord.ConstrainValues(lOPTConstraintInfo.CollectionIndex) = 0D, Localizer.MiscText("ConstraintNotMet", Nothing, Nothing, Nothing), Localizer.MiscText("ConstraintMet", Nothing, Nothing, Nothing))
          Else
            If lOPTConstraintInfo.ReportAsNumber Then
              ' A NaN cell value means the constrained cell could not be evaluated, so localized
              ' error text is shown instead of a number.
              If Double.IsNaN(lOptimizationRecord.ConstrainedCellsValues(lOPTConstraintInfo.CollectionIndex)) Then
                e.Value = Localizer.MiscText("LogEntry_Error", Nothing, Nothing, Nothing)
              Else
                e.Value = lOptimizationRecord.ConstrainedCellsValues(lOPTConstraintInfo.CollectionIndex)
                ' An unmet constraint keeps its number but gains the "*" marker, so an unmet 12.5
                ' becomes "*12.5" here. After that the value is a string rather than a Double.
                If lOptimizationRecord.ConstrainValues(lOPTConstraintInfo.CollectionIndex) = 0D Then
                  e.Value = String.Format("*{0}", CType(e.Value, String))
                End If
              End If
            Else
              ' Constraints not reported as numbers fall back to met/not met text, using the same
              ' zero test as solver mode.
              e.Value = If(lOptimizationRecord.ConstrainValues(lOPTConstraintInfo.CollectionIndex) = 0D, Localizer.MiscText("ConstraintNotMet", Nothing, Nothing, Nothing), Localizer.MiscText("ConstraintMet", Nothing, Nothing, Nothing))
            End If
          End If
        End If
        If e.Column.FieldName.StartsWith(LOGColumnKeySoftConstraintPrefix) Then
          Dim lOPTConstraintInfo As OptProgressConstraintInfo =
              m_ConstraintsInfo.FirstOrDefault(Function(LookChecker As OptProgressConstraintInfo)
                                                 Return (LookChecker.NameOrExcelAddress.Equals(e.Column.FieldName) AndAlso (LookChecker.ConstraintType = 1))
                                               End Function)
          ' Soft constraints (ConstraintType 1) show the raw ConstrainValues entry, which the
          ' display handler renders with ToString.
          e.Value = lOptimizationRecord.ConstrainValues(lOPTConstraintInfo.CollectionIndex)
        End If
    End Select
  End Sub

#End Region 'Custom Unbound Columns

#Region "Custom Column Display Text"
  ''' <summary>
  ''' Strips an optional leading "*", parses the rest as a Double, formats it with the given
  ''' formatter, and puts the "*" back. For example, "*3.2" is parsed as 3.2, formatted, and
  ''' returned as "*" plus that text. Input that does not parse, such as met/not met text, yields an
  ''' empty string.
  ''' </summary>
  Private Function FormatConstraintValue(ByVal p_Value As Object, ByVal p_NumberFormatter As DT.XLUtil.OptimizationNumberFormatter) As String
    Dim result As String = String.Empty
    Dim lString As String
    If p_Value.ToString.StartsWith("*") Then
      lString = Strings.Right(p_Value.ToString, p_Value.ToString.Length - 1)
    Else
      lString = p_Value.ToString
    End If
    Dim lDouble As Double
    If Double.TryParse(lString, lDouble) Then
      ' The marker test looks at the original value, not at the stripped string.
      Dim lValueHadPound As Boolean = (String.Compare(Strings.Left(p_Value.ToString, 1), "*", StringComparison.Ordinal) = 0)
      Dim lFormattedValue As String = p_NumberFormatter.FormatValue(lDouble, True, False)
      result = If(lValueHadPound, String.Format("*{0}", lFormattedValue), lFormattedValue)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Converts the raw values supplied by the data handler into display text column by column;
  ''' columns not handled here keep the grid's default text.
  ''' </summary>
  Private Sub DXGridViewLog_CustomColumnDisplayText(ByVal sender As Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles DXGridViewLog.CustomColumnDisplayText
    If e.Value Is Nothing Then
      e.DisplayText = String.Empty 'Gets rid of situation in which the actual height of a row spills past the visible height
      Return
    End If
    'Obtain log target cell number format
    Dim lTargetCellNumberFormat As String = m_Configuration.TargetCellNumberFormat
    'Create various formatters if they do not exist
    If (m_OutputMeanFormatter Is Nothing) Then
      ' Each formatter is created once, on first display, and cached in its field. It captures the
      ' target cell number format and date setting current at that moment, so later changes reach
      ' it only if the field is reset to Nothing.
      m_OutputMeanFormatter = New DT.XLUtil.OptimizationNumberFormatter(
                                  CType(OptimizerStatistic.Mean, DT.Core.OptimizerStatistic), ProductContext,
                                  CType(OptQuantityType.TargetCell, OptQuantityType),
                                  m_Configuration.TargetCellValuesTreatedAsDates, Double.NaN, lTargetCellNumberFormat)
    End If
    If (m_OutputStddevFormatter Is Nothing) Then
      m_OutputStddevFormatter = New DT.XLUtil.OptimizationNumberFormatter(
                                  CType(OptimizerStatistic.StdDeviation, DT.Core.OptimizerStatistic), ProductContext,
                                  CType(OptQuantityType.TargetCell, OptQuantityType),
                                  m_Configuration.TargetCellValuesTreatedAsDates, Double.NaN, lTargetCellNumberFormat)
    End If
    If (m_OutputMinFormatter Is Nothing) Then
      m_OutputMinFormatter = New DT.XLUtil.OptimizationNumberFormatter(
                                  CType(OptimizerStatistic.Minimum, DT.Core.OptimizerStatistic), ProductContext,
                                  CType(OptQuantityType.TargetCell, OptQuantityType),
                                  m_Configuration.TargetCellValuesTreatedAsDates, Double.NaN, lTargetCellNumberFormat)
    End If
    If (m_OutputMaxFormatter Is Nothing) Then
      m_OutputMaxFormatter = New DT.XLUtil.OptimizationNumberFormatter(
                                  CType(OptimizerStatistic.Maximum, DT.Core.OptimizerStatistic), ProductContext,
                                  CType(OptQuantityType.TargetCell, OptQuantityType),
                                  m_Configuration.TargetCellValuesTreatedAsDates, Double.NaN, lTargetCellNumberFormat)
    End If
    Select Case e.Column.FieldName
      Case LOGColumnKeyTrial
        ' Trial and iteration counts are shown as plain integers without grouping.
        e.DisplayText = Format(CInt(e.Value), "#0")
      Case LOGColumnKeyElapsedTime
        e.DisplayText = OptUtilsGeneral.StandardTimeSpanText(CType(e.Value, TimeSpan))
      Case LOGColumnKeyIterations
        e.DisplayText = Format(CInt(e.Value), "#0")

      Case LOGColumnKeyResult
        ' The result uses the constraint solver's objective text in solver mode. Otherwise it uses
        ' whichever info object is current, progress info while running and stopping info after a
        ' stop, and -1 stands in place of an adjustable cell index for the target cell.
        If m_Configuration.ConstraintSolverMode Then
          e.DisplayText = OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(
                          Context, CDbl(e.Value), False)
        Else
          If Not m_OptimizationStopMode Then
            e.DisplayText = m_ProgressInfo.FormatOptimizationValue(
                            CDbl(e.Value), CType(OptQuantityType.TargetCell, OptQuantityType), -1)
          Else
            e.DisplayText = m_StoppingInformation.FormatOptimizationValue(
                            CDbl(e.Value), CType(OptQuantityType.TargetCell, OptQuantityType), -1)
          End If
        End If
      Case LOGColumnKeyOutputMean
        e.DisplayText = m_OutputMeanFormatter.FormatValue(CDbl(e.Value), True, False)
      Case LOGColumnKeyOutputStdDev
        e.DisplayText = m_OutputStddevFormatter.FormatValue(CDbl(e.Value), True, False)
      Case LOGColumnKeyOutputMin
        e.DisplayText = m_OutputMinFormatter.FormatValue(CDbl(e.Value), True, False)
      Case LOGColumnKeyOutputMax
        e.DisplayText = m_OutputMaxFormatter.FormatValue(CDbl(e.Value), True, False)

      Case LOGColumnKeyEFFormula
        ' The EF column is formatted with the configuration's EF constrained cell formatter, and
        ' any "*" marker stays in front.
        e.DisplayText = FormatConstraintValue(e.Value, m_Configuration.EFConstrainedCellNumberFormatter(Context))

      Case Else
        If e.Column.FieldName.StartsWith(LOGColumnKeyGenesPrefix) Then
          ' The same offset as in the data handler gives the adjustable cell index, so each gene
          ' column is formatted with its own cell's format.
          Dim lFirstInputIndex As Integer = DXGridViewLog.Columns("LOGColumnKeyGenesPrefix_0").AbsoluteIndex
          If Not m_OptimizationStopMode Then
            e.DisplayText = m_ProgressInfo.FormatOptimizationValue(CDbl(e.Value), CType(OptQuantityType.AdjustableCell, OptQuantityType), e.Column.AbsoluteIndex - lFirstInputIndex)
          Else
            e.DisplayText = m_StoppingInformation.FormatOptimizationValue(CDbl(e.Value), CType(OptQuantityType.AdjustableCell, OptQuantityType), e.Column.AbsoluteIndex - lFirstInputIndex)
          End If
        End If
        If e.Column.FieldName.StartsWith(LOGColumnKeyHardConstraintPrefix) Then
          Dim lOPTConstraintInfo As OptProgressConstraintInfo =
              m_ConstraintsInfo.FirstOrDefault(Function(LookChecker As OptProgressConstraintInfo)
                                                 Return (LookChecker.NameOrExcelAddress.Equals(e.Column.FieldName) AndAlso (LookChecker.ConstraintType = 0))
                                               End Function)
          ' Only numerically reported hard constraints outside solver mode are reformatted;
          ' met/not met text keeps the default display. A column with no matching constraint info
          ' is also left alone.
          If (lOPTConstraintInfo IsNot Nothing) AndAlso Not m_Configuration.ConstraintSolverMode AndAlso lOPTConstraintInfo.ReportAsNumber Then
            e.DisplayText = FormatConstraintValue(e.Value, lOPTConstraintInfo.NumberFormatter)
          End If
        End If
        If e.Column.FieldName.StartsWith(LOGColumnKeySoftConstraintPrefix) Then
          ' Soft constraint values are shown unformatted.
          e.DisplayText = e.Value.ToString
        End If
    End Select
  End Sub

#End Region 'Custom Column Display Text

  ''' <summary>
  ''' Reads a single record from the log file at the configured path each time it is called;
  ''' p_ReadRecordIndex selects the record set, as in the combo handler.
  ''' </summary>
  Private Function GetOptimizationRecord(p_RecordIndex As Integer, p_ReadRecordIndex As Integer) As OptTrialInfo
    Return OptUtilsGeneral.Log_GetRecordFromIndex(Context, m_Configuration.LogPath, p_RecordIndex, p_ReadRecordIndex)
  End Function

#End Region 'Event handlers for the Data Grid control on the logging tab

#Region "Logging tab updates"
  ''' <summary>
  ''' Resizes the log grid to p_NumRows and refreshes it, so the grid re-requests cell values
  ''' through the data handler. It then best-fits the columns and scrolls to the last row.
  ''' </summary>
  Friend Sub LoggingTab_Update(p_NumRows As Integer)
    'Update the grid
    With DXGridLog
      'Decreasing "RowCount" to less than current may require a reassignment of the datasource.
      '...such as when the user may have clicked Retry after increasing the Trial Count, so that less
      '...than the previous number of points were generated before a Stop. 
      TryCast(.DataSource, UnboundSource).SetRowCount(p_NumRows)
      ' Refreshing the data source makes the grid drop values read for the previous row count and
      ' ask again.
      .RefreshDataSource()
      .Refresh()
    End With
    DXGridUtil.ApplyBestFit(DXGridViewLog, GridBestFitMode.Fast, -1, Nothing, 0, 300)
    ' Row p_NumRows - 1 is the newest record, so the view follows the log as it grows.
    Me.DXGridViewLog.MakeRowVisible(DXGridViewLog.GetRowHandle(p_NumRows - 1))
  End Sub

  ''' <summary>
  ''' Reacts to the user choosing which trials the log shows. m_DisableEvents suppresses the handler
  ''' while the window changes the combo itself.
  ''' </summary>
  Private Sub PalEnumComboLogTrials_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PalEnumComboLogTrials.SelectedIndexChanged

    If m_DisableEvents Then Exit Sub

    'Decide which trial info that we want to be displaying
    'Index of "" is -1, index of "All" is zero, index of "Best" is one 
    m_IDForEvLogReadRecordVB = CType(sender, ComboBoxEdit).SelectedIndex - 1

    ' This method is not called unless the user has manipulated the combo box in which case we can just update the window
    If Not m_OptimizationStopMode Then
      ' While running, a full window update rebuilds the log view. After a stop, the row count is
      ' worked out here from the stopping information and the log.
      UpdateWindow(False, True)
    Else
      Dim lNumRows As Integer = 0
      ' Standard analyses use NumTrialsDone for all trials and LastProgressStep otherwise.
      ' Efficient frontier analyses ask the log for the progress-step count instead.
      If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
        If Me.PalEnumComboLogTrials.SelectedEnum = CType(WatcherLogTrials.AllTrials, WatcherLogTrials) Then
          lNumRows = m_StoppingInformation.NumTrialsDone
        Else
          lNumRows = m_StoppingInformation.LastProgressStep
        End If
      Else
        If Me.PalEnumComboLogTrials.SelectedEnum = CType(WatcherLogTrials.AllTrials, WatcherLogTrials) Then
          lNumRows = m_StoppingInformation.NumTrialsDone
        Else
          lNumRows = EFGetRecordCount()
        End If
      End If
      LoggingTab_Update(lNumRows)
    End If
  End Sub

  ''' <summary>
  ''' Asks the log library for both the trial count and the progress-step count for the current
  ''' record set. It returns the trial count when m_IDForEvLogReadRecordVB is -1 (all trials) and
  ''' the progress-step count otherwise. The call is written to the debug log before and after.
  ''' </summary>
  Private Function EFGetRecordCount() As Integer
    Context.DebugLog.WriteText(String.Format("About to call EvLogGetRecordCounts2WVB with LogPath: {0}, m_Manager.IDForEvLogReadRecordVB={1}", m_Configuration.LogPath, m_IDForEvLogReadRecordVB), False)
    Dim lCount As Integer, lTrialCount As Integer, lProgressStepCount As Integer
    Dim lRC As Integer = EvLib.EvLogGetRecordCounts2WVB(Context, m_Configuration.LogPath,
                                                       lTrialCount, m_IDForEvLogReadRecordVB, lProgressStepCount)
    Context.DebugLog.WriteText(String.Format(
      "EvLogGetRecordCounts2WVB returned TrialCount={0}, progressStepCount={1}, rc={2}",
      lTrialCount, lProgressStepCount, lRC), False)

    ' A non-zero return code is only logged, not thrown, and whatever counts came back are still
    ' returned.
    If lRC <> 0 Then EvLib.LogEvLibError(Context, "IsgGridDataSource_GetRowCount",
                                         "EvLogGetRecordCounts2WVB", lRC, False)
    If (m_IDForEvLogReadRecordVB = -1) Then
      lCount = lTrialCount
    Else
      lCount = lProgressStepCount
    End If
    Return lCount
  End Function

#End Region 'Logging tab updates

#Region "Event handlers for the Data Grid control on the Summary tab"

  ''' <summary>
  ''' Sets up the gridview for our adjustable cell values
  ''' and assigns a datasource to it
  ''' </summary>
  Private Sub DXGridAdjustableCellValues_Initialize()
    ' Builds the summary grid's columns from the configuration and attaches an unbound source
    ' sized by analysis type. It must run before the summary data handler can supply rows.
    DXGridUtil.ApplyGridViewDefaults(DXGridViewSummary, False, False, True, True)
    With DXGridViewSummary
      .OptionsCustomization.AllowFilter = False
      .OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
      .FocusRectStyle = DrawFocusRectStyle.CellFocus
      'control needs to be forced , or the gridview
      'methods will not function when the control is not visible
      .GridControl.ForceInitialize()
      'clear the columns
      .Columns.Clear()
      'disable UI updating
      .GridControl.BeginUpdate()
      'create the columns for the gridview
      Dim lEFFormula As String = String.Empty
      ' Only efficient frontier analyses get a row-header caption: the constraint's left side,
      ' then the operator's text, then X. Standard analyses leave the caption empty.
      If m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
        lEFFormula = String.Format("{0}{1}X",
                                   m_Configuration.EFConstraintDisplayFormula_LHSide,
                                   OptUtilsGeneral.ConstraintOperatorToString(m_Configuration.EFOperator_Cached))
      End If

      ' Row header, trial and result take absolute indices 0, 1 and 2, and adjustable cell columns
      ' follow from 3. The data handler reads each row array at the column's absolute index, so
      ' the arrays must follow this same order.
      DXGridUtil.AddUnboundGridColumn(DXGridViewSummary, ACGColumnKeyRowHeader, lEFFormula,
                                      UnboundColumnType.String, 100, False, False, False, False, False, False, True, False,
                                      DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
      DXGridUtil.AddUnboundGridColumn(DXGridViewSummary, ACGColumnKeyTrial,
                                      Localizer.GridColumnHeader(DXGridSummary, "Trial", Nothing, Nothing, Nothing),
                                      UnboundColumnType.Decimal, 100, False, False, False, False, False, False, True, False,
                                      DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
      DXGridUtil.AddUnboundGridColumn(DXGridViewSummary, ACGColumnKeyResult,
                                      Localizer.GridColumnHeader(DXGridSummary, "Result", Nothing, Nothing, Nothing),
                                      UnboundColumnType.Decimal, 100, False, False, False, False, False, False, True, False,
                                      DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)

      'create an unbound column for each adjustable cell
      m_AdjustableCellsInfo = m_Configuration.AllAdjustableCellNames.ToArray()
      ' The numeric suffix gives column keys prefix_0, prefix_1 and so on, in the order of
      ' AllAdjustableCellNames.
      Dim i As Integer = 0
      For Each lString As String In m_AdjustableCellsInfo
        DXGridUtil.AddUnboundGridColumn(DXGridViewSummary, String.Format("{0}_{1}", ACGColumnKeyAdjustableCellPrefix, CStr(i)), lString,
                                        UnboundColumnType.Decimal, 100, False, False, False, False, False, False, True, False,
                                        DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
        i += 1
      Next
      'Set the unbound source data Source and enable UI updating (EndUpdate())
      .GridControl.DataSource = New UnboundSource
      .OptionsClipboard.CopyColumnHeaders = DevExpress.Utils.DefaultBoolean.True
      .GridControl.EndUpdate()
    End With
    ' Standard analyses get three rows (original, best and last, as in DefineWhichSolution), and
    ' efficient frontier analyses get one row per constraining value. Any other analysis type gets
    ' no rows attached here.
    If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
      DXGridUtil.AttachUnboundSource(DXGridViewSummary, 3)
    ElseIf (m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier) Then
      DXGridUtil.AttachUnboundSource(DXGridViewSummary, m_Configuration.EFConstrainingValues)
    End If
  End Sub

#Region "Custom Unbound Columns"

  ''' <summary>
  ''' Builds the whole row array for every cell request and then picks one element. An empty array,
  ''' for example with another analysis type, leaves the cell empty.
  ''' </summary>
  Private Sub DXGridViewAdjustableCells_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles DXGridViewSummary.CustomUnboundColumnData
    Dim lValueData() As Object = New Object() {}
    If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
      Dim lWhatSolution As OptimizerWhichSolution = DefineWhichSolution(e.ListSourceRowIndex)
      lValueData = DefineSolutionRowData(lWhatSolution)
    ElseIf m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
      lValueData = DefineEFRowData(e.ListSourceRowIndex)
    End If
    If (lValueData.Length = 0) Then
      Exit Sub
    End If
    If e.IsGetData Then
      Select Case e.Column.FieldName
        Case ACGColumnKeyRowHeader
          e.Value = lValueData(0)
        Case ACGColumnKeyTrial
          e.Value = lValueData(1)
        Case ACGColumnKeyResult
          e.Value = lValueData(2)
        Case Else
          If e.Column.FieldName.StartsWith(ACGColumnKeyAdjustableCellPrefix) Then
            ' A column beyond the row array gets NaN; for example, a row array of 5 entries gives
            ' NaN for the column at absolute index 6.
            If e.Column.AbsoluteIndex > lValueData.Length - 1 Then
              e.Value = Double.NaN
            Else
              e.Value = lValueData(e.Column.AbsoluteIndex)
            End If
          End If
      End Select
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Maps summary rows 0, 1 and 2 to the original, best and last solutions. Any other row throws
  ''' ArgumentOutOfRangeException with this method's name as the parameter name and the row
  ''' parameter's name as the message.
  ''' </summary>
  Private Function DefineWhichSolution(p_RowIndex As Integer) As OptimizerWhichSolution
    Select Case p_RowIndex
      Case 0
        Return OptimizerWhichSolution.Original
      Case 1
        Return OptimizerWhichSolution.Best
      Case 2
        Return OptimizerWhichSolution.Last
      Case Else
        Dim lMethod As Reflection.MethodBase = Reflection.MethodBase.GetCurrentMethod()
        Throw New ArgumentOutOfRangeException(lMethod.Name, lMethod.GetParameters(0).Name)
    End Select
  End Function

#End Region

End Class
