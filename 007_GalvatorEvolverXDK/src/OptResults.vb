Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.Core.ArrayUtil
Imports Galvator.DT.Core.EvLib
Imports Galvator.DT.Reporting
Imports Galvator.Evolver.Manager
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Reporting
''' <summary>
''' Every public member below becomes part of a COM class interface. With AutoDual, that interface
''' follows declaration order, so inserting, removing or reordering public members changes the
''' layout that early-bound clients were built against.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptResults

    ''' <summary>
    ''' Set once by the constructor and never checked for Nothing. Nothing is cached in this class;
    ''' each property and method reads the model's current state through this field.
    ''' </summary>
    Private m_ModelWorkbook As OptModelWorkbook

    'This constructor is marked internal so that code outside this
    'assembly cannot create instances of the class.
    Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    ''' <summary>
    ''' Does nothing, but it holds a slot in the class interface, so removing it changes that
    ''' layout.
    ''' </summary>
    Public Sub Reserved(ByVal param8 As Integer)
        ' Ignore - for compatibility with other objects.
    End Sub

    ' GetHashCode, Equals, and ToString are members of the System.Object class.
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    ''' <summary>
    ''' Both overrides are kept out of the COM interface and only defer to Object, so equality stays
    ''' reference identity.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#Region " Properties"

    ''' <summary>
    ''' Translates the internal stop reason into the public enum one name at a time. A public value
    ''' added to the enum needs its own Case here. Any internal reason without a Case reports Other,
    ''' so clients never receive an unmapped number.
    ''' </summary>
    Public ReadOnly Property StopReason() As OptStopReason
        Get
            ' Without a current model, the properties in this region return neutral values (None,
            ' 0.0, a zero-tick DateTime) instead of throwing. A zero from them therefore does not
            ' prove that a run happened.
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return OptStopReason.None
            Else
                Select Case m_ModelWorkbook.InnerObject.CurrentOptModel.Results.StopReason
                    Case OptimizerStopReason.None
                        Return OptStopReason.None
                    Case OptimizerStopReason.Trials
                        Return OptStopReason.MaxTrials
                    Case OptimizerStopReason.Time
                        Return OptStopReason.MaxTime
                    Case OptimizerStopReason.Progress
                        Return OptStopReason.NoProgress
                    Case OptimizerStopReason.UserCanceled
                        Return OptStopReason.UserCancelled
                    Case OptimizerStopReason.Formula
                        Return OptStopReason.SucceedFormula
                    Case OptimizerStopReason.SucceedDialog
                        Return OptStopReason.SucceedDialog
                    Case OptimizerStopReason.ErrorTooMany
                        Return OptStopReason.ErrorTooMany
                    Case OptimizerStopReason.ErrorFormulaStopCondition
                        Return OptStopReason.ErrorFormulaStopCondition
                    Case OptimizerStopReason.ErrorInitialModel
                        Return OptStopReason.ErrorInitialModel
                    Case OptimizerStopReason.ErrorBadModelBounds
                        Return OptStopReason.ErrorBadModelBounds
                    Case OptimizerStopReason.ErrorInternalAfterMaxRetries
                        Return OptStopReason.ErrorInternalAfterMaxRetries
                    Case OptimizerStopReason.NotFiniteTarget
                        Return OptStopReason.NotFiniteTarget
                    Case OptimizerStopReason.TargetReached
                        Return OptStopReason.TargetCellStopping
                    Case Else
                        Return OptStopReason.Other
                End Select
            End If
        End Get
    End Property
    ''' <summary>
    ''' The best and original values pass through ProcessOutgoingDoubleValue before reaching the
    ''' client. The counts and times further down are returned as stored.
    ''' </summary>
    Public ReadOnly Property BestValueWithoutPenalties() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return ProcessOutgoingDoubleValue(m_ModelWorkbook.InnerObject.CurrentOptModel.Results.BestValueWithoutPenalties)
            End If
        End Get
    End Property
    Public ReadOnly Property BestValueWithPenalties() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return ProcessOutgoingDoubleValue(m_ModelWorkbook.InnerObject.CurrentOptModel.Results.BestValueWithPenalties)
            End If
        End Get
    End Property
    Public ReadOnly Property OriginalValueWithoutPenalties() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return ProcessOutgoingDoubleValue(m_ModelWorkbook.InnerObject.CurrentOptModel.Results.OriginalValueWithoutPenalties)
            End If
        End Get
    End Property
    Public ReadOnly Property OriginalValueWithPenalties() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return ProcessOutgoingDoubleValue(m_ModelWorkbook.InnerObject.CurrentOptModel.Results.OriginalValueWithPenalties)
            End If
        End Get
    End Property
    Public ReadOnly Property NumTrials() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return m_ModelWorkbook.InnerObject.CurrentOptModel.Results.NumTrials
            End If
        End Get
    End Property
    Public ReadOnly Property NumValidTrials() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return m_ModelWorkbook.InnerObject.CurrentOptModel.Results.NumValidTrials
            End If
        End Get
    End Property

    Public ReadOnly Property BestTrialNumber() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return m_ModelWorkbook.InnerObject.CurrentOptModel.Results.BestTrialNumber
            End If
        End Get
    End Property

    Public ReadOnly Property OptimizationTimeInSeconds() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return m_ModelWorkbook.InnerObject.CurrentOptModel.Results.OptimizationTimeInSeconds
            End If
        End Get
    End Property
    Public ReadOnly Property BestTrialSecondsToGet() As Double
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return 0.0
            Else
                Return m_ModelWorkbook.InnerObject.CurrentOptModel.Results.BestTrialSecondsToGet
            End If
        End Get
    End Property
    Public ReadOnly Property StartTime() As DateTime
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                ' New DateTime(0) equals DateTime.MinValue, which is what clients see for both
                ' times when no model is loaded.
                Return New DateTime(0)
            Else
                Return m_ModelWorkbook.InnerObject.CurrentOptModel.Results.StartTime
            End If
        End Get
    End Property
    Public ReadOnly Property FinishTime() As DateTime
        Get
            If m_ModelWorkbook.InnerObject.CurrentOptModel Is Nothing Then
                Return New DateTime(0)
            Else
                Return m_ModelWorkbook.InnerObject.CurrentOptModel.Results.FinishTime
            End If
        End Get
    End Property
