Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.Core

''' <summary>JavaScript API documentation can be found in SimulatedOutput.jsdoc</summary>
Partial Public Class SimulatedOutput
    Inherits SimulatedResult

    ''' <summary>
    ''' The overrides below cast m_NativeItem to Output. The item passed here must therefore also be
    ''' an Output, or those members throw InvalidCastException.
    ''' </summary>
    Public Sub New(ByRef p_Parent As SimulationResults, p_NativeItem As OutputWithRunResults, p_SimIndex As Integer)
        MyBase.New(p_Parent, p_NativeItem, p_SimIndex)
        m_NativeItem = p_NativeItem
    End Sub

#Region "Required overrides"
    Protected Overrides ReadOnly Property Cell As DT.Simulation.Excel.Cell
        Get
            Return CType(m_NativeItem, Output).Cell
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Gets the native simulation item object wrapped by this object.
    ''' </summary>
    ''' <value>Native simulation item object</value>
    Public ReadOnly Property NativeItem As OutputWithRunResults
        Get
            Return m_NativeItem
        End Get
    End Property

#Region "Required overrides"
    Public Overrides ReadOnly Property ItemIndexInCell As Integer
        Get
            Return CType(m_NativeItem, Output).InputOrOutputIndexInCell
        End Get
    End Property
    Public Overrides ReadOnly Property FormulaLocal As String
        Get
            Return CType(m_NativeItem, Output).FormulaLocal
        End Get
    End Property
    Public Overrides ReadOnly Property Description(
                 Optional ByVal p_Style As SimResultDescriptionStyle = SimResultDescriptionStyle.InputOutputTableHeader,
                 Optional ByVal p_QualifyWithSimulationName As Boolean = True) As String
        Get
            Dim l_Text As String
            Select Case p_Style
                Case SimResultDescriptionStyle.InputOutputTableHeader
                    l_Text = CType(m_StringServer.ResourceString("MiscText_Output"), String)
                    ' The workbook name is appended only when the model spans more than one
                    ' workbook, e.g. "<label> / Costs.xlsx".
                    If CType(m_Parent.NativeResults, ExcelModelData).Workbooks.Length > 1 Then
                        l_Text &= " / " &
                            CType(m_Parent.NativeResults, ExcelModelData).Workbooks(CType(m_NativeItem, Output) _
                                                                                        .WorkbookIndex).Name
                    End If
                Case SimResultDescriptionStyle.InputOutputCellAddress
                    l_Text = m_StringServer.ResourceString("MiscText_Output") & " " & Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                Case SimResultDescriptionStyle.GraphTitle
                    l_Text = Me.Description(SimResultDescriptionStyle.InputOutputTableHeader, False)
                Case Else
                    ' Any style not listed above throws, rather than returning a default text.
                    Throw New ArgumentOutOfRangeException("Style")
            End Select
            ' The simulation name is added only when more than one simulation exists, so
            ' single-simulation labels stay short.
            If p_QualifyWithSimulationName AndAlso m_NativeItem.Sims.Length > 1 Then
                l_Text &= " (" & Me.SimulationName & ")"
            End If
            Return l_Text
        End Get
    End Property
    Public Overrides ReadOnly Property UnitsLabel As String
        Get
            Return CType(m_NativeItem, Output).Units
        End Get
    End Property
    Public Overrides ReadOnly Property IsOutput As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "Base function"
    ''' <summary>Get the base value of the simulated output</summary>
    ''' <remarks>This function overrides the base case of the parent class
    ''' since we want to use the base value of the active WI analysis</remarks>
    Public Overrides Function GetBaseValue() As Double
        ' When a what-if analysis exists, its stored base value for this output wins over the
        ' value from the simulated item.
        If m_Parent.WhatIfAnalysis IsNot Nothing Then
            Return m_Parent.WhatIfAnalysis.GetOutputBaseValue(Me.ItemIndex)
        Else
            Return MyBase.GetBaseValue()
        End If
    End Function

#End Region

