Imports System.Runtime.InteropServices
Imports Galvator.Risk.Main

''' <summary>
''' The simulation part of the object model: its settings, a run, the results of the last run and
''' the analyses built on simulations.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskSimulation

    Private m_Settings As New RiskSimulationSettings
    Private m_Results As RiskSimResults

    Friend Sub New()
        m_Results = New RiskSimResults()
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

    ''' <summary>The simulation settings of the add-in (those of the active workbook).</summary>
    Public ReadOnly Property Settings() As RiskSimulationSettings
        Get
            Return m_Settings
        End Get
    End Property

    ''' <summary>The results of the last simulation.</summary>
    Public ReadOnly Property Results() As RiskSimResults
        Get
            Return m_Results
        End Get
    End Property

    ''' <summary>Runs a simulation with the current settings, as the ribbon's Start command does.</summary>
    Public Function Start() As RiskSimulationCompletionStatus
        Dim l_Status As SimulationCompletionStatus = g_Application.Simulation.Start()
        ' The add-in's NotStarted has no counterpart here: nothing ran, so there are no results.
        If l_Status = SimulationCompletionStatus.NotStarted Then Return RiskSimulationCompletionStatus.CanceledNoResults
        Return CType(l_Status, RiskSimulationCompletionStatus)
    End Function

    ''' <summary>A goal seek analysis, with the set-up stored in p_SourceWorkbook or the defaults.</summary>
    Public Function NewGoalSeekAnalysis(Optional ByVal p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As RiskGoalSeekAnalysis
        Return New RiskGoalSeekAnalysis(p_SourceWorkbook)
    End Function

    ''' <summary>An advanced sensitivity analysis, with the set-up stored in p_SourceWorkbook or the defaults.</summary>
    Public Function NewAdvSensitivityAnalysis(Optional ByVal p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As RiskAdvSensAnalysis
        Return New RiskAdvSensAnalysis(p_SourceWorkbook)
    End Function

    ''' <summary>A stress analysis, with the set-up stored in p_SourceWorkbook or the defaults.</summary>
    Public Function NewStressAnalysis(Optional ByVal p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As RiskStressAnalysis
        Return New RiskStressAnalysis(p_SourceWorkbook)
    End Function

End Class

''' <summary>
''' The results of the last simulation held by the add-in: its inputs and outputs, filters and the
''' seed and generator it ran with.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskSimResults

    Private m_Filters As RiskFilters
    Private m_Reports As New RiskReports

    Friend Sub New()
        m_Filters = New RiskFilters(Me)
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

    ''' <summary>The results, or an exception when no simulation has left any.</summary>
    Private ReadOnly Property InnerResults() As SimulationResults
        Get
            If Not Exist Then Throw New InvalidOperationException("No simulation results exist.")
            Return g_Context.SimulationResults
        End Get
    End Property

    ''' <summary>True when a simulation has left results.</summary>
    Public ReadOnly Property Exist() As Boolean
        Get
            Return g_Context.SimulationResults IsNot Nothing
        End Get
    End Property

    ''' <summary>Clears the results, as the add-in's Clear command does.</summary>
    Public Sub Clear()
        g_Application.Simulation.ClearResults()
        m_Filters = New RiskFilters(Me)
    End Sub

    Public ReadOnly Property Filters() As RiskFilters
        Get
            Return m_Filters
        End Get
    End Property

    ''' <summary>The reports on these results.</summary>
    Public ReadOnly Property Reports() As RiskReports
        Get
            Return m_Reports
        End Get
    End Property

    Public ReadOnly Property NumInputs() As Integer
        Get
            Return InnerResults.NumInputs
        End Get
    End Property

    Public ReadOnly Property NumOutputs() As Integer
        Get
            Return InnerResults.NumOutputs
        End Get
    End Property

    ''' <summary>The seed the given simulation (by BaseIndex) ran with.</summary>
    Public ReadOnly Property RandomNumberSeed(Optional ByVal p_Simulation As Integer = -1) As Integer
        Get
            Return InnerResults.Seed(SimIndex(p_Simulation))
        End Get
    End Property

    Public ReadOnly Property RandomNumberGenerator() As RiskRandomNumberGenerator
        Get
            Return CType(InnerResults.RandomGenerator, RiskRandomNumberGenerator)
        End Get
    End Property

    ''' <summary>An output by index (BaseIndex), name or cell.</summary>
    Public Function GetSimulatedOutput(ByVal p_Output As Object, Optional ByVal p_Simulation As Object = Nothing) As RiskSimulatedResult
        Return GetSimulatedResult(ResolveResultObject(p_Output, SimulatedResultReferenceType.SimulatedOutput, p_Simulation))
    End Function

    ''' <summary>An input by index (BaseIndex), name or cell.</summary>
    Public Function GetSimulatedInput(ByVal p_Input As Object, Optional ByVal p_Simulation As Object = Nothing) As RiskSimulatedResult
        Return GetSimulatedResult(ResolveResultObject(p_Input, SimulatedResultReferenceType.SimulatedInput, p_Simulation))
    End Function

    Friend Function GetSimulatedResult(ByVal p_Reference As SimulatedResultReference) As RiskSimulatedResult
        Return New RiskSimulatedResult(InnerResults.SimulationGUID, InnerResults.SimulatedResult(p_Reference))
    End Function

    ''' <summary>
    ''' The simulation index (0-based) of a caller's simulation number; omitted (or -1) is the
    ''' first simulation.
    ''' </summary>
    Private Function SimIndex(ByVal p_Simulation As Object) As Integer
        If p_Simulation Is Nothing OrElse CInt(p_Simulation) = -1 Then Return 0
        Dim l_Index As Integer = CInt(p_Simulation) - g_BaseIndex
        If l_Index < 0 OrElse l_Index >= InnerResults.NumSimulations Then Throw New ArgumentOutOfRangeException("Simulation")
        Return l_Index
    End Function

    ''' <summary>
    ''' Turns what a caller names a result by (a RiskSimulatedResult, an index by BaseIndex, a name
    ''' or a cell) into a reference. A type that is neither input nor output takes the kind the
    ''' object itself names.
    ''' </summary>
    Friend Function ResolveResultObject(ByVal p_Result As Object, ByVal p_Type As SimulatedResultReferenceType, ByVal p_Simulation As Object) As SimulatedResultReference
        Dim l_SimIndex As Integer = SimIndex(p_Simulation)
        Dim l_Type As SimulatedResultReferenceType = p_Type
        If l_Type <> SimulatedResultReferenceType.SimulatedInput AndAlso l_Type <> SimulatedResultReferenceType.SimulatedOutput Then
            l_Type = SimulatedResultReferenceType.Auto
        End If
        Dim l_Reference As SimulatedResultReference? = Nothing
        If TypeOf p_Result Is RiskSimulatedResult Then
            Dim l_Ref As SimulatedResultReference = DirectCast(p_Result, RiskSimulatedResult).SimResultReference
            l_Reference = New SimulatedResultReference(l_Ref.Type, l_Ref.ItemIndex, l_SimIndex)
        ElseIf TypeOf p_Result Is Microsoft.Office.Interop.Excel.Range Then
            l_Reference = InnerResults.SimulatedResultReferenceFromCell(DirectCast(p_Result, Microsoft.Office.Interop.Excel.Range), l_Type, l_SimIndex)
        ElseIf TypeOf p_Result Is String Then
            l_Reference = InnerResults.SimulatedResultReferenceFromName(CStr(p_Result), l_Type, l_SimIndex)
        ElseIf p_Result IsNot Nothing AndAlso IsNumeric(p_Result) AndAlso l_Type <> SimulatedResultReferenceType.Auto Then
            Dim l_Index As Integer = CInt(p_Result) - g_BaseIndex
            Dim l_Count As Integer = If(l_Type = SimulatedResultReferenceType.SimulatedOutput, NumOutputs, NumInputs)
            If l_Index < 0 OrElse l_Index >= l_Count Then Throw New ArgumentOutOfRangeException("Index")
            l_Reference = New SimulatedResultReference(l_Type, l_Index, l_SimIndex)
        End If
        If Not l_Reference.HasValue Then Throw New ArgumentException("The specified result does not exist in the simulation results.")
        Return l_Reference.Value
    End Function

