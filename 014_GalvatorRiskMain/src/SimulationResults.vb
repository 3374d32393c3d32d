Option Explicit On
Option Infer On
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.XLUtil

Imports C = Galvator.DT.Simulation.Excel
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Provides access to output information, statistics, frequency bins, etc. from a
''' Monte Carlo simulation run, and from overall statistic functions over the sequence of
''' iterations within a simulation or over a sequence of simulations.
''' </summary>
Public Class SimulationResults

#Region "Private constants and member variables"

    ''' <summary>Capacity of the cache of simulated results that is maintained by this class</summary>
    Private Const CACHE_MAX_CAPACITY As Integer = 64

    ''' <summary>
    ''' This value marks that no RISKOptimizer output index has been set, and it is the starting
    ''' value of m_RISKOptimizerOutputIndex.
    ''' </summary>
    Public Const RISKOPTIMIZER_OUTPUT_INDEX_MISSING As Integer = -1

    ''' <summary>Used to obtain localized strings from the Galvator.Risk.Main library resources</summary>
    Private m_StringServer As StringServer

    ''' <summary>Native simulation run results</summary>
    Private m_NativeResults As C.RunResults

    ''' <summary>Cache of results</summary>
    Private m_CachedResults As Dictionary(Of String, SimulatedResult)

    ''' <summary>Overall status of runs on which this summary results object is based</summary>
    Private m_RunStatus As ResultsRunStatus

    ''' <summary>If true, simulation ended before running the requested number of iterations</summary>
    Private m_PartialResults As Boolean = False

    ''' <summary>Cache of calculated property values</summary>
    Protected m_CachedData As New Dictionary(Of String, Object)()

#End Region