#Region "What if analysis variation data"
    ''' <summary>
    ''' Get an array of structures containing output variation data from
    ''' (data index) 0 to the last data index corresponding to the input parameter array.  <br/>
    ''' If <em>p_SortByPercentChange</em> is True, the sorted structures will be sorted by order of descending <br/>
    ''' absolute percent change. <br/>
    ''' </summary>
    ''' <param name="p_DataIndices">WhatIfAnalysisDataIndex array</param>
    ''' <param name="p_SortByPercentChange">Criteria for sorting the output structures by order of decreasing percent change values</param>
    Public Function GetVariationData(p_DataIndices As IEnumerable(Of WhatIfAnalysisDataIndex), p_SortByPercentChange As Boolean) _
        As IEnumerable(Of WhatIfAnalysisOutputVariation)
        Dim l_OutputVariations As New List(Of WhatIfAnalysisOutputVariation)
        For i As Integer = 0 To p_DataIndices.Count - 1
            Dim l_DataIndex = p_DataIndices(i)
            Dim l_OutputVariation As New WhatIfAnalysisOutputVariation
            ' DataIndex is the position in p_DataIndices, not the iteration index. After sorting,
            ' it still points back to the caller's entry.
            l_OutputVariation.DataIndex = i
            l_OutputVariation.Value = GetSampleValue(l_DataIndex.IterationIndex)
            l_OutputVariation.ChangeValue = GetChangeValue(l_DataIndex.IterationIndex)
            l_OutputVariation.PercentChange = GetPercentChange(l_DataIndex.IterationIndex)
            l_OutputVariations.Add(l_OutputVariation)
        Next
        If p_SortByPercentChange Then
            ' Arguments are swapped (y before x) to sort descending by magnitude. For percent
            ' changes -30, 10 and -5, the order stays -30, 10, -5; sign is ignored.
            l_OutputVariations.Sort(Function(x, y) DoubleUtil.CompareDoubles(Math.Abs(y.PercentChange), Math.Abs(x.PercentChange), True))
        End If
        Return l_OutputVariations
    End Function
    ''' <summary>
    ''' Get an array of structures containing output variation data from
    ''' (data index) 0 to the last data index corresponding to the input parameter array.  <br/>
    ''' If <em>p_SortByPercentChange</em> is True, the sorted structures will be sorted by order of descending <br/>
    ''' absolute percent change. <br/>
    ''' The difference between this function and GetVariationData() function is that for a
    ''' multiway analysis, GetVariationData() stores data points generated using data tables in the first dataset, <br/>
    ''' regardless of what the currently selected data set index is. While GetVariationDataMulti() stores the data <br/>
    ''' point for the selected data set index. So if the user selects the first analysis, then both GetVariationData() and <br/>
    ''' GetVariationDataMulti() return the same results, but if the second analysis is selected, then the <br/>
    ''' GetVariationDataMulti() function returns data generated through data tables from the 2nd analysis. <br/>
    ''' </summary>
    ''' <param name="p_SortByPercentChange">Criteria for sorting the output structures by order of decreasing percent change values</param>
    Public Function GetVariationDataMulti(p_SortByPercentChange As Boolean) _
        As IEnumerable(Of WhatIfAnalysisOutputVariation)
        Dim l_OutputVariations As New List(Of WhatIfAnalysisOutputVariation)
        ' When the analysis is inactive for this simulation, an empty list is returned, not
        ' Nothing.
        If m_Parent.WhatIfAnalysis.IsActive(SimulationIndex) Then
            ' Iterations before NumOneWayRecalcs hold the one-way points and are skipped. With 5
            ' one-way recalcs and 12 completed iterations, indices 5 to 11 give seven entries.
            Dim l_LowerIndex As Integer = m_Parent.WhatIfAnalysis.NumOneWayRecalcs(SimulationIndex)
            Dim l_UpperIndex As Integer = m_Parent.NumCompletedIterations(SimulationIndex) - 1

            For i As Integer = l_LowerIndex To l_UpperIndex
                Dim l_OutputVariation As New WhatIfAnalysisOutputVariation
                ' Here DataIndex is the iteration index itself, unlike GetVariationData, where it
                ' is the list position.
                l_OutputVariation.DataIndex = i
                l_OutputVariation.Value = GetSampleValue(i)
                l_OutputVariation.ChangeValue = GetChangeValue(i)
                l_OutputVariation.PercentChange = GetPercentChange(i)
                l_OutputVariations.Add(l_OutputVariation)
            Next
            If p_SortByPercentChange Then
                l_OutputVariations.Sort(Function(x, y) DoubleUtil.CompareDoubles(Math.Abs(y.PercentChange), Math.Abs(x.PercentChange), True))
            End If
        End If
        Return l_OutputVariations
    End Function
#End Region

End Class