#End Region

#Region " Methods "

    ' for optimization log

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Logs a report of the optimization results.
    ''' </summary>
    ''' <param name="logNewBestOnly">Determines whether to show all trials or only the trials in which a new
    ''' best solution was found.</param>
    ''' <param name="DisregardOverwriteReportsSetting">
    ''' Disregard the OverwriteReports app setting.  If true, don't
    ''' overwrite existing sheets. If SpecificExcelWorkbook is specified,
    ''' raise an error.</param>
    ''' <param name="SpecificExcelWorkbook">If specified, the reports are
    ''' generated in the Excel workbook object.  
    ''' </param>
    ''' <returns>If SpecificExcelWorkbook is specified, return a reference
    ''' to the workbook.  If at least one report is written to a new workbook,
    ''' return that workbook.  Otherwise, nothing is returned.
    ''' </returns>
    ''' ------------------------------------------------------------------------
    Public Function GenerateLog( _
        ByVal logNewBestOnly As Boolean, _
        Optional ByVal DisregardOverwriteReportsSetting As Boolean = False, _
        Optional ByVal SpecificExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As Microsoft.Office.Interop.Excel.Workbook

        ' logNewBestOnly only selects between the two log report kinds. The destination handling
        ' matches the other report methods.
        Dim l_OptimizationReport As OptimizationReport
        If logNewBestOnly = True Then
            l_OptimizationReport = OptimizationReport.LogProgressSteps
        Else
            l_OptimizationReport = OptimizationReport.LogAllTrials
        End If
        ' Must run before GenerateReport, because besides choosing the destination it activates
        ' SpecificExcelWorkbook when one is given.
        Dim l_ReportDestination As ReportExcelWorkbookType = _
            DetermineReportDestination( _
            SpecificExcelWorkbook, _
            m_ModelWorkbook.ExcelWorkbook)
        ' Starts as the caller's workbook, so that same reference comes back when one was
        ' supplied.
        Dim l_ReportedInNewWorkbook As Microsoft.Office.Interop.Excel.Workbook = SpecificExcelWorkbook
        Dim l_ModelWorkbook As OptModelInWorkbook = m_ModelWorkbook.InnerObject
        g_Application.GenerateReport(l_ModelWorkbook, l_OptimizationReport, l_ReportDestination, SpecificExcelWorkbook)

        ' A new workbook is found only as the application's active workbook right after the
        ' report. Nothing may activate another workbook between GenerateReport and this read.
        If l_ReportDestination = ReportExcelWorkbookType.NewWorkbook Then
            l_ReportedInNewWorkbook = l_ModelWorkbook.Context.ExcelApplication.ActiveWorkbook
        End If
        Return l_ReportedInNewWorkbook
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves information about a progress step in the log file for the
    ''' current Efficient Frontier analysis range and
    ''' puts the information in a new worksheet appended to the
    ''' current workbook.
    ''' </summary>
    ''' <param name="constrainingValueIndexInSortedList">
    ''' The index in the sorted constraining value list.
    ''' The smallest theoretical value has index 1 and the largest
    ''' theoretical value has index equal to the number of theoretical
    ''' values. If Efficient Frontier analysis involves updating previous results,
    ''' constraining values that have already
    ''' been optimized are before the constraining values to be optimized
    ''' in the sorted constraining value list.
    ''' </param>
    ''' <param name="DisregardOverwriteReportsSetting">
    ''' Disregard the OverwriteReports app setting.  If true, don't
    ''' overwrite an existing sheet. If SpecificExcelWorkbook is specified,
    ''' raise an error.</param>
    ''' <param name="SpecificExcelWorkbook">If specified, the reports are
    ''' generated in the Excel workbook object.  If an error occurs, return Nothing.
    ''' </param>
    ''' <returns>If SpecificExcelWorkbook is specified, return a reference
    ''' to the workbook.  If a report is written to a new workbook,
    ''' return that workbook.  Otherwise, nothing is returned.
    ''' </returns>
    ''' ------------------------------------------------------------------------
    Public Function GenerateLogOfProgressSteps_EfficientFrontier( _
        ByVal constrainingValueIndexInSortedList As Integer, _
                   Optional ByVal DisregardOverwriteReportsSetting As Boolean = False, _
        Optional ByVal SpecificExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing _
        ) As Microsoft.Office.Interop.Excel.Workbook

        Dim l_ReportedInNewWorkbook As Microsoft.Office.Interop.Excel.Workbook = SpecificExcelWorkbook

        ' The index is 1-based; 0 and negatives are rejected before any model state is read.
        If constrainingValueIndexInSortedList < 1 Then
            Throw New PalException(String.Format("{0}, {1} must be >= 1", _
            MethodBase.GetCurrentMethod.Name, _
            MethodBase.GetCurrentMethod.GetParameters()(0).Name))
        End If

        ' This check goes through Context.OptRunInfo, not through InnerObject.CurrentOptModel as
        ' the properties above do.
        If m_ModelWorkbook.InnerObject.Context.OptRunInfo.CurrentOptModel Is Nothing Then
            Throw New PalException(String.Format("{0}, the current model hasn't Efficient Frontier results.", _
            MethodBase.GetCurrentMethod.Name))
        End If
        Dim l_OptEFRunInfo As OptEFRunInfo = _
            m_ModelWorkbook.InnerObject.Context.OptRunInfo.CurrentOptModel.EFRunInfo
        ' Only checked in debug builds. In a release build, a missing EFRunInfo surfaces as a
        ' NullReferenceException on the next line.
        Debug.Assert(l_OptEFRunInfo IsNot Nothing)

        If constrainingValueIndexInSortedList > l_OptEFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count Then
            Throw New PalException(String.Format("{0}, {1} cannot be greater than the specified number of constraining values.", _
            MethodBase.GetCurrentMethod.Name, _
            MethodBase.GetCurrentMethod.GetParameters()(0).Name))
        End If

        ' The first Initial.Count - Final.Count positions of the sorted list hold values optimized
        ' by an earlier run. Those produce no report, and the method returns the caller's workbook
        ' or Nothing. With Initial 10 and Final 4, only indexes 7 to 10 are reported.
        If (constrainingValueIndexInSortedList > _
           l_OptEFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - _
           l_OptEFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count) Then

            Dim l_ReportDestination As ReportExcelWorkbookType = _
                        DetermineReportDestination( _
                        SpecificExcelWorkbook, _
                        m_ModelWorkbook.ExcelWorkbook)
            ' Converts to a zero-based position among this run's values: index - (Initial - Final)
            ' - 1. With Initial 10 and Final 4, index 7 gives 0 and index 10 gives 3.
            ReportServer.GenerateLogsOfProgressSteps_EfficientFrontier_Internal( _
                constrainingValueIndexInSortedList - _
                l_OptEFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count + _
                l_OptEFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1, _
                m_ModelWorkbook.InnerObject, l_ReportDestination, _
                SpecificExcelWorkbook)

            ' As in GenerateLog, the new workbook is taken as the active one right after the
            ' report. Here the application is reached through the model workbook.
            If l_ReportDestination = ReportExcelWorkbookType.NewWorkbook Then
                l_ReportedInNewWorkbook = m_ModelWorkbook.ExcelWorkbook.Application.ActiveWorkbook
            End If
        End If
        Return l_ReportedInNewWorkbook
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves information about the progress steps in the log file for the
    ''' current Efficient Frontier analysis and puts the information in a new 
    ''' worksheet appended to the
    ''' current workbook.
    ''' </summary>
    ''' <param name="DisregardOverwriteReportsSetting">
    ''' Disregard the OverwriteReports app setting.  If true, don't
    ''' overwrite an existing sheet. If SpecificExcelWorkbook is specified,
    ''' raise an error.</param>
    ''' <param name="SpecificExcelWorkbook">If specified, the reports are
    ''' generated in the Excel workbook object.  If an error occurs, return Nothing.
    ''' </param>
    ''' <returns>If SpecificExcelWorkbook is specified, return a reference
    ''' to the workbook.  If a report is written to a new workbook,
    ''' return that workbook.  Otherwise, nothing is returned.
    ''' </returns>
    ''' ------------------------------------------------------------------------
    Public Function GenerateLogsOfProgressSteps_EfficientFrontier( _
                    Optional ByVal DisregardOverwriteReportsSetting As Boolean = False, _
        Optional ByVal SpecificExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing _
        ) As Microsoft.Office.Interop.Excel.Workbook

        ' The destination is decided, and a specified workbook activated, before the model check
        ' below. That activation therefore happens even when the check throws.
        Dim l_ReportDestination As ReportExcelWorkbookType = _
            DetermineReportDestination( _
            SpecificExcelWorkbook, _
            m_ModelWorkbook.ExcelWorkbook)
        Dim l_ModelWorkbook As OptModelInWorkbook = m_ModelWorkbook.InnerObject
        Dim l_ReportedInNewWorkbook As Microsoft.Office.Interop.Excel.Workbook = SpecificExcelWorkbook

        If m_ModelWorkbook.InnerObject.Context.OptRunInfo.CurrentOptModel Is Nothing Then
            Throw New PalException(String.Format("{0}, the current model hasn't Efficient Frontier results.", _
            MethodBase.GetCurrentMethod.Name))
        End If
        ' Reports every progress step at once, with no index filtering.
        g_Application.GenerateReport(l_ModelWorkbook, OptimizationReport.LogProgressEfficientFrontier, l_ReportDestination, _
        SpecificExcelWorkbook)

        If l_ReportDestination = ReportExcelWorkbookType.NewWorkbook Then
            l_ReportedInNewWorkbook = l_ModelWorkbook.Context.ExcelApplication.ActiveWorkbook
        End If
        Return l_ReportedInNewWorkbook
    End Function

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' Generates the Optimization Summary report.
    ''' </summary>
    ''' <param name="DisregardOverwriteReportsSetting">
    ''' Disregard the OverwriteReports app setting.  If true, don't
    ''' overwrite existing sheets. If SpecificExcelWorkbook is specified,
    ''' raise an error.</param>
    ''' <param name="SpecificExcelWorkbook">If specified, the reports are
    ''' generated in the Excel workbook object.  If an error occurs, return Nothing.
    ''' </param>
    ''' <returns>If SpecificExcelWorkbook is specified, return a reference
    ''' to the workbook.  If at least one report is written to a new workbook,
    ''' return that workbook.  Otherwise, nothing is returned.
    ''' </returns>
    ''' ------------------------------------------------------------------------
    Public Function GenerateOptimizationSummary( _
        Optional ByVal DisregardOverwriteReportsSetting As Boolean = False, _
        Optional ByVal SpecificExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As Microsoft.Office.Interop.Excel.Workbook

        Dim l_ReportDestination As ReportExcelWorkbookType = _
            DetermineReportDestination( _
            SpecificExcelWorkbook, _
            m_ModelWorkbook.ExcelWorkbook)
        Dim l_ReportedInNewWorkbook As Microsoft.Office.Interop.Excel.Workbook = SpecificExcelWorkbook
        Dim l_ModelWorkbook As OptModelInWorkbook = m_ModelWorkbook.InnerObject
        g_Application.GenerateReport(l_ModelWorkbook, OptimizationReport.Summary, l_ReportDestination, SpecificExcelWorkbook)

        If l_ReportDestination = ReportExcelWorkbookType.NewWorkbook Then
            l_ReportedInNewWorkbook = l_ModelWorkbook.Context.ExcelApplication.ActiveWorkbook
        End If
        Return l_ReportedInNewWorkbook
    End Function

    ''' <summary>
    ''' Any non-null workbook selects SpecifiedExcelWorkbook, and Nothing selects NewWorkbook.
    ''' Callers rely on the activation side effect as well as on the return value.
    ''' </summary>
    Private Function DetermineReportDestination( _
                        ByVal p_SpecificExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook, _
                       ByVal p_ModelWorkbook As Microsoft.Office.Interop.Excel.Workbook _
                       ) As ReportExcelWorkbookType

        Dim l_ReportDestination As ReportExcelWorkbookType = _
                    ReportExcelWorkbookType.NewWorkbook

        If p_SpecificExcelWorkbook IsNot Nothing Then
            ' Activation happens here, before any report is generated, so the specified workbook
            ' is already active when the report runs.
            p_SpecificExcelWorkbook.Activate()
            l_ReportDestination = ReportExcelWorkbookType.SpecifiedExcelWorkbook
        Else
            l_ReportDestination = ReportExcelWorkbookType.NewWorkbook
        End If

        Return l_ReportDestination

    End Function

    ''' <summary>
    ''' Get the optimization values for the specified solution
    ''' </summary>
    ''' <param name="p_WhichSolution">
    ''' Which solution to retrieve: 
    ''' * OptWhichSolution.Best
    ''' * OptWhichSolution.Target
    ''' * OptWhichSolution.Original (default)
    ''' </param>
    ''' <param name="p_AdjustableCells">
    ''' p_AdjustableCells will be changed to the adjustable cell addresses with the same number 
    ''' orientation as the Evolver worksheet range
    ''' </param>
    ''' <param name="p_AdjustableCellValues"> 
    '''  the array of the values of the adjustable cells as double vector
    ''' </param>
    ''' <remarks>For Asset Allocation, the summary report shows 'expected return' for the variance constraint(if enabled). This means p_AdjustableCellValues is weights of each selected asset correspondongs to the first variance constraint asset*expected return constraint penalty value</remarks>
    <ComVisible(False)> _
    Public Sub GetAdjustableCellValues(ByVal p_WhichSolution As OptWhichSolution, ByRef p_AdjustableCells() As Object, ByRef p_AdjustableCellValues() As Double)
        ' With the default argument, this throws both when no results exist and after an Efficient
        ' Frontier run. Results of such a run are read through GetBestValue_EfficientFrontier
        ' instead.
        CheckOptimizationResultsExists(System.Reflection.MethodBase.GetCurrentMethod().Name)
        ' NaN marks a run with no valid solution. In that case both ByRef arrays are left exactly
        ' as the caller passed them.
        If Not Double.IsNaN(Me.BestValueWithPenalties) Then   'if there is a valid solution from optimization

            ' The values come from the run's log file at LogPath for the requested solution. The
            ' cell list below comes from the run info, not from the log.
            Log_GetAdjustableCellValuesForBestOriginalLast(m_ModelWorkbook.InnerObject.Context, m_ModelWorkbook.InnerObject.CurrentOptModel.Results.ReportInformation.LogPath, _
            p_WhichSolution, p_AdjustableCellValues)

            ' Zero-based, with one entry per cell in AllAdjustableCellsList. An empty list gives a
            ' zero-length array, since ReDim with upper bound -1 creates one.
            ReDim p_AdjustableCells(m_ModelWorkbook.InnerObject.Context.OptRunInfo.AllAdjustableCellsList.Count - 1)
            For index As Integer = 0 To UBound(p_AdjustableCells)
                p_AdjustableCells(index) = m_ModelWorkbook.InnerObject.Context.OptRunInfo.AllAdjustableCellsList(index)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Returns adjustable cell values and adjustable cells as 1-based indexed arrays.
    ''' Returns an adjustable cell values array and an adjustable cells array in the state of the 
    ''' Best solution, overwriting any current values. 
    ''' </summary>
    ''' <param name="whichSolution">
    ''' Which solution to retrieve: 
    ''' * OptWhichSolution.Best 
    ''' * OptWhichSolution.Target
    ''' * OptWhichSolution.Original  
    ''' </param>
    ''' <param name="adjustableCells">
    ''' Adjustable cells array.
    ''' </param>
    ''' <param name="adjustableCellValues">
    ''' Adjustable cell values array.
    ''' </param>
    ''' <remarks>For Asset Allocation, the summary report shows 'expected return' for the variance constraint(if enabled). This means adjustableCellValues is weights of each selected asset correspondongs to the first variance constraint asset*expected return constraint penalty value</remarks>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub GetAdjustableCellValuesArray(ByVal whichSolution As OptWhichSolution, _
         <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> _
                ByRef adjustableCells As System.Array, _
                 <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> _
                ByRef adjustableCellValues As System.Array)

        ' COM-facing form of GetAdjustableCellValues. The same zero-based results are rebased to
        ' g_BaseIndex and handed back as SafeArrays of VARIANT and of double.
        Dim dotNetADJUSTABLECELLSA() As Object = Nothing
        Dim dotNetADJUSTABLECELLVALUES() As Double = Nothing

        GetAdjustableCellValues(whichSolution, dotNetADJUSTABLECELLSA, dotNetADJUSTABLECELLVALUES)

        adjustableCells = ArrayChangeBaseIndex(dotNetADJUSTABLECELLSA, GetType(Object), g_BaseIndex)
        adjustableCellValues = ArrayChangeBaseIndex(dotNetADJUSTABLECELLVALUES, GetType(Double), g_BaseIndex)

    End Sub


    ''' <summary>
    ''' Assigns values to model variables from the best solution found in 
    ''' a Standard or Constrained optimization, 
    ''' the target solution found by the what-if analysis, or 
    ''' the starting point.
    ''' </summary>
    ''' <param name="whichSolution">
    ''' If WhatIfAnalysis wasn't used: 
    ''' * OptWhichSolution.Best to put the values from the best solution
    '''  into the model variables, or 
    ''' * OptWhichSolution.Original to put the values from the original
    '''  point into the model variables.
    ''' 
    ''' If WhatIfAnalysis was used:
    ''' * OptWhichSolution.Target to assign values to model variables from the target
    '''  solution 
    ''' Note: Nothing happens if there are no valid solutions.
    ''' </param>

    Public Sub PutValuesIntoModelAfterOptimization(ByVal whichSolution As OptWhichSolution)

        ' Passing False lets this run after an Efficient Frontier analysis too, unlike the
        ' getters. The check must stay ahead of the writer so that a call with no results throws
        ' before the writer is reached.
        CheckOptimizationResultsExists(System.Reflection.MethodBase.GetCurrentMethod().Name, False) ' MUST CHECK!
        m_ModelWorkbook.InnerObject.Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(whichSolution, False)
    End Sub
    <ComVisible(False)> _
    Public Function GetBestValue_EfficientFrontier(ByVal p_ConstrainingValueIndexInSortedList As Integer, _
                                              ByRef p_ValidSolutionsFound As Boolean, _
                                              ByRef p_AdjustableCells() As Object, _
                                              ByRef p_AdjustableCellValues() As Double, _
                                              Optional ByVal p_ReturnValueWithPenalties As Boolean = False _
                                              ) As Double
        ' Zero-based counterpart of GetBestValue_EfficientFrontierArray;
        ' p_ConstrainingValueIndexInSortedList runs from 0 to Initial.Count - 1. Debug logging is
        ' skipped entirely unless the context's debug log is enabled.
        Dim p_Context As EvolverContext = m_ModelWorkbook.InnerObject.Context
        With p_Context.DebugLog
            If .Enabled = True Then
                .WriteText("OptResults.GetBestValue_EfficientFrontier: entering", False)
            End If
        End With

        Dim result As Double
        Dim l_LogProgressStepIndex As Integer
        Dim l_RunDate As Integer
        Dim l_ResultWithoutPenalties As Double
        Dim l_ResultWithPenalties As Double
        Dim l_TrialNumber As Integer
        Dim l_ReturnVal As Integer
        Dim l_ConstraintValues() As Double = Nothing
        Dim l_ConstrainedCellValues() As Double = Nothing
        Dim l_AdjustableCellValues() As Double = Nothing
        Dim l_ScenarioNumbers() As Double = Nothing
        Dim l_ExtraLogDataType As ExtraLogDataType
        Dim l_LogProgressStep As Integer
        Dim i As Integer

        If p_Context.OptRunInfo.Wb Is Nothing Then
            Throw New ApplicationException( _
            String.Format("{0} should only be called after an optimization", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If
        If p_Context.OptRunInfo.CurrentOptModel.EFRunInfo Is Nothing Then
            Throw New ApplicationException( _
            String.Format("{0} should only be called after an Efficient Frontier Analysis run", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If
        l_LogProgressStep = p_ConstrainingValueIndexInSortedList

        If l_LogProgressStep < 0 Then
            Throw New ApplicationException( _
            String.Format("{0}, constrainingValueIndexInSortedList must be >=0", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If
        If l_LogProgressStep > p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1 Then
            Throw New ApplicationException( _
            String.Format("{0}, constrainingValueIndexInSortedList cannot be greater than the specified number of constraining values.", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If
        ' Indexes below Initial.Count - Final.Count belong to values optimized by an earlier run.
        ' They return NaN without reading the log and leave both ByRef arrays untouched. The rest
        ' become a step within this run: with Initial 10 and Final 4, indexes 6 to 9 map to steps
        ' 0 to 3.
        If l_LogProgressStep >= (p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - _
           p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count) Then

            l_LogProgressStep = l_LogProgressStep - (p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - _
                       p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count)
        Else
            result = Double.NaN
            GoTo CleanUp
        End If

        ' A negative count means the log holds nothing for this step. Otherwise the record one
        ' below the count is read, so a count of 5 reads record 4.
        l_LogProgressStepIndex = Log_EFGetProgressStepCount(p_Context, p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, l_LogProgressStep)

        If l_LogProgressStepIndex < 0 Then
            result = Double.NaN
            GoTo CleanUp
        Else
            l_LogProgressStepIndex = l_LogProgressStepIndex - 1
            With p_Context.DebugLog
                If .Enabled = True Then
                    .WriteText(String.Format("{0}, about to call EvLogGetRecord with LogPath=", System.Reflection.MethodBase.GetCurrentMethod.Name) + p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath + ", l_TrialNumber=" + CStr(l_TrialNumber), False)
                End If
            End With

            l_ReturnVal = EvLogReadRecordWVB(p_Context, p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, _
                                l_LogProgressStepIndex, l_LogProgressStep, l_RunDate, l_ResultWithoutPenalties, _
                                l_ResultWithPenalties, _
                                l_TrialNumber, l_ConstraintValues, _
                                l_ConstrainedCellValues, _
        l_ScenarioNumbers, l_AdjustableCellValues, l_ExtraLogDataType)

            With p_Context.DebugLog
                If .Enabled = True Then
                    .WriteText(String.Format("{0}, EvLogReadRecordVB returned l_ResultWithPenalties=", System.Reflection.MethodBase.GetCurrentMethod.Name) + CStr(l_ResultWithPenalties) + ", l_ResultWithoutPenalties=" + CStr(l_ResultWithoutPenalties) + ", l_TrialNumber=" + CStr(l_TrialNumber) + ", rc=" + CStr(l_ReturnVal), False)
                End If
            End With

            With p_Context.DebugLog
                If .Enabled = True Then
                    ' Each of these dumps is capped at its first 20 entries.
                    .WriteText(String.Join(",", l_AdjustableCellValues.Take(20)) & " l_AdjustableCellValues returned by EvLogReadRecordVB", False)
                End If
            End With
            With p_Context.DebugLog
                If .Enabled = True Then
                    .WriteText(String.Join(",", l_ConstraintValues.Take(20)) & " l_ConstraintValues  returned by EvLogReadRecordVB", False)
                End If
            End With
            With p_Context.DebugLog
                If .Enabled = True Then
                    .WriteText(String.Join(",", l_ConstrainedCellValues.Take(20)) & " l_ConstrainedCellValues  returned by EvLogReadRecordVB", False)
                End If
            End With

            ' A nonzero code is handed to LogEvLibError. If that call returns, the values from the
            ' read are still used below.
            If l_ReturnVal <> 0 Then
                LogEvLibError(p_Context, "LogRecords", "EvLogReadRecordVB", l_ReturnVal, True)
            End If
        End If

        ' Selects which of the two values read from the record is returned; the other one is
        ' discarded.
        If p_ReturnValueWithPenalties Then
            result = l_ResultWithPenalties
        Else
            result = l_ResultWithoutPenalties
        End If

        'Redim AdjustableCells array and adjustable cell values array
        ReDim p_AdjustableCells(p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.AdjustableCellAddressStringsCol.Count - 1)
        For i = 0 To UBound(p_AdjustableCells)
            p_AdjustableCells(i) = p_Context.OptRunInfo.AllAdjustableCellsList(i)
        Next
        p_AdjustableCellValues = l_AdjustableCellValues

' Reached directly from the earlier-run branch, which skips the array assignments. Validity is
' decided only by whether result is NaN.
CleanUp:
        'Check = False if not valid
        p_ValidSolutionsFound = Not Double.IsNaN(result)

        'Return value
        Return result

    End Function
    ''' <summary>
    ''' Returns the best result for a specified constraining value index in 
    ''' an Efficient Frontier Analysis along with arrays containing the values 
    ''' of the adjustable cells used to obtain that result. All arrays are 1-based indexed arrays.
    ''' </summary>
    ''' <param name="constrainingValueIndexInSortedList">
    ''' Specifies the constraining value index in the sorted list to get results. 
    ''' The index starts at 1. 
    ''' the largest theoretical value has index = number of theoretical values.
    ''' If the previous optimization model has the same goal setting in Efficient Frontier analysis
    ''' (usePreviousOptimizationResults=1), all constraining values that have already
    ''' been optimized are before the constraining values to be optimized
    ''' in the sorted constraining value list.
    ''' </param>
    ''' <param name="validSolutionsFound">
    '''  When the method is called, 
    '''  if solutions were found that satisfy all constraints, validSolutionsFound = True, 
    '''  if no solutions were found that satisfy all constraints or the index points to a 
    '''  constraining value that hasn't been optimized, validSolutionsFound = False  
    '''  and bestAdjustableCellValues will be set to "Array Is Empty" or default value. 
    ''' </param>
    ''' <param name="adjustableCells">
    ''' Adjustable cell address array. 
    ''' </param>
    ''' <param name="bestAdjustableCellValues">
    ''' Adjustable cell values array. 
    ''' </param>
    ''' <param name="returnValueWithPenalties">
    ''' When the method is called, 
    ''' if optimization didn't apply penalties to constraints out of range, or 
    ''' minimization/maximization was specified in the 
    ''' Efficient Frontier Analysis Setup dialog when
    ''' the Efficient Frontier Analysis optimization was run, and if returnValueWithPenalties = False, 
    ''' then the method returns bestResultWithoutPenalties.
    ''' 
    ''' If targeting was specified, 
    ''' and there is at least one constraint not within its target range
    ''' and returnValueWithPenalties = True, then the method returns bestResultWithPenalties.
    ''' </param>
    ''' <returns>
    ''' Returns the best result (the target cell value belongs to the
    ''' best trial) among all the trials that involve the given constraining value.
    ''' 
    ''' If the state of the trial was a valid solution that satisfied all constraints, 
    ''' trial status = optTrialValidSolutionFound and the trial was included as a valid 
    ''' trial corresponding to the given constraining value.
    ''' 
    ''' If the index is out of range of the progress steps optimized for the current 
    ''' Efficient Fontier analysis range, the returnValueWithPenalties is invalid; the method always returns
    ''' #NA and the adjustable cell value array always contains the default value. 
    ''' </returns>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function GetBestValue_EfficientFrontierArray(ByVal constrainingValueIndexInSortedList As Integer, _
                                    ByRef validSolutionsFound As Boolean, _
         <MarshalAs(UnmanagedType.SafeArray)> ByRef adjustableCells As System.Array, _
                 <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> _
                ByRef bestAdjustableCellValues As System.Array, _
        Optional ByVal returnValueWithPenalties As Boolean = False) As Double

        ' 1-based wrapper over GetBestValue_EfficientFrontier, which repeats these checks on the
        ' zero-based index.
        Dim p_Context As EvolverContext = m_ModelWorkbook.InnerObject.Context

        Dim result As Double
        Dim p_ConstrainingValueIndexInSortedList As Integer
        Dim l_LogProgressStep As Integer

        If p_Context.OptRunInfo.Wb Is Nothing Then
            Throw New ApplicationException( _
            String.Format("{0} should only be called after an optimization", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If
        If p_Context.OptRunInfo.CurrentOptModel.EFRunInfo Is Nothing Then
            Throw New ApplicationException( _
            String.Format("{0} should only be called after an Efficient Frontier Analysis run", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If
        p_ConstrainingValueIndexInSortedList = constrainingValueIndexInSortedList
        l_LogProgressStep = p_ConstrainingValueIndexInSortedList

        ' The valid range here is 1 to Initial.Count, one above the inner method's range of 0 to
        ' Initial.Count - 1.
        If l_LogProgressStep < 1 Then
            Throw New ApplicationException( _
            String.Format("{0}, constrainingValueIndexInSortedList must be >=1", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If
        If l_LogProgressStep > p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count Then
            Throw New ApplicationException( _
             String.Format("{0}, constrainingValueIndexInSortedList cannot be greater than the specified number of constraining values.", System.Reflection.MethodBase.GetCurrentMethod.Name))
        End If

        ' The same split as in the inner method, in 1-based terms. With Initial 10 and Final 4,
        ' indexes 7 to 10 are looked up and 1 to 6 return NaN at once.
        If l_LogProgressStep > p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - _
           p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count Then

            l_LogProgressStep = l_LogProgressStep - (p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - _
                    p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count)
        Else
            ' Returns without calling the inner method, so both arrays stay as the caller passed
            ' them.
            result = Double.NaN
            GoTo CleanUp
        End If
        ' Converts to the zero-based index the inner method expects, so 7 becomes 6.
        p_ConstrainingValueIndexInSortedList = p_ConstrainingValueIndexInSortedList - 1
        Dim p_AdjustableCells() As Object = Nothing
        Dim p_AdjustableCellValues() As Double = Nothing
        result = GetBestValue_EfficientFrontier(p_ConstrainingValueIndexInSortedList, _
                                    validSolutionsFound _
                                    , p_AdjustableCells, p_AdjustableCellValues, returnValueWithPenalties)
        ' The inner method's zero-based arrays are rebased to g_BaseIndex for COM clients.
        adjustableCells = ArrayChangeBaseIndex(p_AdjustableCells, GetType(Object), g_BaseIndex)
        bestAdjustableCellValues = ArrayChangeBaseIndex(p_AdjustableCellValues, GetType(Double), g_BaseIndex)
CleanUp:
        Return result
    End Function


#Region " Helper Methods "

    ' this method is hidden from the client
    ' it collects the common code in the methods
    ' that use results
    Private Sub CheckOptimizationResultsExists( _
        ByVal p_MethodName As String, _
        Optional ByVal p_EFResultsNotRequired As Boolean = True)

        ' A missing Results object always throws first. After that, p_EFResultsNotRequired True
        ' (the default) rejects a run that has EFRunInfo, while False accepts either kind of run.
        If m_ModelWorkbook.Results Is Nothing Then
            Throw New ApplicationException( _
                String.Format("{0} should only be called after an optimization.", _
                              p_MethodName))
        End If
        If Not m_ModelWorkbook.InnerObject.CurrentOptModel.EFRunInfo Is Nothing Then
            If p_EFResultsNotRequired Then
                Throw New ApplicationException( _
                    String.Format("{0} should not be called after an Efficient Frontier Analysis run.", _
                                  p_MethodName))
            End If
        End If
    End Sub

#End Region

#End Region

End Class