#Region "Construction, destruction, static operations"

    ''' <summary>
    ''' Constructor for the <see cref="SimulationResults"/> object.
    ''' </summary>
    ''' <param name="p_Context">
    ''' A reference to the application context object through which this instance fits into
    ''' the Galvator.Risk.Main reference-passing scheme.
    ''' </param>
    ''' <param name="p_NativeResults">Native results object on which this class is based</param>
    ''' <param name="p_RunStatus">Status of runs on which this analysis is based</param>
    ''' <param name="p_StoredFilters">Filters to transfer to these results, or Nothing to clear all filters</param>
    ''' <param name="p_IncludeSRAHiddenFunctions">
    ''' If true, Simulation Result Analysis functions that are marked hidden by RISKOptimizer
    ''' and RISKSim are included.
    ''' </param>
    Public Sub New(p_Context As RiskContext,
                   p_NativeResults As C.RunResults,
                   p_RunStatus As ResultsRunStatus,
                   Optional p_StoredFilters As StoredFilters = Nothing,
                   Optional p_IncludeSRAHiddenFunctions As Boolean = False)

        '### Open debug log indent level, log parameters.
        p_Context.DebugLog.WriteText("Creating Galvator.Risk.Main.SimulationResults object", True)
        Call LogConstructorParameters(p_Context, p_NativeResults, p_RunStatus,
                                      p_StoredFilters, p_IncludeSRAHiddenFunctions)

        '### Validate arguments.
        If p_Context Is Nothing Then Throw New ArgumentNullException("Context")
        If p_NativeResults Is Nothing Then Throw New ArgumentNullException("NativeResults")

        Me.m_Context = p_Context
        Me.m_NativeResults = p_NativeResults
        Me.m_RunStatus = p_RunStatus
        ' Results count as partial only while a run is in progress and no other application
        ' generated it. The non-short-circuit And evaluates both sides. RunComplete later
        ' overwrites this flag with the caller's value.
        m_PartialResults = (p_RunStatus = ResultsRunStatus.InProgress) And (p_NativeResults.GeneratingApp = Galvator.DT.Native.GalvatorApp.Unknown)

        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.SimulationResults, "SimulationResults")
        Me.m_CachedResults = New Dictionary(Of String, SimulatedResult)()

        '### Make sure internal workbook guids are up to date.
        Dtools.RiskUpdateWorkbookGuids(Dtools.Channel.Simulation)
        p_Context.DebugLog.WriteText("Workbook Guids Updated", False)

        '### Match up the @RISK Simulation Model Map with the discovered Excel objects.
        '### This must be recalculated everytime we enter a new simluation result.
        If p_RunStatus <> ResultsRunStatus.InProgress Then
            ' The model map is built here only for runs that are not in progress. For an
            ' in-progress run, RunComplete builds it once the run ends, and the cell
            ' conversions below use the map only outside a run.
            m_Context.KnownWorkbooks.SimModelMapSetup(p_NativeResults)
            p_Context.DebugLog.WriteText("ModelMap Setup Complete", False)
        End If

        '### Filters
        If p_RunStatus <> ResultsRunStatus.SavedData Then
            If (p_StoredFilters IsNot Nothing) Then
                Call p_StoredFilters.Transfer(Me)
            Else
                Call Me.ClearFilters
            End If
            p_Context.DebugLog.WriteText("Filters Handled", False)
        End If

        ' Whether iteration stepping is allowed is worked out on first read of
        ' IterationStepAllowed, not here.
        Me.m_IterationStepAllowed = IterationStepAllowedState.NotYetDetermined
        Me.m_IterationStepSelection = Nothing

        '### Creates non-SRA Statistic Functions Only Simulation Result Index Array.
        '### When SRA hidden simresult function is hidden.
        Me.m_IncludeHiddenSRAFunctions = p_IncludeSRAHiddenFunctions
        ' The visible-index array is filled only when hidden functions are excluded. Otherwise
        ' it stays Nothing, and every member that reads it first checks
        ' m_IncludeHiddenSRAFunctions or needs that array.
        If p_IncludeSRAHiddenFunctions = False Then
            Me.m_StatisticFuncsNonSRAIndices = m_NativeResults.GetStatisticFunctionsNonSraIndices
        End If

        '### Close debug log indent level.
        p_Context.DebugLog.WriteCloseIndent()

    End Sub

    ''' <summary>Log parameter values to the debug log if debugging is enabled</summary>
    Private Sub LogConstructorParameters(p_Context As RiskContext,
                                         p_NativeResults As C.RunResults,
                                         p_RunStatus As ResultsRunStatus,
                                         p_StoredFilters As StoredFilters,
                                         p_IncludeSRAHiddenFunctions As Boolean)
        If p_Context.DebugLog.Enabled Then
            p_Context.DebugLog.WriteText("p_NativeResults Is Nothing: " & (p_NativeResults Is Nothing), False)
            p_Context.DebugLog.WriteText("p_RunStatus: " & p_RunStatus.ToString(), False)
            p_Context.DebugLog.WriteText("p_StoredFilters Is Nothing: " & (p_StoredFilters Is Nothing), False)
            p_Context.DebugLog.WriteText("p_IncludeSRAHiddenFunctions: " & p_IncludeSRAHiddenFunctions, False)
        End If
    End Sub

    Public Property HasBeenSavedToExternalFile As Boolean = False


    ''' <summary>
    ''' Signals that the run is done.
    ''' </summary>
    ''' <param name="p_PartialResults">True if the results are partial due to a user abort</param>
    ''' <exception cref="InvalidOperationException">If a run was not actually in progress</exception>
    Public Sub RunComplete(p_PartialResults As Boolean)

        ' RunComplete may be called only once per in-progress results object. After it the
        ' status is RunCompleted and a second call throws.
        If m_RunStatus <> ResultsRunStatus.InProgress Then
            Throw New InvalidOperationException("A run was not in progress")
        End If
        Me.m_RunStatus = ResultsRunStatus.RunCompleted
        m_PartialResults = p_PartialResults
        ' This is the model-map setup the constructor skipped because the run was still in
        ' progress.
        m_Context.KnownWorkbooks.SimModelMapSetup(m_NativeResults)

        ' remember results-generating workbooks
        For Each l_RiskWorkbook As RiskWorkbook In m_Context.KnownWorkbooks
            If l_RiskWorkbook.HasSimulationResults Then
                m_Context.RecentlyRunWorkbooks.AddWorkbook(l_RiskWorkbook.Workbook)
            End If
        Next
        ' Persisting happens once, after every results-generating workbook has been added.
        m_Context.RecentlyRunWorkbooks.PersistToRegistry()

        ' What-if results exist only after RunComplete. Before that, WhatIfAnalysis returns
        ' Nothing.
        If IsWhatIfAnalysis Then
            m_WhatIfAnalysis = New WhatIfAnalysisResults(Me)
        End If

    End Sub

    ''' <summary>
    ''' A simulation has just completed within a multi-simulation run, and its results are about
    ''' to be queried; refresh the simulation result and clear any cached results objects
    ''' </summary>
    ''' <remarks>
    ''' This method is called iteratively over each simulation in a multi-simulation run.
    ''' </remarks>
    Public Sub RefreshForNewSimulationDuringOptimization()

        ' Because the calculations are complete for the selected simulation, it is time to create
        ' cache results for passing to RO.
        Call ClearCache()
        ' Cached wrappers belong to the simulation just left. They are dropped so the next
        ' lookup after the refresh builds new ones.
        m_NativeResults.Refresh()

    End Sub

    ''' <summary>
    ''' Clears the cached simulated results.
    ''' </summary>
    Public Sub ClearCache()
        Call m_CachedResults.Clear()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the RiskContext for which this result set is valid
    ''' </summary>
    ''' <value>Gets the context object to which this result set belongs</value>
    Public ReadOnly Property Context As RiskContext
        Get
            Return m_Context
        End Get
    End Property
    Private m_Context As RiskContext

    ''' <summary>
    ''' The native results on which this summary is being done.
    ''' </summary>
    Public ReadOnly Property NativeResults As C.RunResults
        Get
            Return Me.m_NativeResults
        End Get
    End Property

    ''' <summary>
    ''' Current run status
    ''' </summary>
    ''' <value>Status value, a combination of one or more ResultsRunStatus values</value>
    Public ReadOnly Property RunStatus As ResultsRunStatus
        Get
            Return Me.m_RunStatus
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the results request was for complete results, but the run was terminated
    ''' before reaching the requested iteration count.
    ''' </summary>
    Public ReadOnly Property PartialResults As Boolean
        Get
            Return m_PartialResults
        End Get
    End Property

    ''' <summary>
    ''' The GUID identifying the simulation
    ''' </summary>
    ''' <remarks>
    ''' The GUID is used as a reference by external applications wishing to query an
    ''' object on a specific simulation in a multi-simulation run
    ''' </remarks>
    Public ReadOnly Property SimulationGUID As String
        Get
            Return Me.m_NativeResults.SimulationGUID
        End Get
    End Property

    ''' <summary>
    ''' If true, at least one RiskLibrary property function was found among the in-progress
    ''' formulas for cells in the model.
    ''' </summary>
    ''' <value>True if the compiled model data includes one or more RiskLibrary property functions</value>
    Public ReadOnly Property RiskLibraryPropertyFunctionFound As Boolean
        Get
            Return m_NativeResults.HasRiskLibrary
        End Get
    End Property

    ''' <summary>
    ''' Random number generator's seed at start of simulation <paramref name="p_SimIndex"/>
    ''' </summary>
    ''' <param name="p_SimIndex">
    ''' Completed-simulation index for which the random number generator state is desired
    ''' </param>
    ''' <value>Integer RISKUniformGeneration seed value</value>
    Default Public ReadOnly Property Seed(p_SimIndex As Integer) As Integer
        Get
            ' As the default property, indexing the results object directly, as in results(i),
            ' returns the seed of simulation i.
            Return Galvator.DT.Core.RskLib.RSK5_GetSimulationSeed(m_Context.HVars, p_SimIndex)
        End Get
    End Property

    ''' <summary>
    ''' Random number generator class for both input and output values
    ''' </summary>
    ''' <value>One of the values of the RandomNumberGenerator enumeration</value>
    Public ReadOnly Property RandomGenerator As RandomNumberGenerator
        Get
            Return CType(Me.m_NativeResults.RunParameters.RngType, RandomNumberGenerator)
        End Get
    End Property

    ''' <summary>
    ''' Number of output result sets
    ''' </summary>
    ''' <value>Number of result sets</value>
    ''' <remarks>
    ''' Use this method to iterate over all of the output results.  Output results are
    ''' indexed consecutively by an index value whose first value is 0.
    ''' </remarks>
    Public ReadOnly Property NumOutputs As Integer
        Get
            ' Outputs are indexed from 0 to NumOutputs - 1.
            Return Me.m_NativeResults.Outputs.Length
        End Get
    End Property

    ''' <summary>
    ''' Number of input value result sets
    ''' </summary>
    ''' <value>Number of results of input values with saved samples</value>
    ''' <remarks>
    ''' <para>
    ''' Use this method to iterate over the input results for distributions whose RiskInput
    ''' functions included the optional third argument that causes their sample values to be
    ''' saved and converted to SimulatedInput objects for analysis.
    ''' </para>
    ''' <para>
    ''' Input results are  indexed by a generated index value whose first value is 0.
    ''' </para>
    ''' </remarks>
    Public ReadOnly Property NumInputsWithSavedSamples As Integer
        Get
            Return Me.m_NativeResults.NumInputsWithSavedSamples
        End Get
    End Property

    ''' <summary>
    ''' Total number of inputs
    ''' </summary>
    ''' <value>Number of inputs</value>
    Public ReadOnly Property NumInputs As Integer
        Get
            Return Me.m_NativeResults.Inputs.Length
        End Get
    End Property

    ''' <summary>
    ''' Checks the model's Risk functions against the licence after the model scan: RiskCompound
    ''' needs CompoundDist, RiskSplice needs SpliceDist and six sigma statistic functions need
    ''' SixSigma. Returns False, with one line per refused function in p_Message, when any is not
    ''' licensed (the run must then stop).
    ''' </summary>
    Public Function CheckIfFunctionsAreLicensed(ByRef p_Message As String) As Boolean
        p_Message = Nothing
        Dim l_Rules As New Dictionary(Of String, PackFeature) From {{"COMPOUND", PackFeature.CompoundDist}, {"SPLICE", PackFeature.SpliceDist}}
        Dim l_Refused As New List(Of String)
        For l_Index As Integer = 0 To Me.NumInputs - 1
            Dim l_Name As String = Me.SimulatedInputResult(l_Index, 0).FunctionName
            Dim l_Feature As PackFeature
            If l_Rules.TryGetValue(l_Name, l_Feature) AndAlso Not l_Refused.Contains("Risk" & l_Name) AndAlso
               Not m_Context.PackFeatureIsLicensed(l_Feature) Then
                l_Refused.Add("Risk" & l_Name)
            End If
        Next
        If Me.NumSixSigmaStatFunctions > 0 AndAlso Not m_Context.PackFeatureIsLicensed(PackFeature.SixSigma) Then
            l_Refused.Add("RiskSixSigma")
        End If
        If l_Refused.Count = 0 Then Return True
        p_Message = String.Join(vbCrLf, l_Refused.Select(Function(f) m_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_FunctionNotLicensed", f)))
        Return False
    End Function

    Private m_IncludeHiddenSRAFunctions As Boolean

    Private m_StatisticFuncsNonSRAIndices As Integer()

    ''' <summary>
    ''' Number of simulation result statistic functions
    ''' </summary>
    ''' <value>Number of statistic functions</value>
    Public ReadOnly Property NumSimResultStatFunctions As Integer
        Get

            ' don't include the hidden functions
            If Me.m_IncludeHiddenSRAFunctions = False Then
                Return Me.m_StatisticFuncsNonSRAIndices.Length
            End If

            ' include the hidden functions
            Return Me.m_NativeResults.StatisticFuncs.Length

        End Get
    End Property

    ''' <summary>
    ''' Number of Six Sigma statistic functions
    ''' </summary>
    ''' <value>Number of statistic functions</value>
    Public ReadOnly Property NumSixSigmaStatFunctions As Integer
        Get
            Return Me.m_NativeResults.SixSigmaFuncs.Length
        End Get
    End Property

    ''' <summary>
    ''' Number of simulations
    ''' </summary>
    ''' <value>The number selected in Simulation Settings.</value>
    Public ReadOnly Property NumSimulations As Integer
        Get
            Return m_NativeResults.RunParameters.NumSims
        End Get
    End Property

    ''' <summary>
    ''' Number of completed simulations.
    ''' </summary>
    ''' <value>The number of leading simulations that have iteration data.</value>
    Public ReadOnly Property NumCompletedSimulations As Integer
        Get
            Dim numCompleted As Integer = 0

            ' Only the leading run of simulations with data is counted, and counting stops at
            ' the first one without data. For example, iterations-with-data of {100, 100, 0,
            ' 100} gives 2, not 3.
            For i As Integer = 0 To m_NativeResults.Sims.Length - 1
                If m_NativeResults.Sims(i).NumItersWithData <= 0 Then
                    Exit For
                End If

                numCompleted += 1
            Next

            Return numCompleted
        End Get
    End Property

    ''' <summary>
    ''' Number of iterations in each simulation
    ''' </summary>
    Public ReadOnly Property NumIterations As Integer
        Get
            Return m_NativeResults.RunParameters.ItersPerSim
        End Get
    End Property

    ''' <summary>
    ''' Number of iterations completed in simulation p_SimulationIndex
    ''' </summary>
    ''' <param name="p_SimulationIndex">Index of the simulation for which the number of completed iterations is desired</param>
    ''' <returns>The number of iterations in simulation p_SimulationIndex for which
    ''' simulation data is available</returns>
    Public ReadOnly Property NumCompletedIterations(Optional p_SimulationIndex As Integer = 0) As Integer
        Get
            ' An index outside the simulation array throws.
            Return m_NativeResults.Sims(p_SimulationIndex).NumItersWithData
        End Get
    End Property

    ''' <summary>
    ''' Total time required for the run
    ''' </summary>
    ''' <value>
    ''' TimeSpan object used to track amount of time used
    ''' </value>
    Public ReadOnly Property RunTime As TimeSpan
        Get

            Dim Result As TimeSpan
            Dim StartTime As Long = m_NativeResults.RunStartTime
            Dim EndTime As Long = m_NativeResults.RunEndTime

            ' Start and end are UTC file times, counts of 100 ns ticks. An end not later than the
            ' start gives a zero run time, except the in-progress marker -1 after a start, which
            ' measures up to the current time. For example, an end 600,000,000 ticks after the
            ' start gives 60 seconds.
            If (EndTime <> -1 OrElse StartTime <= 0) AndAlso EndTime <= StartTime Then
                Result = TimeSpan.Zero
            Else
                Dim UseCurrentTime As Boolean = (EndTime = -1)
                Dim RunStart As New DateTime(StartTime)
                Dim RunEnd As DateTime = If(UseCurrentTime, New DateTime(DateTime.UtcNow.ToFileTimeUtc()), New DateTime(EndTime))
                Result = TimeSpan.FromTicks((RunEnd - RunStart).Ticks)
            End If

            Return Result
        End Get
    End Property

    ''' <summary>
    ''' The name of a simulation
    ''' </summary>
    ''' <param name="p_Index">Simulation for which name is desired</param>
    Public ReadOnly Property SimulationName(p_Index As Integer) As String
        Get
            Return Me.m_NativeResults.Sims(p_Index).Name
        End Get
    End Property

    ''' <summary>
    ''' Names of all simulations
    ''' </summary>
    ''' <param name="p_MaxCount">Includes names of at most p_MaxCount simulations if it's positive</param>
    Public ReadOnly Property SimulationNames(Optional p_MaxCount As Integer = -1) As String()
        Get
            Dim Count As Integer = Me.m_NativeResults.Sims.Length
            ' Only a positive p_MaxCount below the simulation count limits the result, and
            ' zero or negative returns all names. For example, with 5 simulations a maximum of
            ' 3 gives names 0 to 2 and a maximum of 10 gives all 5. With no simulations the
            ' array is empty.
            If p_MaxCount > 0 And p_MaxCount < Count Then
                Count = p_MaxCount
            End If
            Dim Result(Count - 1) As String
            For i As Integer = 0 To Count - 1
                Result(i) = Me.m_NativeResults.Sims(i).Name
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Checks to see if convergence testing was activated
    ''' Used to toggle the display of Convergence worksheet
    ''' </summary>
    ''' <value>True if convergence testing was enabled; otherwise, False</value>
    Public ReadOnly Property ConvergenceTestingEnabled() As Boolean
        Get
            Return Me.m_NativeResults.RunParameters.ConvergenceTestingEnabled
        End Get
    End Property

    ''' <summary>
    ''' If some outputs have Six Sigma Targets assigned
    ''' </summary>
    ''' <value>True if at least one output has a Six Sigma Analysis goal specified</value>
    Public ReadOnly Property HasSixSigmaResults() As Boolean
        Get
            ' The cache key is the name of the running accessor, so each property gets its own
            ' entry in m_CachedData. The loop runs on the first read only, and later reads
            ' return the stored value.
            Dim s_MethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            If Not Me.m_CachedData.ContainsKey(s_MethodName) Then
                Dim Result As Boolean = False
                For i As Integer = 0 To Me.m_NativeResults.Outputs.Length - 1
                    ' A NaN target means the output has no Six Sigma target.
                    If Not Double.IsNaN(Me.m_NativeResults.Outputs(i).SixSigmaParams.Target) Then
                        Result = True
                        Exit For
                    End If
                Next
                Me.m_CachedData.Add(s_MethodName, Result)
            End If
            Return CBool(Me.m_CachedData.Item(s_MethodName))
        End Get
    End Property

    ''' <summary>
    ''' If multi-workbook is enabled
    ''' </summary>
    ''' <value>True if model covers at least two workbooks; otherwise, False</value>
    Public ReadOnly Property IsMultiWorkbookEnabled As Boolean
        Get
            ' True only when the model spans two or more workbooks.
            Return Me.m_NativeResults.Workbooks.Length > 1
        End Get
    End Property

    ''' <summary>
    ''' If multi-worksheet is enabled
    ''' </summary>
    ''' <value>True if at least one workbook of the model has two or more worksheets; otherwise, False</value>
    Public ReadOnly Property IsMultiWorksheetEnabled As Boolean
        Get
            For iWb As Integer = 0 To m_NativeResults.Workbooks.Length - 1
                If m_NativeResults.Workbooks(iWb).Worksheets.Length > 1 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True if at least one input has the requested category name
    ''' </summary>
    ''' <param name="p_HeadingType">Specifies Category Heading to match against: Category</param>
    Public ReadOnly Property HasInputCategoryNames(p_HeadingType As HeadingType) As Boolean
        Get
            Dim s_MethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            ' The heading type is appended to the key so each heading type is cached on its
            ' own. For example, heading value 2 gives the accessor name followed by "_2".
            Dim s_MethodTypeName As String = s_MethodName & "_" & CInt(p_HeadingType)
            If Not Me.m_CachedData.ContainsKey(s_MethodTypeName) Then
                Dim Result As Boolean = False
                For i As Integer = 0 To Me.NumInputs - 1
                    ' Category names are read from the simulation-0 wrapper of each input.
                    ' Each lookup goes through the 64-entry result cache and can empty it.
                    If Not String.IsNullOrEmpty(Me.GetSimulatedResult(False, i, 0).InputCategoryName(p_HeadingType)) Then
                        Result = True
                        Exit For
                    End If
                Next
                Me.m_CachedData.Add(s_MethodTypeName, Result)
            End If
            Return CBool(Me.m_CachedData.Item(s_MethodTypeName))
        End Get
    End Property

    ''' <summary>
    ''' True if at least one output is within a specified header named category
    ''' </summary>
    ''' <param name="p_HeadingType">Specifies Output Heading to match against: Category or Milestone</param>
    Public ReadOnly Property HasOutputRangeNames(p_HeadingType As HeadingType) As Boolean
        Get
            Dim s_MethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim s_MethodTypeName As String = s_MethodName & "_" & CInt(p_HeadingType)
            If Not Me.m_CachedData.ContainsKey(s_MethodTypeName) Then
                Dim Result As Boolean = False
                For i As Integer = 0 To Me.NumOutputs - 1
                    ' Range names are read from the simulation-0 wrapper of each output,
                    ' through the same cache as above.
                    If Not String.IsNullOrEmpty(Me.GetSimulatedResult(True, i, 0).OutputRangeName(p_HeadingType)) Then
                        Result = True
                        Exit For
                    End If
                Next
                Me.m_CachedData.Add(s_MethodTypeName, Result)
            End If
            Return CBool(Me.m_CachedData.Item(s_MethodTypeName))
        End Get
    End Property

    Public ReadOnly Property IsOptimization As Boolean
        Get
            Return Me.m_NativeResults.GeneratingApp = Galvator.DT.Native.GalvatorApp.RISKOptimizer
        End Get
    End Property

    ''' <summary>
    ''' Tells how correlations should behave: Not set, Enabled, Disabled
    ''' </summary>
    ''' <value>One of the CorrelationEnabledState values</value>
    Public ReadOnly Property CorrelationEnabledState As CorrelationEnabledState
        Get
            Return CType(Me.m_NativeResults.RunParameters.CorrelationsEnabledState, CorrelationEnabledState)
        End Get
    End Property

    ''' <summary>
    ''' True if at least one saved input is part of a correlation
    ''' </summary>
    Public ReadOnly Property HasCorrelations As Boolean
        Get
            Dim s_MethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            If Not Me.m_CachedData.ContainsKey(s_MethodName) Then
                Dim Result As Boolean = False
                For i As Integer = 0 To Me.m_NativeResults.Inputs.Length - 1
                    ' An input with an empty or missing correlation id takes part in no
                    ' correlation.
                    If Not String.IsNullOrEmpty(Me.m_NativeResults.Inputs(i).CorrId) Then
                        Result = True
                        Exit For
                    End If
                Next
                Me.m_CachedData.Add(s_MethodName, Result)
            End If
            Return CBool(Me.m_CachedData.Item(s_MethodName))
        End Get
    End Property

    ''' <summary>
    ''' Number of correlations saved with inputs
    ''' </summary>
    Public ReadOnly Property CountCorrelations As Integer
        Get
            Dim s_MethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            If Not Me.m_CachedData.ContainsKey(s_MethodName) Then
                ' Inputs that share a correlation id form one correlation, so ids are counted
                ' once each. For example, ids "A", "A", "B" and "" give 2.
                Dim CorrelationIds As New List(Of String)()
                For i As Integer = 0 To Me.m_NativeResults.Inputs.Length - 1
                    Dim NativeInput As C.InputWithRunResults = Me.m_NativeResults.Inputs(i)
                    If Not String.IsNullOrEmpty(NativeInput.CorrId) Then
                        If Not CorrelationIds.Contains(NativeInput.CorrId) Then
                            CorrelationIds.Add(NativeInput.CorrId)
                        End If
                    End If
                Next
                Dim Count As Integer = CorrelationIds.Count
                Me.m_CachedData.Add(s_MethodName, Count)
            End If
            Return CInt(Me.m_CachedData.Item(s_MethodName))
        End Get
    End Property

    Public Function IsNonSraStatisticFunc(ByVal p_Index As Integer) As Boolean

        ' This needs m_StatisticFuncsNonSRAIndices, which the constructor builds only when
        ' hidden SRA functions are excluded.
        Return m_StatisticFuncsNonSRAIndices.Contains(p_Index)

    End Function

    Private m_RISKOptimizerOutputIndex As Integer = -1

    ''' <summary>
    ''' RISKOptimizer Output Index
    ''' </summary>
    Public Property RISKOptimizerOutputIndex As Integer
        Get
            Return m_RISKOptimizerOutputIndex
        End Get
        Set(p_Value As Integer)
            m_RISKOptimizerOutputIndex = p_Value
        End Set
    End Property

    ''' <summary>
    ''' True if at least one filter is active
    ''' </summary>
    Public ReadOnly Property HasActiveFilter As Boolean
        Get
            ' A filter counts as active only when at least one filter exists and filtering is
            ' enabled.
            Return (Me.m_NativeResults.Filters.Length > 0) And Me.m_NativeResults.Filters.Enabled
        End Get
    End Property

    ''' <summary>
    ''' Clears all filters
    ''' </summary>
    Public Sub ClearFilters()
        ' Use an empty list of filters to clear all saved filters
        Me.m_NativeResults.Filters.Store(New List(Of Galvator.DT.Simulation.Filter))
    End Sub

    ''' <summary>
    ''' Store the current filters in this simulation result context so that one or more currently-selected
    ''' filtered objects, along with their associated filtered views, can be popped up after the
    ''' results have been updated (scrapped and recreated).
    ''' </summary>
    ''' <returns>StoredFilters object used to re-establish filtering after run is complete, or Nothing if the results are contributing no filters</returns>
    Public Function StoreFilters() As StoredFilters

        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("SimulationResults.StoreFilters: Entering", True)
        End If

        ' With no filters, Nothing is returned. Passing Nothing to the constructor or to
        ' ApplyStoredFilters clears all filters.
        If Me.m_NativeResults.Filters.Length = 0 Then
            ' Short circuit return when there are no active filters
            Return Nothing
        End If

        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("StoreFilters: past line checking if m_NativeResults.Filters.Length = 0", False)
        End If

        Dim StoredFilters As New StoredFilters(Me)
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("StoreFilters, got StoredFilters object: " & (StoredFilters IsNot Nothing), False)
            m_Context.DebugLog.WriteCloseIndent()
        End If

        Return StoredFilters

    End Function

    ''' <summary>
    ''' Reapplies stored filters (if any) to corresponding objects in the current simulation
    ''' result set.
    ''' </summary>
    ''' <param name="p_StoredFilters">
    ''' Stored filters from prior results, or Nothing to clear all filters
    ''' </param>
    Public Sub ApplyStoredFilters(p_StoredFilters As StoredFilters)
        If p_StoredFilters IsNot Nothing Then
            Call p_StoredFilters.Transfer(Me)
        Else
            ' Use an empty list of filters to clear all saved filters
            Me.m_NativeResults.Filters.Store(New List(Of Galvator.DT.Simulation.Filter))
        End If
    End Sub

    ''' <summary>
    ''' Names of all categories for inputs
    ''' </summary>
    Public Function GetInputCategoryNames(p_HeadingType As HeadingType) As IEnumerable(Of String)
        ' Names are distinct, empty names are skipped, and they keep the order in which inputs
        ' first show them.
        Dim CategoryNames As New List(Of String)()
        For i As Integer = 0 To Me.NumInputs - 1
            Dim ObjectCategoryName As String = Me.GetSimulatedResult(False, i, 0).InputCategoryName(p_HeadingType)
            If Not String.IsNullOrEmpty(ObjectCategoryName) Then
                If Not CategoryNames.Contains(ObjectCategoryName) Then
                    CategoryNames.Add(ObjectCategoryName)
                End If
            End If
        Next
        Return CategoryNames
    End Function

    ''' <summary>
    ''' Names of all categories for outputs
    ''' </summary>
    Public Function GetOutputRangeNames(p_HeadingType As HeadingType) As IEnumerable(Of String)
        ' Names are distinct, empty names are skipped, and they keep the order in which
        ' outputs first show them.
        Dim CategoryNames As New List(Of String)()
        For i As Integer = 0 To Me.NumOutputs - 1
            Dim ObjectOutputRangeName As String = Me.GetSimulatedResult(True, i, 0).OutputRangeName(p_HeadingType)
            If Not String.IsNullOrEmpty(ObjectOutputRangeName) Then
                If Not CategoryNames.Contains(ObjectOutputRangeName) Then
                    CategoryNames.Add(ObjectOutputRangeName)
                End If
            End If
        Next
        Return CategoryNames
    End Function

    ''' <summary>
    ''' Cache key is a kind prefix, the item index and the simulation index. For example output
    ''' 3 of simulation 1 is "O3_1", input 3 is "I3_1" and cell-ref target 3 is "C3_1". The
    ''' prefix keeps the three kinds apart, since they share index values.
    ''' </summary>
    Private Function GetSimulatedResult(ByVal p_IsOutput As Nullable(Of Boolean),
                                        ByVal p_ItemIndex As Integer,
                                        ByVal p_SimIndex As Integer) As SimulatedResult

        '### Get the simulated output
        Dim key As String = String.Format(
                                           "{0}{1}_{2}",
                                           If(p_IsOutput.HasValue, If(p_IsOutput.Value, "O", "I"), "C"),
                                           p_ItemIndex, p_SimIndex)
        Dim wrapper As SimulatedResult = Nothing
        If (Me.m_CachedResults.TryGetValue(key, wrapper)) Then
            Return wrapper
        Else

            '### Create a new wrapper around the data item
            Dim NewWrapper As SimulatedResult
            If p_IsOutput.HasValue Then
                If p_IsOutput.Value Then
                    ' An out-of-range item index throws from the native array before anything
                    ' is added to the cache.
                    NewWrapper = New SimulatedOutput(Me, Me.m_NativeResults.Outputs(p_ItemIndex), p_SimIndex)
                Else
                    NewWrapper = New SimulatedInput(Me, Me.m_NativeResults.Inputs(p_ItemIndex), p_SimIndex)
                End If
            Else
                NewWrapper = New SimulatedCellRefTarget(Me, Me.m_NativeResults.CellRefFuncTargets(p_ItemIndex), p_SimIndex)
            End If

            ' *** Prevent the cache from growing too big
            If Me.m_CachedResults.Count >= CACHE_MAX_CAPACITY Then
                Me.m_CachedResults.Clear()
            End If

            '### Add the wrapper to the cache and return it
            Call Me.m_CachedResults.Add(key, NewWrapper)
            Return NewWrapper
        End If
    End Function

    ''' <summary>
    ''' Create a simulated result object from the specified simulation and input for a selected simulation
    ''' </summary>
    ''' <param name="p_IsOutput">When Nothing, the item identified by <paramref name="p_Index"/> is a simulated cell ref function target</param>
    ''' <param name="p_Index">Index For Input or Output</param>
    ''' <param name="p_SimIndex">Simulation index</param>
    ''' <returns>A reference to the simulation result object, either new or existing</returns>
    ''' <remarks>
    ''' Do not modify the SimulatedResult object that is returned by this method, because it is
    ''' the same object used on each successive call to this function with the same index, until
    ''' a different index value is provided (or the result is over-written in the full cache.)
    ''' </remarks>
    Public ReadOnly Property SimulatedResult(ByVal p_IsOutput As Nullable(Of Boolean),
                                             ByVal p_Index As Integer,
                                             Optional ByVal p_SimIndex As Integer = 0) As SimulatedResult
        Get
            Return GetSimulatedResult(p_IsOutput, p_Index, p_SimIndex)
        End Get
    End Property

    ''' <remarks>
    ''' Do not modify the object that is returned by this method, because it is the same object
    ''' used on each successive call to this function with the same index, until a different
    ''' index value is provided (or the result is over-written in the full cache.)
    ''' </remarks>
    Public ReadOnly Property SimulatedResult(p_Reference As SimulatedResultReference,
                                             Optional p_AlternateSimIndex As Integer = -1) As SimulatedResult
        Get

            ' A non-negative alternate index overrides the reference's own simulation index. A
            ' negative result, such as -1 for all simulations, is read as simulation 0.
            Dim SimIndex As Integer =
                If(p_AlternateSimIndex >= 0,
                    p_AlternateSimIndex,
                    p_Reference.SimIndex)
            If SimIndex < 0 Then
                SimIndex = 0
            End If

            If p_Reference.Type = SimulatedResultReferenceType.SimulatedCellRefFuncTarget Then
                Return Me.SimulatedResult(Nothing, p_Reference.ItemIndex, SimIndex)
            Else
                ' RISKOptimizer first-simulation references are looked up as outputs. Every
                ' type other than a cell-ref target or an output is looked up as an input.
                Return Me.SimulatedResult(CBool(
                        p_Reference.Type = SimulatedResultReferenceType.SimulatedOutput Or
                        p_Reference.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation), p_Reference.ItemIndex, SimIndex)
            End If

        End Get
    End Property

    ''' <remarks>
    ''' Do not modify the object that is returned by this method, because it is the same object
    ''' used on each successive call to this function with the same index, until a different
    ''' index value is provided (or the result is over-written in the full cache.)
    ''' </remarks>
    Public ReadOnly Property SimulatedInputResult(ByVal p_Index As Integer, Optional ByVal p_SimIndex As Integer = 0) As SimulatedInput
        Get
            Return CType(Me.GetSimulatedResult(False, p_Index, p_SimIndex), SimulatedInput)
        End Get
    End Property

    ''' <remarks>
    ''' Do not modify the object that is returned by this method, because it is the same object
    ''' used on each successive call to this function with the same index, until a different
    ''' index value is provided (or the result is over-written in the full cache.)
    ''' </remarks>
    Public ReadOnly Property SimulatedOutputResult(ByVal p_Index As Integer, Optional ByVal p_SimIndex As Integer = 0) As SimulatedOutput
        Get
            Return CType(Me.GetSimulatedResult(True, p_Index, p_SimIndex), SimulatedOutput)
        End Get
    End Property

    ''' <summary>
    ''' Creates a simulation result statistic function object for the specified simulation
    ''' </summary>
    Public ReadOnly Property SimResultStatFunction(ByVal p_Index As Integer, ByVal p_SimIndex As Integer) As SimulatedStatFunction
        Get
            ' p_Index counts visible functions only. When hidden functions are excluded it is
            ' mapped to the native index. For example, with visible indices {0, 2, 5}, p_Index
            ' 2 becomes native index 5, and that native index is what the new object receives.
            p_Index = If(Me.m_IncludeHiddenSRAFunctions, p_Index, Me.m_StatisticFuncsNonSRAIndices(p_Index))
            ' A new object is built on every call. Statistic functions do not go through the
            ' result cache.
            Return New SimulatedStatFunction(Me, StatFunctionCategory.SimResult, Me.m_NativeResults.StatisticFuncs(p_Index), p_Index, p_SimIndex)
        End Get
    End Property


    ''' <summary>
    ''' Creates a Six Sigma statistic function object for the specified simulation
    ''' </summary>
    Public ReadOnly Property SixSigmaStatFunction(ByVal p_Index As Integer, ByVal p_SimIndex As Integer) As SimulatedStatFunction
        Get
            Return New SimulatedStatFunction(Me, StatFunctionCategory.SixSigma, Me.m_NativeResults.SixSigmaFuncs(p_Index), p_Index, p_SimIndex)
        End Get
    End Property

#Region "SimulatedResultReference Construction"

    ''' <summary>
    ''' Create a simulated result reference from an Excel cell
    ''' </summary>
    ''' <param name="p_Cell">The Excel cell to convert to a SimulatedResultReference object</param>
    ''' <param name="p_ReferenceType">Type of the reference to be created</param>
    ''' <param name="p_SimIndex">Specifies a specific simulation, or all simulations</param>
    ''' <param name="p_MultiFunctionIndex">Index of the input function within the cell</param>
    ''' <param name="p_SkipModelMap">if true, skip the use of the model data map</param>
    ''' <value>A simulated result reference object
    ''' Returns nothing if no source can be found for the cell
    ''' </value>
    Public ReadOnly Property SimulatedResultReferenceFromCell(p_Cell As Excel.Range,
                                                              p_ReferenceType As SimulatedResultReferenceType,
                                                              Optional p_SimIndex As Integer = -1,
                                                              Optional p_MultiFunctionIndex As Integer = 0,
                                                              Optional p_SkipModelMap As Boolean = False) As SimulatedResultReference?
        Get
            Dim NativeCell As C.Cell = ConvertExcelCellToNativeCell(p_Cell, p_SkipModelMap)

            Return SimulatedResultReferenceFromCell(NativeCell, p_ReferenceType, p_SimIndex, p_MultiFunctionIndex)
        End Get
    End Property

    Public ReadOnly Property SimulatedResultReferenceFromCell(p_Cell As C.Cell,
                                                              p_ReferenceType As SimulatedResultReferenceType,
                                                              Optional p_SimIndex As Integer = -1,
                                                              Optional p_MultiFunctionIndex As Integer = 0) As SimulatedResultReference?
        Get
            If p_Cell Is Nothing Then Return Nothing
            ' Input index out of range?  return nothing
            If ((p_SimIndex < -1) OrElse (p_SimIndex >= Me.NumSimulations)) Then
                Return Nothing
            End If

            Select Case p_ReferenceType

                Case SimulatedResultReferenceType.Auto

                    ' Auto tries an output first, then an input with saved samples, then a
                    ' cell-ref function target with the same fully qualified address. Only the
                    ' cell's first output is used.
                    If p_Cell.Outputs.Length > 0 Then
                        Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, p_Cell.Outputs(0).Index, p_SimIndex)
                    End If

                    If p_Cell.Inputs.Length > 0 Then
                        ' p_MultiFunctionIndex must be below the cell's input count, or the
                        ' array access throws.
                        Dim NativeInput As C.Input = p_Cell.Inputs(p_MultiFunctionIndex)
                        ' Only inputs indexed below NumInputsWithSavedSamples get a reference.
                        ' A cell whose input has no saved samples falls through to the
                        ' cell-ref target search.
                        If NativeInput.Index < m_NativeResults.NumInputsWithSavedSamples Then
                            Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, NativeInput.Index, p_SimIndex)
                        End If
                    End If

                    For i As Integer = 0 To m_NativeResults.CellRefFuncTargets.Length - 1
                        Dim NativeCellRefFuncTarget As C.CellRefFuncTargetWithRunResults = m_NativeResults.CellRefFuncTargets(i)
                        If NativeCellRefFuncTarget.Cell.FullyQualifiedAddress = p_Cell.FullyQualifiedAddress Then
                            Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedCellRefFuncTarget, NativeCellRefFuncTarget.Index, p_SimIndex)
                        End If
                    Next

                    Return Nothing

                Case SimulatedResultReferenceType.SimulatedOutput, SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation

                    If p_Cell.Outputs.Length > 0 Then
                        Return New SimulatedResultReference(p_ReferenceType, p_Cell.Outputs(0).Index, p_SimIndex)
                    End If
                    Return Nothing

                Case SimulatedResultReferenceType.SimulatedInput, SimulatedResultReferenceType.TheoreticalInput
                    If p_Cell.Inputs.Length > 0 Then
                        Dim InputIndex As Integer = p_Cell.Inputs(p_MultiFunctionIndex).Index
                        ' Theoretical input references also need the input to have saved
                        ' samples.
                        If InputIndex < m_NativeResults.NumInputsWithSavedSamples Then
                            Return New SimulatedResultReference(p_ReferenceType, InputIndex, p_SimIndex)
                        End If
                    End If
                    Return Nothing

                Case SimulatedResultReferenceType.SimResultFunction
                    If p_Cell.CellRefFuncs.Length > 0 Then
                        For j As Integer = 0 To p_Cell.CellRefFuncs.Length - 1
                            Dim nativeStat = p_Cell.CellRefFuncs(j)
                            ' The first cell-ref function of the requested token type wins,
                            ' and later ones in the same cell are ignored.
                            If p_Cell.CellRefFuncs(j).TokenType = Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction Then
                                Return New SimulatedResultReference(
                                        SimulatedResultReferenceType.SimResultFunction,
                                        nativeStat.Index,
                                        p_SimIndex)
                            End If
                        Next
                    End If

                    Return Nothing

                Case SimulatedResultReferenceType.SixSigmaFunction
                    If p_Cell.CellRefFuncs.Length > 0 Then
                        For j As Integer = 0 To p_Cell.CellRefFuncs.Length - 1
                            Dim nativeStat = p_Cell.CellRefFuncs(j)
                            If p_Cell.CellRefFuncs(j).TokenType = Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction Then
                                Return New SimulatedResultReference(
                                        SimulatedResultReferenceType.SixSigmaFunction,
                                        nativeStat.Index,
                                        p_SimIndex)
                            End If
                        Next
                    End If

                    Return Nothing

                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Create a simulated input reference from its name
    ''' </summary>
    ''' <param name="p_Name">Name of the input or output</param>
    ''' <param name="p_ReferenceType">Type of the reference to be created</param>
    ''' <param name="p_SimIndex">Specifies a specific simulation, or all simulations</param>
    ''' <returns>
    ''' A simulated result reference object
    ''' Returns Nothing if no Simulated Result can be found
    ''' </returns>
    Public Function SimulatedResultReferenceFromName(
            ByVal p_Name As String,
            ByVal p_ReferenceType As SimulatedResultReferenceType,
            Optional ByVal p_SimIndex As Integer = -1) As SimulatedResultReference?
        Dim TypeRestriction As SampleDataType
        Select Case p_ReferenceType
            Case SimulatedResultReferenceType.Auto
                ' Casting -1 to SampleDataType asks for a data source of any type.
                TypeRestriction = CType(-1, SampleDataType)
            Case SimulatedResultReferenceType.SimulatedInput
                TypeRestriction = SampleDataType.Input
            Case SimulatedResultReferenceType.SimulatedOutput
                TypeRestriction = SampleDataType.Output
            Case SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation
                TypeRestriction = SampleDataType.Output
            Case Else
                ' Unlike the cell-based lookup, an unsupported reference type throws here and
                ' does not return Nothing.
                Throw New ArgumentOutOfRangeException("ReferenceType")
        End Select
        Dim S As SampleId = Me.m_NativeResults.IdentifyDataSource(p_Name, False, TypeRestriction)
        If S Is Nothing Then Return Nothing
        Select Case S.Type
            Case SampleDataType.Input
                Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, S.Index, p_SimIndex)
            Case SampleDataType.Output
                ' A RISKOptimizer request keeps its own reference type so the caller can tell
                ' it apart from a plain output.
                If p_ReferenceType = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation Then
                    Return New SimulatedResultReference(SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation, S.Index, p_SimIndex)
                End If
                Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, S.Index, p_SimIndex)
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Converts an Excel cell to the corresponding native-code cell object
    ''' </summary>
    ''' <param name="p_Cell">Excel cell to be converted to a native-code cell object</param>
    ''' <param name="p_SkipModelMap">If true, the model data map is not used</param>
    ''' <returns>Native-code cell object corresponding to the specified Excel cell, or
    ''' Nothing if no such translation is possible</returns>
    Friend Function ConvertExcelCellToNativeCell(p_Cell As Excel.Range, p_SkipModelMap As Boolean) As C.Cell
        ' The model map is used unless the caller skips it or a run is in progress. The
        ' fallback matches by workbook name, then worksheet name, then relative address.
        If Not p_SkipModelMap AndAlso m_RunStatus <> ResultsRunStatus.InProgress Then
            Return m_Context.KnownWorkbooks.SimModelMapExcelCellToNativeCell(m_NativeResults, p_Cell)
        Else
            Try
                Dim nativeWorkbook As Excel.Workbook = XLRange.ParentWorkbook(p_Cell)
                Dim nativeWorksheet As Excel.Worksheet = XLRange.ParentWorksheet(p_Cell)
                Dim workbookMatch As C.Workbook = m_NativeResults.Workbooks(nativeWorkbook.Name)
                Dim worksheetMatch As C.Worksheet = workbookMatch.Worksheets(nativeWorksheet.Name)

                For i As Integer = 0 To worksheetMatch.Cells.Length - 1
                    Dim item As C.Cell = worksheetMatch.Cells(i)
                    ' Address(False, False) gives the relative A1 form, such as "B7", which is
                    ' the form compared with the native cell address.
                    If item.Address = p_Cell.Address(False, False) Then
                        Return item
                    End If
                Next

                Return Nothing
            Catch ex As Exception
                ' Any failure in the name-based match, such as an unknown workbook or
                ' worksheet, gives Nothing.
                Return Nothing
            End Try
        End If
    End Function

    Friend Function ConvertNativeCellToExcelCell(p_Cell As C.Cell) As Excel.Range

        Try
            ' During a run the native fully qualified address is resolved directly against
            ' Excel. Outside a run the model map is used, and any failure gives Nothing.
            If m_RunStatus = ResultsRunStatus.InProgress Then
                Return XLRange.FromFullyQualifiedString(p_Cell.FullyQualifiedAddress, Me.Context.ExcelApplication)
            Else
                Return m_Context.KnownWorkbooks.SimModelMapNativeCellToExcelCell(p_Cell)
            End If

        Catch

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Get the text messages for a full cell reference to put in a result item's name.
    ''' </summary>
    ''' <param name="p_NativeCell">Native-code cell object to be converted to an Excel cell object</param>
    ''' <param name="p_Qualification">How the address is to be qualified with worksheet and workbook names</param>
    ''' <value>Excel cell specification string corresponding to the specified native cell specification</value>
    Friend ReadOnly Property NativeCellAddressDisplayText(ByVal p_NativeCell As C.Cell,
                                                          ByVal p_Qualification As ExcelCellAddressQualification) As String
        Get
            Try

                If p_NativeCell Is Nothing Then Throw New ArgumentNullException("NativeCell")
                Dim NativeCellRange As Excel.Range = Me.m_Context.KnownWorkbooks.SimModelMapNativeCellToExcelCell(p_NativeCell)

                ' AutoWorkbook must be resolved before AutoWorksheet. It becomes Workbook when
                ' the model spans several workbooks and otherwise falls through as
                ' AutoWorksheet.
                If (p_Qualification = ExcelCellAddressQualification.AutoWorkbook) Then
                    If IsMultiWorkbookEnabled Then
                        p_Qualification = ExcelCellAddressQualification.Workbook
                    Else
                        p_Qualification = ExcelCellAddressQualification.AutoWorksheet
                    End If
                End If

                If (p_Qualification = ExcelCellAddressQualification.AutoWorksheet) Then
                    ' This tests the worksheet count of the cell's own workbook, not of the
                    ' whole model.
                    If (p_NativeCell.ParentWorksheet.ParentWorkbook.Worksheets.Length > 1) Then
                        p_Qualification = ExcelCellAddressQualification.Worksheet
                    Else
                        p_Qualification = ExcelCellAddressQualification.Cell
                    End If
                End If

                Dim CellReference As String = Nothing
                Dim WorksheetName As String = Nothing
                Dim WorkbookName As String = Nothing

                ' No Excel cell was found for the native cell
                If NativeCellRange Is Nothing Then

                    ' When no Excel cell matches, the native address and names are used, so a
                    ' display text can still be built.
                    CellReference = p_NativeCell.Address

                    If (p_Qualification = ExcelCellAddressQualification.Worksheet) _
                        Or (p_Qualification = ExcelCellAddressQualification.Workbook) _
                        Or (p_Qualification = ExcelCellAddressQualification.OnlyWorksheet) Then
                        WorksheetName = p_NativeCell.ParentWorksheet.Name
                    End If

                    If (p_Qualification = ExcelCellAddressQualification.Workbook) _
                        Or (p_Qualification = ExcelCellAddressQualification.OnlyWorkbook) Then
                        WorkbookName = p_NativeCell.ParentWorksheet.ParentWorkbook.Name
                    End If

                Else

                    CellReference = NativeCellRange.Address(False, False)

                    If (p_Qualification = ExcelCellAddressQualification.Worksheet) _
                        Or (p_Qualification = ExcelCellAddressQualification.Workbook) _
                        Or (p_Qualification = ExcelCellAddressQualification.OnlyWorksheet) Then
                        WorksheetName = XLRange.ParentWorksheet(NativeCellRange).Name
                    End If

                    If (p_Qualification = ExcelCellAddressQualification.Workbook) _
                        Or (p_Qualification = ExcelCellAddressQualification.OnlyWorkbook) Then
                        WorkbookName = XLRange.ParentWorkbook(NativeCellRange).Name
                    End If

                End If

                Select Case p_Qualification
                    Case ExcelCellAddressQualification.Cell
                        Return CellReference
                    Case ExcelCellAddressQualification.Worksheet
                        ' The result is the worksheet name, quoted by the helper, followed by
                        ' "!" and the cell. For example, B7 on a sheet named Data shows as the
                        ' quoted Data, then "!B7".
                        Return String.Format("{1}!{0}", CellReference,
                                             StringUtil.SurroundInSingleQuotes _
                                                (WorksheetName, True))
                    Case ExcelCellAddressQualification.Workbook
                        ' Workbook and worksheet are joined as "[workbook]worksheet" and
                        ' quoted as one unit before the "!" and the cell, as in an Excel
                        ' external reference.
                        Return String.Format("{1}!{0}", CellReference,
                                             StringUtil.SurroundInSingleQuotes _
                                                (String.Format("[{1}]{0}", WorksheetName, WorkbookName), True))
                    Case ExcelCellAddressQualification.OnlyWorksheet
                        Return WorksheetName
                    Case ExcelCellAddressQualification.OnlyWorkbook
                        Return WorkbookName
                    Case Else
                        ' Qualification values not listed above give "X".
                        Return "X"
                End Select

            Catch ex As Exception ' not crucial
                ' Every failure, including a Nothing cell, ends here, so this property returns
                ' "#REF!" and never throws.
                Return "#REF!"
            End Try
        End Get
    End Property

#Region "WorkbookInstance"

    ''' <summary>
    ''' Indicates that the specified workbook is among the ones whose model data contributed
    ''' to these results
    ''' </summary>
    ''' <param name="p_ExcelWorkbook">Excel instance whose identity is to be tested</param>
    ''' <value>True if the workbook is known and has simulation results; otherwise, False</value>
    Public ReadOnly Property WorkbookHasResults(p_ExcelWorkbook As Excel.Workbook) As Boolean
        Get
            ' A workbook unknown to the context counts as having no results.
            Dim RiskWB As RiskWorkbook = m_Context.KnownWorkbooks.Item(p_ExcelWorkbook)
            If RiskWB Is Nothing Then Return False
            Return RiskWB.HasSimulationResults
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the open Excel instances of each workbook of the recorded results;
    ''' workbooks that can no longer be found are not included.
    ''' </summary>
    Public ReadOnly Property Workbooks() As IEnumerable(Of Excel.Workbook)
        Get
            ' Workbooks are matched by name in the running Excel instance. Closed ones are
            ' left out, so the list can be shorter than the model's workbook list.
            Dim Result As New List(Of Excel.Workbook)()

            For i As Integer = 0 To Me.m_NativeResults.Workbooks.Length - 1
                ' i-th workbook in NativeResults
                Dim nativeWorkbook As C.Workbook = Me.m_NativeResults.Workbooks(i)
                ' Search the i-th workbook by name in Excel
                Dim workbook As Excel.Workbook = XLWorkbook.FromName(Me.m_Context.ExcelApplication, nativeWorkbook.Name)
                ' Add the workbook to the list if it was found
                If workbook IsNot Nothing Then
                    Result.Add(workbook)
                End If
            Next

            Return Result

        End Get
    End Property

    ''' <summary>
    ''' Finds the first output whose Excel cell has the specified range among its dependents
    ''' </summary>
    ''' <param name="p_PrecedentRange">Range to look for among the dependents of each output cell</param>
    ''' <returns>The matching output, or Nothing if no output matches</returns>
    Public Function GetOutputByPrecendentRange(p_PrecedentRange As Excel.Range) As SimulatedOutput
        ' Outputs are scanned in index order for simulation 0, and the first output whose
        ' dependents include the range is returned.
        For i As Integer = 0 To Me.NumOutputs - 1
            Dim SimOutput As SimulatedOutput = Me.SimulatedOutputResult(i, 0)
            Dim Dependents As IEnumerable(Of Excel.Range) = XLRange.CellDependents(SimOutput.ExcelCell, True)
            If Dependents IsNot Nothing Then
                For Each Dependent As Excel.Range In Dependents
                    If XLRange.Equivalent(Dependent, p_PrecedentRange) Then
                        Return SimOutput
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

#End Region

#End Region

    Private m_IterationStepAllowed As IterationStepAllowedState
    Private m_IterationStepSelection As IterationStepSelection

    Public ReadOnly Property IterationStepAllowed As Boolean
        Get

            ' Stepping is never allowed during a run. This check comes before the stored state
            ' so the state is not settled while a run is in progress.
            If m_RunStatus = ResultsRunStatus.InProgress Then
                Return False
            End If

            If m_IterationStepAllowed = IterationStepAllowedState.NotYetDetermined Then

                ' Advanced analyses never allow stepping.
                If m_NativeResults.RunParameters.IsAdvancedAnalysis Then
                    m_IterationStepAllowed = IterationStepAllowedState.NotAllowed
                Else

                    Try
                        ' Make a detailed check of the current state of the model
                        Dim SelectedInput As String = Nothing
                        Dim FirstInput As String = Nothing
                        Dim [Error] As String = Nothing
                        ' Stepping is allowed only when no input identifier comes back in
                        ' SelectedInput. Any exception from the check disallows it. The result
                        ' is kept for the life of this object.
                        Dtools.MakeAllInputsIdentifiers(SelectedInput, FirstInput, [Error])
                        Context.DebugLog.WriteText("Dtools.MakeAllInputsIdentifiers completed.", False)
                        m_IterationStepAllowed =
                            If(String.IsNullOrEmpty(SelectedInput), IterationStepAllowedState.Allowed, IterationStepAllowedState.NotAllowed)
                    Catch
                        m_IterationStepAllowed = IterationStepAllowedState.NotAllowed
                    End Try

                End If
            End If

            Select Case m_IterationStepAllowed
                Case IterationStepAllowedState.Allowed
                    Return True
                Case IterationStepAllowedState.NotAllowed
                    Return False
            End Select

            ' Reached only for a stored state other than Allowed or NotAllowed.
            Throw New ArgumentOutOfRangeException(NameOf(IterationStepAllowed))

        End Get
    End Property

    Public Property IterationStepSelection As IterationStepSelection
        Get
            Return m_IterationStepSelection
        End Get
        Set(p_Value As IterationStepSelection)
            ' A selection can be set only when stepping is allowed. Otherwise the user sees a
            ' localized error message and the old selection stays.
            If Not IterationStepAllowed Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("Message_IterationStepError", Nothing, Nothing, Nothing))
            End If
            m_IterationStepSelection = p_Value
        End Set
    End Property

    Public ReadOnly Property IsWhatIfAnalysis As Boolean
        Get
            ' What-if analysis is identified by its sampling type alone.
            Return m_NativeResults.RunParameters.SamplingType = Galvator.DT.Native.SamplingType.WhatIf
        End Get
    End Property

    Private m_WhatIfAnalysis As WhatIfAnalysisResults

    Public ReadOnly Property WhatIfAnalysis As WhatIfAnalysisResults
        Get
            Return m_WhatIfAnalysis
        End Get
    End Property

    Public Property RISKOptimizerFirstSimulationDataSnapshot As Galvator.DT.Native.DataSnapshot = Nothing

    ''' <summary>
    ''' This is False unless set, and the error counts below then return -1.
    ''' </summary>
    Public Property ErrorScanningEnabled As Boolean

    Public ReadOnly Property NumInputsWithErrors(Optional p_SimulationIndex As Integer = -1) As Integer
        Get
            ' -1 means error scanning is off, which is different from a count of 0.
            If Not ErrorScanningEnabled Then
                Return -1
            End If

            ' All sims (0 to Sims.Length) / 1 sim (n to n)
            Dim first As Integer = If(p_SimulationIndex < 0, 0, p_SimulationIndex)
            ' All sims (Sims.Length - 1) / 1 sim (first)
            Dim last As Integer = If(p_SimulationIndex < 0, NumCompletedSimulations - 1, p_SimulationIndex)

            ' Num inputs with errors
            Dim l_NumInputsWithErrors As Integer = 0

            ' The result is the largest count in any single simulation, not a total. For
            ' example, 2 inputs with errors in simulation 0 and 3 in simulation 1 give 3.
            For iSim = first To last
                Dim simNumInputsWithErrors As Integer = 0
                For iInput = 0 To m_NativeResults.Sims(iSim).InputResultsList.Length - 1
                    ' An input counts once however many error values it has.
                    simNumInputsWithErrors += If(CType(m_NativeResults.Sims(iSim).InputResultsList(iInput), SampleSimResults).Statistics.NumErrorValues > 0, 1, 0)
                Next

                l_NumInputsWithErrors = System.Math.Max(l_NumInputsWithErrors, simNumInputsWithErrors)
            Next

            Return l_NumInputsWithErrors
        End Get
    End Property

    Public ReadOnly Property NumOutputsWithErrors(Optional p_SimulationIndex As Integer = -1) As Integer
        Get
            If Not ErrorScanningEnabled Then
                Return -1
            End If

            ' All sims (0 to Sims.Length) / 1 sim (n to n)
            Dim first As Integer = If(p_SimulationIndex < 0, 0, p_SimulationIndex)
            ' All sims (Sims.Length - 1) / 1 sim (first)
            Dim last As Integer = If(p_SimulationIndex < 0, NumCompletedSimulations - 1, p_SimulationIndex)

            ' Num outputs with errors
            Dim l_NumOutputsWithErrors As Integer = 0

            For iSim = first To last
                Dim simNumOutputsWithErrors As Integer = 0
                For iOutput = 0 To m_NativeResults.Sims(iSim).OutputResultsList.Length - 1
                    ' An output counts once however many error values it has. Across
                    ' simulations the largest count is kept.
                    simNumOutputsWithErrors += If(CType(m_NativeResults.Sims(iSim).OutputResultsList(iOutput), SampleSimResults).Statistics.NumErrorValues > 0, 1, 0)
                Next

                l_NumOutputsWithErrors = System.Math.Max(l_NumOutputsWithErrors, simNumOutputsWithErrors)
            Next

            Return l_NumOutputsWithErrors
        End Get
    End Property

    Public ReadOnly Property NumStatFunctionsWithErrors(Optional p_SimulationIndex As Integer = -1) As Integer
        Get
            If Not ErrorScanningEnabled Then
                Return -1
            End If

            ' All sims (0 to Sims.Length) / 1 sim (n to n)
            Dim first As Integer = If(p_SimulationIndex < 0, 0, p_SimulationIndex)
            ' All sims (Sims.Length - 1) / 1 sim (first)
            Dim last As Integer = If(p_SimulationIndex < 0, NumCompletedSimulations - 1, p_SimulationIndex)

            ' Num stat functions with errors
            Dim l_NumStatFunctionsWithErrors As Integer = 0

            For iSim = first To last
                Dim simNumStatFunctionsWithErrors As Integer = 0
                ' Visible SRA functions and Six Sigma functions are counted together per
                ' simulation, and the largest per-simulation count is returned.
                For iStatFunction = 0 To NumSimResultStatFunctions - 1
                    Dim simStatFunc As SimulatedStatFunction = SimResultStatFunction(iStatFunction, iSim)
                    simNumStatFunctionsWithErrors += If(simStatFunc.HasErrors, 1, 0)
                Next
                For iStatFunction = 0 To NumSixSigmaStatFunctions - 1
                    Dim simStatFunc As SimulatedStatFunction = SixSigmaStatFunction(iStatFunction, iSim)
                    simNumStatFunctionsWithErrors += If(simStatFunc.HasErrors, 1, 0)
                Next

                l_NumStatFunctionsWithErrors = System.Math.Max(l_NumStatFunctionsWithErrors, simNumStatFunctionsWithErrors)
            Next

            Return l_NumStatFunctionsWithErrors
        End Get
    End Property
End Class
