' Reads the arguments of a RiskResultsGraph worksheet formula and turns them into a graph built
' from simulation results. The constructor finds the RiskResultsGraph call in the parsed formula
' of the cell recorded at the given function index. It converts each positional argument into a
' read-only setting, falling back to defaults where an argument is absent. MakeGraph dispatches on
' GraphType to a private builder. Each builder asks GetSimResultList for simulated result
' references and passes them to a Graphs factory; distribution builders then apply delimiter and
' axis options. Exceptions raised while building are caught and returned as a graph carrying error
' text instead of propagating.
Imports Galvator
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.Graphing
Imports Microsoft.Office.Interop

Public Class RiskResultsGraphDefinition

    ''' <summary>
    ''' Fields are filled positionally from the formula's arguments, and any argument that is absent
    ''' or resolves to Nothing keeps its default. SimIndex starts as the smaller of the
    ''' completed-simulation count and the active simulation number, minus one to make it
    ''' zero-based. For example, 3 completed and active number 5 give min(3,5)-1 = 2. An active
    ''' number of 0 gives -1, which the sensitivity change-in-output and spider builders reject.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_RskLibFunctionIndex As Integer)
        Me._Context = p_Context
        Me._SimIndex = Math.Min(Me.Context.SimulationResults.NumCompletedSimulations, p_Context.SimulationSettings.StdRecalcActiveSimulationNumber) - 1

        ' DirectCast requires the native results to be ExcelModelData, otherwise an
        ' InvalidCastException is raised. The entry chosen by p_RskLibFunctionIndex supplies the
        ' target types and indices that GetSimResultList falls back to, and the cell holding the
        ' formula.
        With DirectCast(Me.Context.SimulationResults.NativeResults, ExcelModelData).RiskResultsGraphFuncs(p_RskLibFunctionIndex)
            Me._RskLibDataTypes = .TargetTypes
            Me._RskLibDataIndices = .TargetIndices
            Me._FunctionCell = XLRange.FromFullyQualifiedString(.Cell.FullyQualifiedAddress, p_Context.ExcelApplication)

            ' The parsed formula is disposed at End Using, so every argument's text must be read
            ' inside this block.
            Using l_ParsedFormula = .ParsedFormulaLocal
                Dim l_Function As ParsedExcelFormula.Function = Nothing
                ' A formula can contain several functions; the first whose name matches
                ' RiskResultsGraph, ignoring case, is used.
                For Each l_ThisFunction In l_ParsedFormula.Functions
                    If StrComp(l_ThisFunction.Name, "RiskResultsGraph", CompareMethod.Text) = 0 Then
                        l_Function = l_ThisFunction
                        Exit For
                    End If
                Next l_ThisFunction
                ' Without a RiskResultsGraph call, or with no arguments, construction fails with a
                ' bare Exception.
                If l_Function Is Nothing Then Throw New Exception

                Dim l_ArgumentCount As Integer = l_Function.Arguments.Length
                If l_ArgumentCount < 1 Then Throw New Exception
                ' Argument 0 is required and is interpreted as a range. Its Type and Source later
                ' decide how GetSimResultList builds references.
                Me._ResultsToGraph = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, Me.FunctionCell, l_Function.Arguments(0).Text, FlexibleValueAllowedType.Range)
                If l_ArgumentCount > 1 Then
                    ' Argument 1 is optional; if it does not resolve, DestinationRange keeps its
                    ' Nothing initializer.
                    Dim l_DestinationFV As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, Me.FunctionCell, l_Function.Arguments(1).Text, FlexibleValueAllowedType.Range)
                    If l_DestinationFV IsNot Nothing Then Me._DestinationRange = l_DestinationFV.ValueAsRange
                End If
                If l_ArgumentCount > 2 Then
                    ' Argument 2 is resolved to a static number and cast straight to
                    ' RiskResultGraphType. A number outside the enumeration is not caught here;
                    ' MakeGraph's Case Else turns it into an error graph. Argument index 3 is not
                    ' read, so ExcelFormat keeps its False initializer.
                    Dim l_GraphTypeFV As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(2).Text, FlexibleValueAllowedType.StaticNumber)
                    If l_GraphTypeFV IsNot Nothing Then Me._GraphType = CType(l_GraphTypeFV.ValueAsInteger, RiskResultGraphType)
                End If

                ' Delimiters default to the user's graphing preferences. An explicit argument is
                ' given as a percentage and divided by 100, so 5 becomes 0.05.
                Me._LeftDelimiter = Me.Context.Preferences.Graphing.DistLeftDelimiter
                If l_ArgumentCount > 4 Then
                    Dim l_LeftDelimFV As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(4).Text, FlexibleValueAllowedType.StaticNumber)
                    If l_LeftDelimFV IsNot Nothing Then Me._LeftDelimiter = l_LeftDelimFV.ValueAsDouble / 100.0
                End If

                Me._RightDelimiter = Me.Context.Preferences.Graphing.DistRightDelimiter
                If l_ArgumentCount > 5 Then
                    Dim l_RightDelimFV As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(5).Text, FlexibleValueAllowedType.StaticNumber)
                    If l_RightDelimFV IsNot Nothing Then Me._RightDelimiter = l_RightDelimFV.ValueAsDouble / 100.0
                End If

                ' XMin and XMax stay NaN unless supplied, and NaN tells
                ' ApplyDelimiterAndScalingOptionsToDistributionGraph to leave that axis bound
                ' alone.
                If l_ArgumentCount > 6 Then
                    Dim l_XMinFV As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(6).Text, FlexibleValueAllowedType.StaticNumber)
                    If l_XMinFV IsNot Nothing Then Me._XMin = l_XMinFV.ValueAsDouble
                End If
                If l_ArgumentCount > 7 Then
                    Dim l_XMaxFV As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(7).Text, FlexibleValueAllowedType.StaticNumber)
                    If l_XMaxFV IsNot Nothing Then Me._XMax = l_XMaxFV.ValueAsDouble
                End If
                If l_ArgumentCount > 8 Then
                    ' XScale stays 0 unless supplied, and 0 means the axis scale factor is not
                    ' overridden.
                    Dim l_XScale As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(8).Text, FlexibleValueAllowedType.StaticNumber)
                    If l_XScale IsNot Nothing Then Me._XScale = l_XScale.ValueAsInteger
                End If
                If l_ArgumentCount > 9 Then
                    Dim l_TitleFV As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(9).Text, FlexibleValueAllowedType.StaticText)
                    If l_TitleFV IsNot Nothing Then Me._Title = l_TitleFV.ValueAsText
                End If
                If l_ArgumentCount > 10 Then
                    ' Argument 10 is a one-based simulation number that replaces the computed
                    ' default, so 1 becomes index 0 and 0 becomes -1.
                    Dim l_SimIndexFV As FlexibleValue = FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(Me.Context, Me.FunctionCell, l_Function.Arguments(10).Text, FlexibleValueAllowedType.StaticNumber)
                    If l_SimIndexFV IsNot Nothing Then Me._SimIndex = l_SimIndexFV.ValueAsInteger - 1
                End If
            End Using
        End With
    End Sub

    Public ReadOnly Property Context As RiskContext

    Public ReadOnly Property FunctionCell As Microsoft.Office.Interop.Excel.Range

    Public ReadOnly Property RskLibDataTypes As IEnumerable(Of SampleDataType)

    Public ReadOnly Property RskLibDataIndices As IEnumerable(Of Integer)

    Public ReadOnly Property ResultsToGraph As FlexibleValue

    ''' <summary>
    ''' These initializers run before the constructor body, so they are the values used whenever an
    ''' optional argument is absent.
    ''' </summary>
    Public ReadOnly Property DestinationRange As Microsoft.Office.Interop.Excel.Range = Nothing
    Public ReadOnly Property GraphType As RiskResultGraphType = RiskResultGraphType.Histogram
    Public ReadOnly Property ExcelFormat As Boolean = False
    Public ReadOnly Property LeftDelimiter As Double = Double.NaN
    Public ReadOnly Property RightDelimiter As Double = Double.NaN
    Public ReadOnly Property XMin As Double = Double.NaN
    Public ReadOnly Property XMax As Double = Double.NaN
    Public ReadOnly Property XScale As Integer = 0
    Public ReadOnly Property Title As String = Nothing
    Public ReadOnly Property SimIndex As Integer = 0

    ''' <summary>
    ''' Several graph types share a builder with identical parameters; for example, Histogram and
    ''' RelativeFrequency both produce a relative-frequency distribution without overlay. The caller
    ''' always receives a Graph, because every failure path ends with an error-bearing graph instead
    ''' of an exception.
    ''' </summary>
    Public Function MakeGraph() As Graph
        Dim l_Graph As Graph = Nothing
        Try
            Select Case Me.GraphType
                Case RiskResultGraphType.Histogram
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, False)
                Case RiskResultGraphType.HistogramWithTheoOverlay
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, True)
                Case RiskResultGraphType.CumAscending
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.CumulativeAscending, False)
                Case RiskResultGraphType.HistogramWithCumAscOverlay
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, False, DistributionSecondaryAxisDisplay.CumulativeAscending)
                Case RiskResultGraphType.CumDescending
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.CumulativeDescending, False, DistributionSecondaryAxisDisplay.None)
                Case RiskResultGraphType.HistogramWithCumDesOverlay
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, False, DistributionSecondaryAxisDisplay.CumulativeDescending)
                Case RiskResultGraphType.RelativeFrequency
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, False)
                Case RiskResultGraphType.RelativeFrequencyWithTheoOverlay
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, True)
                Case RiskResultGraphType.RelativeFrequencyWithCumAscendingOverlay
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, False, DistributionSecondaryAxisDisplay.CumulativeAscending)
                Case RiskResultGraphType.RelativeFrequencyWithCumDescendingOverlay
                    l_Graph = Me.MakeGraph_SimResultDistribution(DistributionDisplayFormat.RelativeFrequency, False, DistributionSecondaryAxisDisplay.CumulativeDescending)

                Case RiskResultGraphType.TornadoRegression
                    l_Graph = Me.MakeGraph_SensitivityTornado(SensitivityTornadoFormat.RegressionCoefficients)
                Case RiskResultGraphType.TornadoCorrelationCoefficients
                    l_Graph = Me.MakeGraph_SensitivityTornado(SensitivityTornadoFormat.CorrelationCoefficients)
                Case RiskResultGraphType.TornadoMappedRegression
                    l_Graph = Me.MakeGraph_SensitivityTornado(SensitivityTornadoFormat.RegressionMappedValues)
                Case RiskResultGraphType.TornadoChangeInOutput
                    l_Graph = Me.MakeGraph_SensitivityTornado(SensitivityTornadoFormat.ChangeInOutputStatistic)
                Case RiskResultGraphType.TornadoContributionToVariance
                    l_Graph = Me.MakeGraph_SensitivityTornado(SensitivityTornadoFormat.ContributionToVariance)
                Case RiskResultGraphType.SensitivitySpider
                    l_Graph = Me.MakeGraph_SensitivitySpider()

                Case RiskResultGraphType.TheoreticalDistribution
                    l_Graph = Me.MakeGraph_TheoreticalDistribution
                Case RiskResultGraphType.Scatter
                    l_Graph = Me.MakeGraph_Scatter

                Case RiskResultGraphType.SummaryTrend
                    l_Graph = Me.MakeGraph_SummaryTrend()
                Case RiskResultGraphType.SummaryBoxPlot
                    l_Graph = Me.MakeGraph_SummaryBoxPlot()
                Case RiskResultGraphType.SummaryLetterValue
                    l_Graph = Me.MakeGraph_SummaryLetterValue
                Case Else
                    Throw New ArgumentOutOfRangeException("GraphType")
            End Select

            ' A formula title replaces whatever main title the builder produced; a Nothing title
            ' leaves the builder's title in place.
            If Me.Title IsNot Nothing Then l_Graph.Title.MainText = Me.Title
            ' Error text set by the factory itself is wrapped in the same build-error template
            ' used for caught exceptions, so both reach the user in one form.
            If Not String.IsNullOrEmpty(l_Graph.CustomErrorText) Then l_Graph.CustomErrorText = Me.Context.CommonString(CommonString.Error_GraphBuildError_P, l_Graph.CustomErrorText, Nothing, Nothing)
        Catch ex As Exception
            ' If the builder threw before returning, an empty DistributionGraph is created only to
            ' carry the error message.
            If l_Graph Is Nothing Then l_Graph = New DistributionGraph(GraphUsage.Normal, Nothing, Me.Context)
            l_Graph.CustomErrorText = Me.Context.CommonString(CommonString.Error_GraphBuildError_P, ex.Message, Nothing, Nothing)
        End Try
        Return l_Graph
    End Function

    ''' <summary>
    ''' Up to 10 references are graphed. When the overlay flag is set and the first reference is a
    ''' simulated input, GetSimResultList inserts its theoretical counterpart at position 1.
    ''' </summary>
    Private Function MakeGraph_SimResultDistribution(p_DistributionDisplayFormat As DistributionDisplayFormat, p_IncludeTheoreticalOverlay As Boolean, Optional p_SecondaryAxis As DistributionSecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None) As DistributionGraph
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(10, p_IncludeTheoreticalOverlay)
        If l_List.Count = 0 Then Throw New PalDisplayableException("Distribution Graph")

        Dim l_Graph As DistributionGraph = Graphs.SimResultDistributionGraph(Me.Context, l_List, True)
        l_Graph.DistributionDisplayFormat = p_DistributionDisplayFormat
        l_Graph.SecondaryAxisDisplay = p_SecondaryAxis

        Me.ApplyDelimiterAndScalingOptionsToDistributionGraph(l_Graph)
        Return l_Graph
    End Function

    Private Function MakeGraph_TheoreticalDistribution() As DistributionGraph
        ' Only leading simulated inputs qualify. Each one is rebuilt as a TheoreticalInput with
        ' the same item and simulation index, so the graph shows the defined distributions rather
        ' than sampled data.
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(10, p_InputsOnly:=True)
        If l_List.Count = 0 Then Throw New PalDisplayableException("Distribution Graph")

        Dim l_List_Theo As New List(Of SimulatedResultReference)
        For Each l_SimRef In l_List
            Dim l_NewRef As New SimulatedResultReference(SimulatedResultReferenceType.TheoreticalInput,
                                                         l_SimRef.ItemIndex, l_SimRef.SimIndex)
            l_List_Theo.Add(l_NewRef)
        Next
        Dim l_Graph As DistributionGraph = Graphs.SimResultDistributionGraph(Me.Context, l_List_Theo, True)
        Me.ApplyDelimiterAndScalingOptionsToDistributionGraph(l_Graph)
        Return l_Graph
    End Function

    Private Function MakeGraph_SensitivityTornado(p_TornadoFormat As SensitivityTornadoFormat) As TornadoMultiGraph
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(10, p_OutputsOnly:=True)
        If l_List.Count = 0 Then Throw New PalDisplayableException("Sensitivity Graph")
        ' The change-in-output format needs a concrete simulation, so a SimIndex of -1 is refused.
        If p_TornadoFormat = SensitivityTornadoFormat.ChangeInOutputStatistic And Me.SimIndex = -1 Then Throw New PalDisplayableException("Sensitivity Graph")
        ' Sensitivity settings start from the context and only the calculation method is
        ' overridden by the tornado format chosen in MakeGraph.
        Dim l_Settings As New SensitivitySettings(Me.Context, False)
        l_Settings.CalculationMethod = p_TornadoFormat

        Return Graphs.SensitivityTornadoGraph(Me.Context, l_List, True, l_Settings)
    End Function

    Private Function MakeGraph_SensitivitySpider() As LineGraph
        ' Only one output is requested because the spider graph is built from the first reference
        ' alone.
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(1, p_OutputsOnly:=True)
        If l_List.Count = 0 Then Throw New PalDisplayableException("Sensitivity Graph")
        If Me.SimIndex = -1 Then Throw New PalDisplayableException("Sensitivity Graph")
        Return Graphs.SensitivitySpiderGraph(Me.Context.SimulationResults.SimulatedResult(l_List(0), -1), GraphDefaultsMode.ApplyUserPreferences, Nothing)
    End Function

    Private Function MakeGraph_Scatter() As ScatterGraph
        ' Up to 11 references are fetched. The first is paired with each later one, so 11
        ' references yield at most 10 pairs, and fewer than 2 leaves nothing to plot.
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(11)
        If l_List.Count < 2 Then Throw New PalDisplayableException("Scatter Plot")
        Dim l_XSimRef As SimulatedResultReference = l_List(0)
        Dim l_2DList As New List(Of TwoDSimulatedResultReference)
        For l_Loopvar As Integer = 1 To l_List.Count - 1
            Dim l_NewSimRef As New TwoDSimulatedResultReference(Me.Context, l_List(l_Loopvar), l_XSimRef)
            l_2DList.Add(l_NewSimRef)
        Next
        Return Graphs.ScatterGraph(Me.Context, l_2DList, True)
    End Function

    Private Function MakeGraph_SummaryTrend() As SummaryTrendGraph
        ' The summary builders accept up to 500 references and pass SimIndex through to the Graphs
        ' factory.
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(500)
        If l_List.Count = 0 Then Throw New PalDisplayableException("Smmary Graph")
        Return Graphs.SummaryTrendGraph(Me.Context, Me.SimIndex, l_List, True, True)
    End Function

    Private Function MakeGraph_SummaryBoxPlot() As SummaryBoxWhiskerGraph
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(500)
        If l_List.Count = 0 Then Throw New PalDisplayableException("Smmary Graph")
        Return Graphs.SummaryBoxPlot(Me.Context, Me.SimIndex, l_List, True)
    End Function

    Private Function MakeGraph_SummaryLetterValue() As SummaryLetterValueGraph
        Dim l_List As List(Of SimulatedResultReference) = Me.GetSimResultList(500)
        If l_List.Count = 0 Then Throw New PalDisplayableException("Smmary Graph")


        Return Graphs.SummaryLetterValue(Me.Context, Me.SimIndex, l_List, True)
    End Function


    ''' <summary>
    ''' An array result, or a single-cell range, yields one reference built from the first target
    ''' type and index recorded for the function. A multi-cell range is walked cell by cell; cells
    ''' that resolve to no reference are skipped, and the walk stops once p_MaximumSize references
    ''' are collected. Any other source leaves the list empty, which raises "Not enough data".
    ''' </summary>
    Private Function GetSimResultList(p_MaximumSize As Integer, Optional p_IncludePrimaryTheoReferenceIfAppropriate As Boolean = False, Optional p_OutputsOnly As Boolean = False, Optional p_InputsOnly As Boolean = False) As List(Of SimulatedResultReference)
        Dim l_List As New List(Of SimulatedResultReference)
        If Me.ResultsToGraph.Type = BasicValueType.Array Then
            Dim l_SimRef As SimulatedResultReference = Me.GetSimulatedResultReference(Me.RskLibDataTypes.First, Me.RskLibDataIndices.First)
            l_List.Add(l_SimRef)
        ElseIf Me.ResultsToGraph.Source = FlexibleValueSource.Range Then
            Dim l_Address As Microsoft.Office.Interop.Excel.Range = Me.ResultsToGraph.ValueAsRange
            If Not XLRange.ContainsMultipleCells(l_Address) Then
                Dim l_SimRef As SimulatedResultReference = Me.GetSimulatedResultReference(Me.RskLibDataTypes.First, Me.RskLibDataIndices.First)
                l_List.Add(l_SimRef)
            Else
                For Each l_Cell As Microsoft.Office.Interop.Excel.Range In l_Address
                    ' Each cell is resolved against the current SimIndex with automatic type
                    ' detection.
                    Dim l_SimRef As SimulatedResultReference? = Me.Context.SimulationResults.SimulatedResultReferenceFromCell(l_Cell, SimulatedResultReferenceType.Auto, Me.SimIndex, 0, True)
                    If l_SimRef.HasValue Then l_List.Add(l_SimRef.Value)
                    If l_List.Count >= p_MaximumSize Then Exit For
                Next
            End If
        End If
        If l_List.Count = 0 Then Throw New PalDisplayableException("Not enough data")

        ' The theoretical reference is inserted only while there is room under the maximum, so a
        ' list already at its limit gets no overlay.
        If p_IncludePrimaryTheoReferenceIfAppropriate AndAlso l_List.Count < p_MaximumSize Then
            If l_List(0).Type = SimulatedResultReferenceType.SimulatedInput Then
                Dim l_SimRefTheo As New SimulatedResultReference(SimulatedResultReferenceType.TheoreticalInput, l_List(0).ItemIndex, l_List(0).SimIndex)
                l_List.Insert(1, l_SimRefTheo)
            End If
        End If
        ' TakeWhile keeps only the leading run of matching types rather than filtering the whole
        ' list. For example, [Output, Input, Output] becomes just [Output], and a list whose first
        ' entry does not match becomes empty, which the callers reject.
        If p_OutputsOnly Then
            l_List = l_List.TakeWhile(Function(x) x.Type = SimulatedResultReferenceType.SimulatedOutput).ToList
        End If
        If p_InputsOnly Then
            l_List = l_List.TakeWhile(Function(x) x.Type = SimulatedResultReferenceType.SimulatedInput).ToList
        End If

        Return l_List
    End Function

    ''' <summary>
    ''' Input and output targets map directly to references at the current SimIndex. A
    ''' CellRefFuncTarget first tries to resolve its cell to an existing reference and falls back to
    ''' a dedicated CellRefFuncTarget reference. Any other data type throws.
    ''' </summary>
    Private Function GetSimulatedResultReference(p_DataType As SampleDataType, p_DataIndex As Integer) As SimulatedResultReference
        Select Case p_DataType
            Case SampleDataType.Input
                Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, p_DataIndex, Me.SimIndex)
            Case SampleDataType.Output
                Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, p_DataIndex, Me.SimIndex)
            Case SampleDataType.CellRefFuncTarget
                With Me.Context.SimulationResults.NativeResults.CellRefFuncTargets(p_DataIndex)
                    Dim l_SimRef As SimulatedResultReference? = Me.Context.SimulationResults.SimulatedResultReferenceFromCell(.Cell, SimulatedResultReferenceType.Auto, Me.SimIndex, 0)
                    If l_SimRef.HasValue Then Return l_SimRef.Value
                    Return New SimulatedResultReference(SimulatedResultReferenceType.SimulatedCellRefFuncTarget, p_DataIndex, Me.SimIndex)
                End With
            Case Else
                Throw New Exception
        End Select
    End Function


    Private Sub ApplyDelimiterAndScalingOptionsToDistributionGraph(p_Graph As DistributionGraph)
        ' The delimiters are stored as fractions and are applied to the graph's delimiter
        ' collection before the manual calculation runs.
        CType(p_Graph.Delimiters, DistributionDelimiterCollection).SetPValues(Me.LeftDelimiter, Me.RightDelimiter, Nothing)
        p_Graph.CalculateManually()
        ' Axis overrides are set after CalculateManually, so fields left at NaN or 0 keep whatever
        ' that calculation produced.
        If Not Double.IsNaN(Me.XMin) Then p_Graph.XAxis.Minimum = Me.XMin
        If Not Double.IsNaN(Me.XMax) Then p_Graph.XAxis.Maximum = Me.XMax
        If Me.XScale <> 0 Then p_Graph.XAxis.ScaleFactor = CType(Me.XScale, ScaleFactor)
    End Sub

    ''' <summary>
    ''' Builds a multi-line diagnostic dump of every setting, one "name = value" pair per line. Cell
    ''' addresses are written in A1 style with the external flag set, and a missing destination
    ''' prints as "Null".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ("" +
                                  "Cell = " + Me.FunctionCell.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True) + vbCrLf +
                                  "ResultToGraph = " + Me.ResultsToGraph.ToString + vbCrLf +
                                  "DesintationRange = " + If(Me.DestinationRange Is Nothing, "Null", Me.DestinationRange.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)) + vbCrLf +
                                  "GraphType = " + Me.GraphType.ToString + vbCrLf +
                                  "ExcelFormat = " + CStr(Me.ExcelFormat) + vbCrLf +
                                  "LeftDelimiter = " + CStr(Me.LeftDelimiter) + vbCrLf +
                                  "RightDelimiter =" + CStr(Me.RightDelimiter) + vbCrLf +
                                  "XMin = " + CStr(Me.XMin) + vbCrLf +
                                  "XMax = " + CStr(Me.XMax) + vbCrLf +
                                  "XScale = " + CStr(Me.XScale) + vbCrLf +
                                  "Title = " + Me.Title + vbCrLf +
                                  "SimIndex = " + CStr(Me.SimIndex) + vbCrLf)
    End Function

End Class