#Region "Graphs"

    ''' <summary>The references of one result or several (an array of results, or a range of cells), in the given simulations (all of them when omitted).</summary>
    Private Function ResolveResults(ByVal p_Results As Object, ByVal p_Simulations As Object) As List(Of SimulatedResultReference)
        If p_Results Is Nothing Then Throw New ArgumentNullException("Results")
        Dim l_Items As New List(Of Object)
        If TypeOf p_Results Is Microsoft.Office.Interop.Excel.Range Then
            l_Items.AddRange(DirectCast(p_Results, Microsoft.Office.Interop.Excel.Range).Cells.Cast(Of Object)())
        ElseIf TypeOf p_Results Is Array Then
            l_Items.AddRange(DirectCast(p_Results, Array).Cast(Of Object)())
        Else
            l_Items.Add(p_Results)
        End If
        Dim l_Sims As IEnumerable(Of Object) = If(TypeOf p_Simulations Is Array, DirectCast(p_Simulations, Array).Cast(Of Object)(), {p_Simulations})
        Dim l_References As New List(Of SimulatedResultReference)
        For Each l_Item In l_Items
            For Each l_Sim In l_Sims
                l_References.Add(ResolveResultObject(l_Item, SimulatedResultReferenceType.Auto, l_Sim))
            Next
        Next
        Return l_References
    End Function

    ''' <summary>One distribution graph of the results, each in each of the given simulations.</summary>
    Public Function GraphDistribution(ByVal p_Results As Object, Optional ByVal p_Simulations As Object = Nothing, Optional ByVal p_ApplyUserPreferences As Boolean = False) As RiskGraph
        Return New RiskGraph(Graphs.SimResultDistributionGraph(g_Context, ResolveResults(p_Results, p_Simulations), p_ApplyUserPreferences OrElse g_ApplyUserPreferencesToXDK))
    End Function

    ''' <summary>The scatter graph of p_YResult against p_XResult in one simulation.</summary>
    Public Function GraphScatter(ByVal p_XResult As Object, ByVal p_YResult As Object, Optional ByVal p_Simulation As Object = Nothing) As RiskGraph
        Dim l_Source As New TwoDSimulatedResultReference(g_Context, ResolveResultObject(p_XResult, SimulatedResultReferenceType.Auto, p_Simulation), ResolveResultObject(p_YResult, SimulatedResultReferenceType.Auto, p_Simulation))
        Return New RiskGraph(Graphs.ScatterGraph(g_Context, l_Source, g_ApplyUserPreferencesToXDK))
    End Function

    Private Function OutputResult(ByVal p_Output As Object, ByVal p_Simulation As Object) As SimulatedResult
        Return g_Context.SimulationResults.SimulatedResult(ResolveResultObject(p_Output, SimulatedResultReferenceType.SimulatedOutput, p_Simulation))
    End Function

    Private Shared ReadOnly Property DefaultsMode() As GraphDefaultsMode
        Get
            Return If(g_ApplyUserPreferencesToXDK, GraphDefaultsMode.ApplyUserPreferences, GraphDefaultsMode.InternalFactoryDefaults)
        End Get
    End Property

    ''' <summary>The tornado graph of the inputs' effect on an output.</summary>
    Public Function GraphSensitivityTornado(ByVal p_Output As Object, Optional ByVal p_SensitivitySettings As RiskSensitivitySettings = Nothing, Optional ByVal p_Simulation As Object = Nothing) As RiskGraph
        Return New RiskGraph(Graphs.SensitivityTornadoGraph(OutputResult(p_Output, p_Simulation), DefaultsMode, SensitivityTornadoFormat.Automatic, p_SensitivitySettings?.InnerObject))
    End Function

    ''' <summary>The spider graph of the inputs' effect on an output.</summary>
    Public Function GraphSensitivitySpider(ByVal p_Output As Object, Optional ByVal p_SensitivitySettings As RiskSensitivitySettings = Nothing, Optional ByVal p_Simulation As Object = Nothing) As RiskGraph
        Return New RiskGraph(Graphs.SensitivitySpiderGraph(OutputResult(p_Output, p_Simulation), DefaultsMode, p_SensitivitySettings?.InnerObject))
    End Function

    Public Function GraphSummaryTrend(ByVal p_Results As Object, Optional ByVal p_Simulation As Object = Nothing, Optional ByVal p_ShowSimulationPath As Boolean = False) As RiskGraph
        Return New RiskGraph(Graphs.SummaryTrendGraph(g_Context, SimIndex(p_Simulation), ResolveResults(p_Results, p_Simulation), g_ApplyUserPreferencesToXDK, p_ShowSimulationPath))
    End Function

    Public Function GraphSummaryBoxPlot(ByVal p_Results As Object, Optional ByVal p_Simulation As Object = Nothing) As RiskGraph
        Return New RiskGraph(Graphs.SummaryBoxPlot(g_Context, SimIndex(p_Simulation), ResolveResults(p_Results, p_Simulation), g_ApplyUserPreferencesToXDK))
    End Function

    Public Function GraphSummaryLetterValue(ByVal p_Results As Object, Optional ByVal p_Simulation As Object = Nothing) As RiskGraph
        Return New RiskGraph(Graphs.SummaryLetterValue(g_Context, SimIndex(p_Simulation), ResolveResults(p_Results, p_Simulation), g_ApplyUserPreferencesToXDK))
    End Function

#End Region

End Class

