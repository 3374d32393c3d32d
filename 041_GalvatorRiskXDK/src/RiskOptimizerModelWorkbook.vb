Imports System.Runtime.InteropServices
Imports Galvator.Risk.Main

''' <summary>
''' The RISKOptimizer model stored in one workbook: goal, adjustable cells, constraints and
''' settings.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerModelWorkbook

    ''' <summary>
    ''' The wrapped model that every other member reads through. The settings, goal and results
    ''' wrappers built in New reach it later through InnerObject rather than holding their own copy.
    ''' </summary>
    Private m_InnerObject As OptModelInWorkbook
    Private m_Settings As RiskOptimizerSettings
    Private m_Goal As RiskOptimizerGoal
    Private m_Results As RiskOptimizerResults

    ''' <summary>
    ''' Settings, goal and results wrappers are built once here, each given Me. So Goal, Results and
    ''' OptimizationSettings return the same object on every read, unlike AdjustableCellGroups and
    ''' Constraints, which build a new wrapper on each read.
    ''' </summary>
    Friend Sub New(ByVal p_InnerObject As OptModelInWorkbook)
        m_InnerObject = p_InnerObject
        m_Settings = New RiskOptimizerSettings(Me)
        m_Goal = New RiskOptimizerGoal(Me)
        m_Results = New RiskOptimizerResults(Me)
    End Sub

    ''' <summary>The model kept in the workbook's hidden sheet.</summary>
    Friend ReadOnly Property InnerObject() As OptModelInWorkbook
        Get
            Return m_InnerObject
        End Get
    End Property

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ''' <summary>
    ''' ComVisible(False) keeps this override out of the AutoDual COM interface. It keeps the base
    ''' reference identity, so two wrappers are equal only when they are the same object, which is
    ''' what RiskOptimizerModelWorkbooks hands out for one model.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Read through the wrapped model on each call. RiskOptimizerModelWorkbooks.RemoveDeadWorkbooks
    ''' compares this value against Excel's open workbooks to decide which wrappers to drop.
    ''' </summary>
    Public ReadOnly Property ExcelWorkbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return m_InnerObject.ExcelWorkbook
        End Get
    End Property

    Public ReadOnly Property Goal() As RiskOptimizerGoal
        Get
            Return m_Goal
        End Get
    End Property

    ''' <summary>The results of the model's last optimization.</summary>
    Public ReadOnly Property Results() As RiskOptimizerResults
        Get
            Return m_Results
        End Get
    End Property

    Public ReadOnly Property OptimizationSettings() As RiskOptimizerSettings
        Get
            Return m_Settings
        End Get
    End Property

    Public ReadOnly Property AdjustableCellGroups() As RiskOptimizerAdjustableCellGroups
        Get
            ' A new wrapper on every read, so two reads give two different objects over the same
            ' inner collection. The CType cast throws InvalidCastException if the model's
            ' collection is not of the in-workbook kind.
            Return New RiskOptimizerAdjustableCellGroups(CType(m_InnerObject.AdjustableCellGroups, OptAdjustableCellGroupsInWorkbook))
        End Get
    End Property

    Public ReadOnly Property Constraints() As RiskOptimizerConstraints
        Get
            ' As with AdjustableCellGroups, every read builds a fresh wrapper, and the cast throws
            ' if the inner constraints are not of the in-workbook kind.
            Return New RiskOptimizerConstraints(CType(m_InnerObject.Constraints, OptConstraintsInWorkbook))
        End Get
    End Property

    ''' <summary>Puts the goal and settings back to the factory defaults (groups and constraints stay).</summary>
    Public Sub ResetToFactoryDefaults()
        ' Factory is used here, whereas Item applies the User defaults to a workbook whose model
        ' has no hidden sheet yet.
        m_InnerObject.SetToDefaults(OptimizerDefaultsType.Factory)
    End Sub

End Class

''' <summary>
''' The model workbooks handed out so far, one wrapper a workbook, so callers get the same object
''' for a workbook each time.
''' </summary>
Friend Class RiskOptimizerModelWorkbooks

    ''' <summary>
    ''' Wrappers in creation order, matched to models by reference to the inner model. The list
    ''' grows by one each time Item meets a model not yet wrapped, and shrinks only in
    ''' RemoveDeadWorkbooks.
    ''' </summary>
    Private m_Items As New List(Of RiskOptimizerModelWorkbook)

    ''' <summary>
    ''' The model of p_Workbook. A workbook without a model yet starts from the user's defaults
    ''' when p_ApplyUserDefaults is set.
    ''' </summary>
    Friend Function Item(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_ApplyUserDefaults As Boolean) As RiskOptimizerModelWorkbook
        ' Pruning before the lookup drops wrappers whose workbooks are no longer open in Excel, so
        ' the search below only meets wrappers of open workbooks.
        RemoveDeadWorkbooks()
        ' The model comes from the add-in's record of the workbook. The search below compares with
        ' Is, so a given inner model is always matched to the one wrapper made for it.
        Dim l_Model As OptModelInWorkbook = g_Context.KnownWorkbook(p_Workbook).OptimizerModel
        Dim l_Wrapper As RiskOptimizerModelWorkbook = m_Items.FirstOrDefault(Function(w) w.InnerObject Is l_Model)
        If l_Wrapper Is Nothing Then
            ' Defaults are applied only when the model is first wrapped, and only when
            ' HiddenSheet(False) returns Nothing. AndAlso skips the HiddenSheet call when
            ' p_ApplyUserDefaults is False. A later call with the flag set returns the existing
            ' wrapper and leaves the model untouched.
            If p_ApplyUserDefaults AndAlso l_Model.HiddenSheet(False) Is Nothing Then l_Model.SetToDefaults(OptimizerDefaultsType.User)
            l_Wrapper = New RiskOptimizerModelWorkbook(l_Model)
            m_Items.Add(l_Wrapper)
        End If
        Return l_Wrapper
    End Function

    ''' <summary>Drops the wrappers of workbooks the add-in no longer knows (closed ones).</summary>
    Friend Sub RemoveDeadWorkbooks()
        ' Without a context there is no Excel application to compare against, so the list is left
        ' as it is.
        If g_Context Is Nothing Then Return
        ' A snapshot of Excel's open workbooks. Each wrapper's ExcelWorkbook is looked up in it,
        ' and a wrapper whose workbook is not found is removed.
        Dim l_Known As New List(Of Microsoft.Office.Interop.Excel.Workbook)(g_Context.ExcelApplication.Workbooks.Cast(Of Microsoft.Office.Interop.Excel.Workbook)())
        m_Items.RemoveAll(Function(w) Not l_Known.Contains(w.ExcelWorkbook))
    End Sub

End Class

''' <summary>
''' The optimization manager of the object model (RiskOptimization.OptimizationManager).
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerManager

    Friend Sub New()
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

End Class

''' <summary>
''' The macros a model's optimization runs at its start, after each stored trial and at its end.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerMacroSettings

    ''' <summary>
    ''' The model workbook is held rather than the macro object itself. Inner walks
    ''' InnerObject.OptimizationSettings.Macro again on every access, so each property reads and
    ''' writes whatever macro object the model holds at that moment.
    ''' </summary>
    Private m_ModelWorkbook As RiskOptimizerModelWorkbook

    Friend Sub New(ByVal ModelWorkbook As RiskOptimizerModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Private ReadOnly Property Inner() As OptMacroSettings
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Macro
        End Get
    End Property

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Each setter forwards only its own value. Setting a macro name does not change its Enabled
    ''' flag, and the flag does not change the name.
    ''' </summary>
    Public Property StartMacroEnabled() As Boolean
        Get
            Return Inner.StartMacroEnabled
        End Get
        Set(ByVal value As Boolean)
            Inner.StartMacroEnabled = value
        End Set
    End Property

    Public Property StartMacro() As String
        Get
            Return Inner.StartMacro
        End Get
        Set(ByVal value As String)
            Inner.StartMacro = value
        End Set
    End Property

    Public Property AfterStorageMacroEnabled() As Boolean
        Get
            Return Inner.AfterStorageMacroEnabled
        End Get
        Set(ByVal value As Boolean)
            Inner.AfterStorageMacroEnabled = value
        End Set
    End Property

    Public Property AfterStorageMacro() As String
        Get
            Return Inner.AfterStorageMacro
        End Get
        Set(ByVal value As String)
            Inner.AfterStorageMacro = value
        End Set
    End Property

    Public Property FinishMacroEnabled() As Boolean
        Get
            Return Inner.FinishMacroEnabled
        End Get
        Set(ByVal value As Boolean)
            Inner.FinishMacroEnabled = value
        End Set
    End Property

    Public Property FinishMacro() As String
        Get
            Return Inner.FinishMacro
        End Get
        Set(ByVal value As String)
            Inner.FinishMacro = value
        End Set
    End Property

End Class

''' <summary>
''' The results of the last optimization of a model workbook, read from the run the workbook's
''' model keeps; before any run the counts and values are 0 and the stop reason None.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerResults

    ''' <summary>
    ''' Held so that Inner can read the model's current run on each access, instead of keeping a
    ''' copy of the results.
    ''' </summary>
    Private m_ModelWorkbook As RiskOptimizerModelWorkbook

    Friend Sub New(ByVal p_ModelWorkbook As RiskOptimizerModelWorkbook)
        m_ModelWorkbook = p_ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>The results of the last run of this workbook's model, or Nothing before one.</summary>
    Private ReadOnly Property Inner() As OptResults
        Get
            ' CurrentOptModel is Nothing before any run. Inner then returns Nothing, which the
            ' value properties turn into 0 or None.
            Dim l_Run As OptModelInMemory = m_ModelWorkbook.InnerObject.CurrentOptModel
            Return If(l_Run Is Nothing, Nothing, l_Run.Results)
        End Get
    End Property

    Private Sub CheckCompletedRun()
        ' Used by the members that need the run's log or report. Those members throw when there is
        ' no run, whereas the value properties fall back to 0 or None.
        If Inner Is Nothing Then Throw New InvalidOperationException("The workbook's model has not been optimized.")
    End Sub

    ''' <summary>
    ''' Evaluates Inner twice, once in the check and once for the return, and both go through
    ''' CurrentOptModel.
    ''' </summary>
    Private ReadOnly Property CompletedRun() As OptResults
        Get
            CheckCompletedRun()
            Return Inner
        End Get
    End Property

    Public ReadOnly Property StopReason() As RiskOptimizerStopReason
        Get
            ' The inner stop reason is cast to the public enum by its numeric value, so the two
            ' enums must keep matching values.
            Return If(Inner Is Nothing, RiskOptimizerStopReason.None, CType(Inner.StopReason, RiskOptimizerStopReason))
        End Get
    End Property

    Public ReadOnly Property NumTrials() As Double
        Get
            ' Returns 0 when there is no run, typed as Double like the other counts.
            Return If(Inner Is Nothing, 0, Inner.NumTrials)
        End Get
    End Property

    Public ReadOnly Property NumValidTrials() As Double
        Get
            Return If(Inner Is Nothing, 0, Inner.NumValidTrials)
        End Get
    End Property

    Public ReadOnly Property BestValueWithPenalties() As Double
        Get
            ' When there is no run, 0 is returned directly without passing through
            ' ProcessOutgoingDoubleValue. A stored value is always passed through it before it
            ' leaves the object. The next three properties follow the same rule.
            Return If(Inner Is Nothing, 0, ProcessOutgoingDoubleValue(Inner.BestValueWithPenalties))
        End Get
    End Property

    Public ReadOnly Property BestValueWithoutPenalties() As Double
        Get
            Return If(Inner Is Nothing, 0, ProcessOutgoingDoubleValue(Inner.BestValueWithoutPenalties))
        End Get
    End Property

    Public ReadOnly Property OriginalValueWithPenalties() As Double
        Get
            Return If(Inner Is Nothing, 0, ProcessOutgoingDoubleValue(Inner.OriginalValueWithPenalties))
        End Get
    End Property

    Public ReadOnly Property OriginalValueWithoutPenalties() As Double
        Get
            Return If(Inner Is Nothing, 0, ProcessOutgoingDoubleValue(Inner.OriginalValueWithoutPenalties))
        End Get
    End Property

    ''' <summary>The adjustable cells (their names) and their values in the given solution, read from the run's log.</summary>
    Public Sub GetAdjustableCellValues(ByVal p_Solution As RiskOptimizerWhichSolution, ByRef p_Names As Object(), ByRef p_Values As Double())
        ' l_Values is filled through the ByRef argument. The call returns False when the log holds
        ' no values for the chosen solution. The public solution enum is cast to the inner one by
        ' numeric value.
        Dim l_Values As Double() = Nothing
        If Not OptUtilsGeneral.Log_GetAdjustableCellValuesForBestOriginalLast(g_Context, CompletedRun.ReportInformation.LogPath, CType(p_Solution, OptimizerWhichSolution), l_Values) Then
            Throw New InvalidOperationException("The log of the optimization holds no such solution.")
        End If
        ' Each value goes through ProcessOutgoingDoubleValue, as in the value properties. The
        ' names are taken from g_Context.OptRunInfo, not from CompletedRun, so the two arrays come
        ' from different sources. p_Values is set before p_Names.
        p_Values = l_Values.Select(Function(v) ProcessOutgoingDoubleValue(v)).ToArray()
        p_Names = g_Context.OptRunInfo.AllAdjustableCellNames.Cast(Of Object)().ToArray()
    End Sub

    ''' <summary>Writes the adjustable cells' values of the given solution into the model.</summary>
    Public Sub PutValuesIntoModelAfterOptimization(ByVal p_Solution As RiskOptimizerWhichSolution)
        ' CompletedRun throws InvalidOperationException before any writer is built when the model
        ' has no run. The writer is given the run's log path and reads the solution from it.
        Dim l_Writer As New OptAdjustableCellWriterReader(g_Context, CompletedRun.ReportInformation.LogPath)
        If Not l_Writer.PutValuesIntoModel(CType(p_Solution, OptimizerWhichSolution), True) Then
            Throw New InvalidOperationException("The log of the optimization holds no such solution.")
        End If
    End Sub

    ''' <summary>
    ''' Makes an optimization report in p_Workbook, or in a new workbook when none is given, and
    ''' returns the workbook that holds it; p_Activate leaves the report in front.
    ''' </summary>
    Private Function Generate(ByVal p_Report As Galvator.DT.Reporting.OptimizationReport, ByVal p_Activate As Boolean, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As Microsoft.Office.Interop.Excel.Workbook
        Dim l_Model As OptModelInWorkbook = m_ModelWorkbook.InnerObject
        Dim l_Screen As Boolean = g_Context.ExcelApplication.ScreenUpdating
        ' A snapshot of the open workbooks taken before the report is made. Afterwards the
        ' report's workbook is found as the first open workbook not in this snapshot.
        Dim l_Before As New List(Of Microsoft.Office.Interop.Excel.Workbook)(g_Context.ExcelApplication.Workbooks.Cast(Of Microsoft.Office.Interop.Excel.Workbook)())
        ' With no p_Workbook the report goes to a new workbook. Otherwise it uses the
        ' ActiveWorkbook placement, with p_Workbook passed along.
        RISKOptimizer.GenerateReport(l_Model, p_Report, If(p_Workbook Is Nothing, Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook, Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook), p_Workbook)
        ' When a workbook was given, it is returned as is. Otherwise the result is the first
        ' workbook absent from the snapshot, or Nothing when none was opened. Example: {A, B}
        ' before and {A, B, C} after gives C.
        Dim l_Result As Microsoft.Office.Interop.Excel.Workbook = If(p_Workbook, g_Context.ExcelApplication.Workbooks.Cast(Of Microsoft.Office.Interop.Excel.Workbook)().FirstOrDefault(Function(w) Not l_Before.Contains(w)))
        ' Only activated when a workbook was found, so a Nothing result is returned without an
        ' error.
        If p_Activate AndAlso l_Result IsNot Nothing Then l_Result.Activate()
        Return l_Result
    End Function

    ''' <summary>The log of all trials (or of the progress steps only).</summary>
    Public Function GenerateLog(ByVal p_AllTrials As Boolean, Optional ByVal p_Activate As Boolean = True, Optional ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As Microsoft.Office.Interop.Excel.Workbook
        ' The check comes first, so a model with no run throws InvalidOperationException here
        ' instead of reaching GenerateReport.
        CheckCompletedRun()
        ' True picks the log of all trials and False the progress-steps log.
        Return Generate(If(p_AllTrials, Galvator.DT.Reporting.OptimizationReport.LogAllTrials, Galvator.DT.Reporting.OptimizationReport.LogProgressSteps), p_Activate, p_Workbook)
    End Function

    Public Function GenerateOptimizationSummary(Optional ByVal p_Activate As Boolean = True, Optional ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As Microsoft.Office.Interop.Excel.Workbook
        ' Checked before Generate, as in GenerateLog, so no report is attempted without a run.
        CheckCompletedRun()
        Return Generate(Galvator.DT.Reporting.OptimizationReport.Summary, p_Activate, p_Workbook)
    End Function

End Class
