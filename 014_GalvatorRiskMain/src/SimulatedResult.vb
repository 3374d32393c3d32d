Imports Galvator.DT.Simulation
Imports SP = Galvator.DT.Simulation.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Imports Pal = Galvator.DT

''' <summary>
''' Common base class for SimulatedInput and SimulatedOutput
''' </summary>
''' <remarks></remarks>
Public MustInherit Class SimulatedResult

#Region " Properties & Member Data "

    ''' <summary>
    ''' Reference to parent object of this result (i.e. our owner)
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_Parent As SimulationResults

    ''' <summary>
    ''' Simulation results pertaining to this item and sim
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_NativeResults As Pal.Simulation.SampleSimResults

    ''' <summary>
    ''' String object set to this result instance (e.g. input or output).
    ''' </summary>
    Protected m_StringServer As DT.Core.StringServer

    ''' <summary>
    ''' Set only in the constructor; NativeItem, NativeInput and NativeOutput all read it.
    ''' </summary>
    Protected m_NativeItem As Pal.Simulation.IInputOrOutputWithRunResults
    ''' <summary>
    ''' This index into m_NativeItem.Sims is also used to match filters and to look up the
    ''' simulation name.
    ''' </summary>
    Private m_SimIndex As Integer

    ''' <summary>
    ''' Last cache checksum
    ''' </summary>
    ''' <remarks></remarks>
    Private m_CacheHash As String

    ''' <summary>
    ''' Data cached for instance methods
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_CachedData As New Dictionary(Of String, Object)


#Region " Definition Description "

    ''' <summary>
    ''' Get simulation definition Excel cell associated with this output object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected MustOverride ReadOnly Property Cell() As Pal.Simulation.Excel.Cell

#End Region

#Region " Simulation Result Version Detection "

    ''' <summary>
    ''' Get flag indicating whether object represents simulation output
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property IsOutput() As Boolean

    ''' <summary>
    ''' Get index of the item within the simulation definition cell
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property ItemIndexInCell() As Integer

    ''' <summary>
    ''' Get localized formula text associated with a given input or output object
    ''' </summary>
    ''' <returns>String containing formula text</returns>
    ''' <remarks>Returns blank string if the specified item is the only input or output in a given cell</remarks>
    Public MustOverride ReadOnly Property FormulaLocal() As String


    ''' <summary>
    ''' Build "Contribution" worksheet label for input or output using its Excel range name if it exists
    ''' If no range name exists, use provided contribution name and input/output name
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property Description(Optional p_Style As SimResultDescriptionStyle = SimResultDescriptionStyle.InputOutputTableHeader, Optional p_QualifyWithSimulationName As Boolean = True) As String


    ''' <summary>
    ''' Gets the Units Label for this simulated result
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property UnitsLabel As String

#End Region

#End Region

#Region " Constructor "

    Public Sub New(ByRef p_Parent As SimulationResults, ByVal p_NativeItem As Pal.Simulation.IInputOrOutputWithRunResults, ByVal p_SimIndex As Integer)
        MyBase.New()
        m_Parent = p_Parent
        m_NativeItem = p_NativeItem
        ' p_SimIndex must be a valid index into p_NativeItem.Sims. The results for that
        ' simulation are fixed here for the life of the object.
        m_NativeResults = p_NativeItem.Sims(p_SimIndex)
        m_SimIndex = p_SimIndex
        ' p_Parent.Context must be a ProductContext, or this cast throws.
        Me.m_StringServer = CType(p_Parent.Context, DT.Core.ProductContext).CreateStringServer(DT.Core.LocalizedStringCategory.Specific, "SimulatedResult")
    End Sub

#End Region

#Region " Cache Checking "

    ''' <summary>
    ''' Every cached entry is discarded together whenever the iteration count or the filter
    ''' digest changes; for example, a key like "1000_&lt;digest&gt;" becoming
    ''' "2000_&lt;digest&gt;". Cache keys come from GetCurrentMethod().Name, which for a
    ''' property getter is the accessor name (e.g. "get_DataSnapshot"), often followed by the
    ''' call's parameters.
    ''' </summary>
    Private Sub CheckForStaleCache()
        ' Generate a hash to compare whether the simulated result has changed from what
        ' is currently cached in this object.
        ' For now, check the number of iterations and the currently enabled filters.
        Dim l_CacheHash As String = Me.m_NativeResults.NumIters & "_" & Me.m_Parent.NativeResults.Filters.Digest
        ' On the first call m_CacheHash is Nothing, and the new hash always contains "_", so
        ' the values differ and the current state is recorded.
        If l_CacheHash <> Me.m_CacheHash Then
            ' Cache is stale -- destroy cached data
            Me.m_CacheHash = l_CacheHash
            Me.m_CachedData.Clear()
        End If
    End Sub

#Region " Parameterized Cache Items "

    ''' <summary>
    ''' Each key holds only one entry, tagged with the parameter text it was built for. A
    ''' request with different text, a missing key, or a stored object of another type all
    ''' return the default of T, so the caller rebuilds.
    ''' </summary>
    Private Function GetParameterizedCacheItem(Of T)(ByVal p_Key As String, ByVal p_ParameterText As String) As T
        Dim l_CacheItem As ParameterizedCacheItem

        Dim l_CacheData As Object = Nothing
        If Not Me.m_CachedData.TryGetValue(p_Key, l_CacheData) Then
            Return Nothing
        End If

        l_CacheItem = TryCast(l_CacheData, ParameterizedCacheItem)
        If l_CacheItem Is Nothing Then Return Nothing
        If Not TypeOf l_CacheItem.StoredObject Is T Then
            Return Nothing
        End If

        If l_CacheItem.ParameterText <> p_ParameterText Then
            Return Nothing
        Else
            Return CType(l_CacheItem.StoredObject, T)
        End If
    End Function

    Private Sub AddParameterizedCacheItem(ByVal p_Object As Object, ByVal p_Key As String, ByVal p_ParameterText As String)
        Dim l_CacheItem As ParameterizedCacheItem
        ' Remove first so that Add does not throw on an existing key. Storing new parameter
        ' text evicts the previous variant, so two sizes of the same thumbnail replace each
        ' other.
        Me.m_CachedData.Remove(p_Key)
        l_CacheItem = New ParameterizedCacheItem(p_Object, p_ParameterText)
        Me.m_CachedData.Add(p_Key, l_CacheItem)
    End Sub

#End Region

#End Region

#Region " Native Items "

    ''' <summary>
    ''' Returns a reference to the underlying input or output in the simulated model
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NativeItem() As IInputOrOutputWithRunResults
        Get
            Return m_NativeItem
        End Get
    End Property

    ''' <summary>
    ''' Return Output with Run Results or null
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NativeOutput() As DT.Simulation.Excel.OutputWithRunResults
        Get
            ' Gives Nothing when the item is an input.
            Return TryCast(m_NativeItem, DT.Simulation.Excel.OutputWithRunResults)
        End Get
    End Property

    ''' <summary>
    ''' Returns input with run results
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NativeInput() As DT.Simulation.Excel.InputWithRunResults
        Get
            ' Gives Nothing when the item is an output.
            Return TryCast(Me.m_NativeItem, DT.Simulation.Excel.InputWithRunResults)
        End Get
    End Property


    ''' <summary>
    ''' Get simulation results for item
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property NativeResults() As Simulation.SampleSimResults
        Get
            Return Me.m_NativeResults
        End Get
    End Property

    ''' <summary>
    ''' Indicates that the simulation results include sampled values for this input or output
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <remarks> If input was not randomly sampled, automatically returns true for outputs and inputs within
    ''' the specifiec input sampling range for a "save samples for first N inputs" setting
    ''' This property is not relevant for value histograms </remarks>
    Public ReadOnly Property SamplesWereCollected() As Boolean
        Get
            If Me.IsOutput Then
                Return True
            Else
                ' Only inputs whose index is below the saved-sample count have samples. For
                ' example, with 10 saved, indices 0–9 give True and index 10 onward gives
                ' False.
                Return CType(Me.m_NativeItem, Pal.Simulation.IInputOrOutput).Index < m_Parent.NumInputsWithSavedSamples
            End If
        End Get
    End Property

#End Region

#Region " Convenience Properties "

    Public ReadOnly Property Context() As RiskContext
        Get
            Return Me.m_Parent.Context
        End Get
    End Property

    Public ReadOnly Property Parent() As SimulationResults
        Get
            Return Me.m_Parent
        End Get
    End Property

    Private ReadOnly Property IsOutputFunction() As Boolean
        Get
            ' This compares the exact runtime type, so a class derived from SimulatedOutput
            ' gives False here even where IsOutput gives True.
            Return Me.GetType Is GetType(SimulatedOutput)
        End Get
    End Property

    Public ReadOnly Property IsTimeSeriesInput() As Boolean
        Get
            ' is the input a time series?
            Return (Not Me.NativeInput Is Nothing AndAlso Me.NativeInput.FirstInputInTimeSeries >= 0)
        End Get
    End Property

    Public ReadOnly Property TimeSeriesInputIndex() As Integer
        Get
            ' is the input a time series?
            If IsTimeSeriesInput Then
                ' get ndx of first date in time array...subtract it from our input ndx...that is the time index for this one,...zero based...
                ' now, get ndx of date in our input array.... 
                Dim l_FirstIndexInTimeSeries As Integer = CType(Me.NativeInput, SP.Input).FirstInputInTimeSeries
                ' This is the position within the series; for example, input index 9 in a
                ' series starting at 7 gives 2.
                Return CType(Me.NativeInput, SP.Input).Index - l_FirstIndexInTimeSeries
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns index (zero-based) into simulation results enumeration
    ''' </summary>
    Public ReadOnly Property ItemIndex() As Integer
        Get
            Return Me.m_NativeItem.Index
        End Get
    End Property

    ''' <summary>
    ''' Returns index (zero-based) of specific simulation in enumerated list of simulations executed on input or output
    ''' </summary>
    Public ReadOnly Property SimulationIndex() As Integer
        Get
            Return Me.m_SimIndex
        End Get
    End Property

    ''' <summary>
    ''' Determine whether results are considered as coming from discrete distribution
    ''' </summary>
    ''' <remarks>
    ''' Uses the DT public interface wrapper to determine whether data should be treated as discrete
    ''' </remarks>
    Public ReadOnly Property IsDiscrete() As Boolean
        Get
            Return M_NativeResults.IsDiscrete(Pal.Native.IsDiscreteUses.Percentile)
        End Get
    End Property

    Public Overridable ReadOnly Property ExcelCell As Excel.Range
        Get
            Return Me.m_Parent.ConvertNativeCellToExcelCell(Me.Cell)
        End Get
    End Property


    ''' <summary>
    ''' Returns best "name" for simulated result
    ''' Uses input/output name from input or if empty, the Excel range name associated with
    ''' the cell containing them. If no range name exists, uses the cell address
    ''' If the input/output does not have a name, so uses the cell address
    ''' </summary>
    Public ReadOnly Property Name(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
        Get
            Name = CType(Me.m_NativeItem, Pal.Simulation.IInputOrOutput).Name


            If p_ReplaceBlankNamesWithCellAddress Then
                ' Blank or whitespace-only names are replaced with localized cell text, unless
                ' the caller turns that off.
                If String.IsNullOrWhiteSpace(Name) Then
                    Name = Me.m_StringServer.ResourceString("MiscText_Cell", Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell))
                End If
            End If

        End Get
    End Property

    Public ReadOnly Property SimulationName() As String
        Get
            Return CType(Me.m_Parent.NativeResults.Sims(Me.m_SimIndex), Simulation.SingleSimResults).Name
        End Get
    End Property

    Public ReadOnly Property OutputRangeName(ByVal p_HeadingType As HeadingType) As String
        Get
            If Not Me.IsOutputFunction Then Return Nothing
            Try
                ' get the Input Category, figuring it out if necessary and possible
                Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & p_HeadingType
                Dim l_OutputRangeName As String
                ' This entry is not checked against CheckForStaleCache here. It stays until a
                ' stale check from another member clears the dictionary.
                If Me.m_CachedData.ContainsKey(l_Key) Then
                    l_OutputRangeName = CType(Me.m_CachedData.Item(l_Key), String)
                Else
                    l_OutputRangeName = FunctionUtilities.DetermineOutputFunctionRange(p_HeadingType, CType(Me.NativeOutput, DT.Simulation.Excel.Output).RangeName, CType(Me.NativeOutput, DT.Simulation.InputOrOutput).Name)
                    Me.m_CachedData.Add(l_Key, l_OutputRangeName)
                End If
                Return l_OutputRangeName
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property


    Public ReadOnly Property InputCategoryName(ByVal p_HeadingType As HeadingType) As String
        Get
            If Me.IsOutput Then Return Nothing
            Try
                ' get the Input Category, figuring it out if necessary and possible
                Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & p_HeadingType
                Dim l_InputCategoryName As String
                If Me.m_CachedData.ContainsKey(l_Key) Then
                    l_InputCategoryName = CType(Me.m_CachedData.Item(l_Key), String)
                Else
                    If Me.IsTimeSeriesInput Then
                        ' Only the first element of a time series works out the category, from
                        ' a range spanning the first to the last cell of the series. Later
                        ' elements ask the first element, so the whole series shares one
                        ' category and one cache entry.
                        If Me.TimeSeriesInputIndex = 0 Then
                            Dim l_SimulatedInput As SimulatedInput
                            ' This is the last input of the series; for example, first index 7
                            ' with 5 periods gives index 11.
                            l_SimulatedInput = Me.m_Parent.SimulatedInputResult(NativeInput.FirstInputInTimeSeries + NativeInput.NumTimePeriods - 1, Me.SimulationIndex)
                            Dim l_Range As Excel.Range
                            l_Range = Me.Context.ExcelApplication.Range(Me.ExcelCell, l_SimulatedInput.ExcelCell)
                            l_InputCategoryName = FunctionUtilities.DetermineInputFunctionCategory(Me.Context, p_HeadingType, NativeInput.Category, Me.NativeInput.Name, l_Range)
                        Else
                            l_InputCategoryName = Me.m_Parent.SimulatedInputResult(NativeInput.FirstInputInTimeSeries, Me.SimulationIndex).InputCategoryName(p_HeadingType)
                        End If
                    Else
                        l_InputCategoryName = FunctionUtilities.DetermineInputFunctionCategory(Me.Context, p_HeadingType, Me.NativeInput.Category, Me.NativeInput.Name, Nothing)
                    End If
                    Me.m_CachedData.Add(l_Key, l_InputCategoryName)
                End If
                Return l_InputCategoryName
            Catch ex As Exception
                ' Failures are not cached, so the lookup is retried on every call.
                Return Nothing
            End Try
        End Get
    End Property


    Public ReadOnly Property DescriptionForGraph(Optional ByVal p_QualifyWithSimulationNameIfMoreThanOneSimulation As Boolean = False) As String
        Get
            Dim l_ItemName As String = Me.Name

            If String.IsNullOrEmpty(l_ItemName) Then
                l_ItemName = Me.m_StringServer.ResourceString("MiscText_Cell", Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell))
            End If

            ' The simulation name is added only when the item holds results for more than one
            ' simulation, e.g. "Name (SimName)".
            If p_QualifyWithSimulationNameIfMoreThanOneSimulation AndAlso Me.m_NativeItem.Sims.Length > 1 Then
                ' if the user is viewing results using more than one sim at a time, add sim name
                l_ItemName &= " (" & SimulationName & ")"
            End If

            Return l_ItemName
        End Get
    End Property

    Public ReadOnly Property ExcelCellAddressDisplayText(Optional ByVal p_Qualification As ExcelCellAddressQualification = ExcelCellAddressQualification.AutoWorkbook) As String
        Get
            Return Me.m_Parent.NativeCellAddressDisplayText(Me.Cell, p_Qualification)
        End Get
    End Property

#End Region

#Region " Statistics and Samples "

    ''' <summary>
    ''' Get statistics for current input or output
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Statistics() As DT.Native.Statistics
        Get
            Return Me.m_NativeResults.Statistics
        End Get
    End Property

    ''' <summary>
    ''' Return value of specified statistic for output or input
    ''' </summary>
    ''' <param name="p_WhichStatistic">Statistic to return</param>
    ''' <param name="p_Percentile">Percentile for which to calculate statistic</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Statistic(ByVal p_WhichStatistic As DT.Core.DistributionStatistic, _
    Optional ByVal p_Percentile As Double = Double.NaN) As Double
        Get
            Select Case p_WhichStatistic
                Case DT.Core.DistributionStatistic.Minimum
                    Return Me.m_NativeResults.Statistics.Minimum
                Case DT.Core.DistributionStatistic.Maximum
                    Return Me.m_NativeResults.Statistics.Maximum
                Case DT.Core.DistributionStatistic.Mean
                    Return Me.m_NativeResults.Statistics.Mean
                Case DT.Core.DistributionStatistic.Mode
                    Return Me.m_NativeResults.Statistics.Mode
                Case DT.Core.DistributionStatistic.Median
                    ' The median comes from PtoX(0.5), so it follows the same Excel97
                    ' percentile method as the other percentiles.
                    Return Me.PtoX(0.5)
                Case DT.Core.DistributionStatistic.Skewness
                    Return Me.m_NativeResults.Statistics.Skewness
                Case DT.Core.DistributionStatistic.Kurtosis
                    Return Me.m_NativeResults.Statistics.Kurtosis
                Case DT.Core.DistributionStatistic.StdDeviation
                    Return Me.m_NativeResults.Statistics.StandardDeviation
                Case DT.Core.DistributionStatistic.Variance
                    Return Me.m_NativeResults.Statistics.Variance
                Case DT.Core.DistributionStatistic.Percentile
                    ' The caller must supply p_Percentile for this case, because its default
                    ' is NaN.
                    Return Me.PtoX(p_Percentile)
                Case DT.Core.DistributionStatistic.Range
                    Return Me.m_NativeResults.Statistics.Maximum - Me.m_NativeResults.Statistics.Minimum
                ' Statistics not listed here give NaN rather than an exception.
                Case Else
                    Return Double.NaN
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Return total number of samples in simulation
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumSamplesTotal() As Integer
        Get
            Return Me.m_NativeResults.Statistics.NumTotalValues
        End Get
    End Property

    ''' <summary>
    ''' Return number of unfiltered error samples in simulation
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumSamplesError() As Integer
        Get
            Return Me.m_NativeResults.Statistics.NumErrorValues
        End Get
    End Property

    ''' <summary>
    ''' Return number of usable samples in simulation, given current filters
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumSamplesUsed() As Integer
        Get
            Return Me.m_NativeResults.Statistics.NumValuesUsedForStatistics
        End Get
    End Property

    ''' <summary>
    ''' Return number of filtered sample values in simulation
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumSamplesFiltered() As Integer
        Get
            Return Me.m_NativeResults.Statistics.NumFilteredValues
        End Get
    End Property

    ''' <summary>
    ''' Retrieve array of samples, given specified filters
    ''' </summary>
    ''' <param name="p_Filter">Apply filtering when calculating return results</param>
    ''' <param name="p_RemoveErrors">Remove error values from returned array</param>
    ''' <param name="p_Sort">Sort array in ascending order before returning</param>
    ''' <returns></returns>
    Public Function GetSamples(Optional ByVal p_Filter As Boolean = False, Optional ByVal p_RemoveErrors As Boolean = False, Optional ByVal p_Sort As Boolean = False) As Double()
        ' go to native sim results to get these samples
        Return Me.m_NativeResults.Samples(p_Filter, p_RemoveErrors, p_Sort, 0, -1)
    End Function

    Public Function GetSamples(ByVal p_Filter As Boolean, ByVal p_RemoveErrors As Boolean, ByVal p_Sort As Boolean, ByVal p_FirstIter As Integer, ByVal p_NumIters As Integer) As Double()
        ' The bounds are checked against the total sample count. With 1000 samples, first 990
        ' and count 10 are accepted, while count 11 throws.
        If p_FirstIter < 0 OrElse p_FirstIter >= NumSamplesTotal Then Throw New ArgumentOutOfRangeException("FirstIter")
        If p_NumIters <= 0 OrElse p_FirstIter + p_NumIters > NumSamplesTotal Then Throw New ArgumentOutOfRangeException("NumIters")
        Return Me.m_NativeResults.Samples(p_Filter, p_RemoveErrors, p_Sort, p_FirstIter, p_NumIters)
    End Function


    ''' <summary>
    ''' Retrieve a single sample value given iteration index
    ''' </summary>
    ''' <param name="p_Iteration">Iteration index to retrieve</param>
    ''' <returns>Double containing sample value from iteration index</returns>
    ''' <remarks>Does not perform filtering</remarks>
    Public Function GetSampleValue(ByVal p_Iteration As Integer) As Double
        Return Me.m_NativeResults.Sample(True, p_Iteration)
    End Function

    ''' <summary>
    ''' Convert percentile p to value x
    ''' </summary>
    ''' <param name="p">Percent value to convert (as fraction 0 &lt; p &lt; 1)</param>
    ''' <returns>Value corresponding to specified percentile</returns>
    ''' <remarks></remarks>
    Public Function PtoX(ByVal p As Double) As Double
        'The DT default is PercentileMethod.Excel, which will avoid always interpolating between values
        Return Me.m_NativeResults.PtoX(Pal.Native.PercentileMethod.Excel, p)
    End Function

    ''' <summary>
    ''' Convert array of percentiles to array of values
    ''' </summary>
    ''' <param name="p">Array of percentile values p (as fraction, 0 &lt; p &lt; 1) to convert</param>
    ''' <returns>Array of values corresponding to specified percentiles</returns>
    ''' <remarks></remarks>
    Public Function PtoX(ByVal p() As Double) As Double()
        'The DT default is PercentileMethod.Excel, which will avoid always interpolating between values
        Return Me.m_NativeResults.PtoX(Pal.Native.PercentileMethod.Excel, p)
    End Function

    ''' <summary>
    ''' Convert value to percentile
    ''' </summary>
    ''' <param name="x">Value to convert to percentile</param>
    ''' <returns>Percent value as fraction (0 &lt; p &lt; 1)</returns>
    ''' <remarks></remarks>
    Public Function XtoP(ByVal x As Double) As Double
        Return Me.m_NativeResults.XtoP(x)
    End Function

    ''' <summary>
    ''' Convert array of values to array of percentiles
    ''' </summary>
    ''' <param name="x">Array of values x to convert to array of percentiles (0 &lt; p &lt; 1)</param>
    ''' <returns>Array of percent values as fraction (0 &lt; p &lt; 1)</returns>
    ''' <remarks></remarks>
    Public Function XtoP(ByVal x() As Double) As Double()
        Return Me.m_NativeResults.XtoP(x)
    End Function

    Public Function XtoP_RoundDown(ByVal x() As Double) As Double()
        Dim l_P() As Double = Me.m_NativeResults.XtoP(x)
        Dim l_NumValues As Double = Me.NumSamplesUsed
        For i As Integer = 0 To l_P.Length - 1
            ' This rounds the percentile down to a whole number of used samples. For example,
            ' p = 0.4567 with 100 samples gives Int(45.67) / 100 = 0.45. With zero used
            ' samples this is 0/0, which is NaN.
            l_P(i) = Int(l_P(i) * l_NumValues) / l_NumValues
        Next
        Return l_P
    End Function

    Public ReadOnly Property DataSnapshot() As DT.Native.DataSnapshot
        Get
            Me.CheckForStaleCache()

            Dim l_DataSnapshot As DT.Native.DataSnapshot = Nothing
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_DataSnapshot = CType(Me.m_CachedData.Item(l_Key), DT.Native.DataSnapshot)
            Else
                l_DataSnapshot = m_NativeResults.SimulationDataSnapshot
                Me.m_CachedData.Add(l_Key, l_DataSnapshot)
            End If

            Return l_DataSnapshot
        End Get
    End Property

    Public ReadOnly Property Filter(Optional ByVal p_ReturnDisabledFitlers As Boolean = True) As DT.Simulation.Filter
        Get
            ' When disabled filters are not wanted and filtering is off, Nothing is returned
            ' before the cache is touched.
            If Not p_ReturnDisabledFitlers And Not Me.m_Parent.NativeResults.Filters.Enabled Then Return Nothing
            Me.CheckForStaleCache()

            Dim l_Filter As DT.Simulation.Filter = Nothing
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_Filter = CType(Me.m_CachedData.Item(l_Key), DT.Simulation.Filter)
            Else
                For i As Integer = 0 To Me.m_Parent.NativeResults.Filters.Length - 1
                    Dim l_ThisFilter As DT.Simulation.Filter = Me.m_Parent.NativeResults.Filters.Item(i)
                    ' Matching on data type as well as index keeps an input and an output with
                    ' the same index from picking up each other's filter.
                    If l_ThisFilter.SimNum = Me.m_SimIndex AndAlso l_ThisFilter.DataIndex = Me.m_NativeItem.Index Then
                        If Me.IsOutput Then
                            If l_ThisFilter.DataType = Simulation.SampleDataType.Output Then
                                l_Filter = l_ThisFilter
                                Exit For
                            End If
                        Else
                            If l_ThisFilter.DataType = Simulation.SampleDataType.Input Then
                                l_Filter = l_ThisFilter
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' Nothing is cached when no filter matches. That answer is reused until the
                ' filter digest or iteration count changes.
                Me.m_CachedData.Add(l_Key, l_Filter)
            End If

            Return l_Filter
        End Get
    End Property

#End Region

#Region " Formats "

    Public ReadOnly Property FormatAsDate() As Boolean
        Get
            Return CType(Me.m_NativeItem, Pal.Simulation.IInputOrOutput).DateFlag = Pal.Native.TriBool.yes
        End Get
    End Property

    Public ReadOnly Property ExcelNumberFormat() As String
        Get
            Return Cell.NumberFormat
        End Get
    End Property

    Public ReadOnly Property ExcelNumberFormatLocal() As String
        Get
            ' Gives Nothing if there is no Excel cell.
            Return Me.ExcelCell?.NumberFormatLocal?.ToString()
        End Get
    End Property

    Public ReadOnly Property NumberFormatter() As DT.Core.DistributionNumberFormatter
        Get
            Me.CheckForStaleCache()

            Dim l_Context As RiskContext
            l_Context = Me.m_Parent.Context
            ' The resolution is based on the range between the 1st and the 99th percentile
            Dim l_Range As Double

            Dim l_DistributionNumberFormatter As DT.Core.DistributionNumberFormatter = Nothing
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_DistributionNumberFormatter = CType(Me.m_CachedData.Item(l_Key), DT.Core.DistributionNumberFormatter)
            Else
                ' This is the spread between the 1st and 99th percentiles, which sets the
                ' display resolution. For example, P99 = 250 and P1 = 50 give 200.
                l_Range = Me.m_NativeItem.Sims(Me.m_SimIndex).PtoX(Galvator.DT.Native.PercentileMethod.Excel, 0.99) - Me.m_NativeItem.Sims(Me.m_SimIndex).PtoX(Galvator.DT.Native.PercentileMethod.Excel, 0.01)

                ' In the event of a date, we return a number formatter which formats as a number,
                ' that is, as " 3.1415" instead of a date
                If CType(Me.m_NativeItem, Pal.Simulation.IInputOrOutput).DateFlag = Pal.Native.TriBool.yes Then
                    ' Dates are formatted as plain numbers here, using the Number category and
                    ' no currency symbol.
                    l_DistributionNumberFormatter = New DT.Core.DistributionNumberFormatter(l_Context, l_Range, DT.Core.NumberFormatCategory.Number, "", False)
                Else
                    Dim l_ParsedFormat As New Pal.XLUtil.ParsedExcelNumberFormat(Me.ExcelNumberFormat)
                    l_DistributionNumberFormatter = New DT.Core.DistributionNumberFormatter(l_Context, l_Range, l_ParsedFormat.Category, l_ParsedFormat.CurrencySymbol, l_ParsedFormat.CurrencySymbolAfterText)
                End If

                Me.m_CachedData.Add(l_Key, l_DistributionNumberFormatter)
            End If

            Return l_DistributionNumberFormatter
        End Get
    End Property

#End Region

#Region " Graph "

    ''' <summary>
    ''' Create or reuse distribution graph thumbnail, focusing on input/output and simulation index specified in constructor
    ''' </summary>
    ''' <param name="p_Size">Size of resulting bitmap</param>
    ''' <param name="p_DisplayFormat">Display format for thumbnail</param>
    ''' <returns>Bitmap object containing draft copy of thumbnail graph</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StandardThumbnail(Optional p_Size As Drawing.Size = Nothing, Optional ByVal p_DisplayFormat As DT.Graphing.DistributionDisplayFormat = Pal.Graphing.DistributionDisplayFormat.RelativeFrequency) As Drawing.Bitmap
        Get
            Try
                If p_Size.IsEmpty Then p_Size = New Drawing.Size(100, 65)

                ' Ensure we don't have stale cached graphs
                Me.CheckForStaleCache()

                Dim l_Thumbnail As Drawing.Bitmap

                ' Check for cached thumbnail of this size and sim/input options
                Dim l_CacheKey As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                ' The parameter text includes the graphing preferences ID, so changing graph
                ' preferences forces a redraw even when the size and format are the same.
                Dim l_CacheText As String = p_Size.Width.ToString & "_" & p_Size.Height.ToString & "_" & p_DisplayFormat.ToString() & "_" & Me.Context.Preferences.Graphing.InternalID.ToString
                l_Thumbnail = Me.GetParameterizedCacheItem(Of Drawing.Bitmap)(l_CacheKey, l_CacheText)

                If Not l_Thumbnail Is Nothing Then
                    ' Thumbnail is in cache
                    Return l_Thumbnail
                End If

                ' Construct thumbnail using object and simid specified in constructor
                ' Use preferences for histogram settings and also disable grid lines
                Using l_Graph As DT.Graphing.DistributionGraph = Graphs.SimResultDistributionGraph(Me, GraphDefaultsMode.ApplyUserPreferences, False)
                    l_Graph.DistributionDisplayFormat = p_DisplayFormat
                    l_Thumbnail = l_Graph.ConstructBitmap(p_Size, True)
                End Using

                AddParameterizedCacheItem(l_Thumbnail, l_CacheKey, l_CacheText)

                Return l_Thumbnail
            Catch ex As Exception
                ' The blank bitmap is not cached, so the next call tries to draw the graph
                ' again.
                Return New Drawing.Bitmap(p_Size.Width, p_Size.Height)
            End Try
        End Get
    End Property

    Public ReadOnly Property BrowseThumbnail(Optional ByVal p_Size As Drawing.Size = Nothing) As Drawing.Bitmap
        Get
            Try
                If p_Size.IsEmpty Then p_Size = New Drawing.Size(100, 65)

                ' Ensure we don't have stale cached graphs
                Me.CheckForStaleCache()

                Dim l_Thumbnail As Drawing.Bitmap

                ' Check for cached thumbnail of this size and sim/input options
                Dim l_CacheKey As String = "BrowseThumbnail"
                Dim l_CacheText As String = p_Size.Width.ToString & "_" & p_Size.Height.ToString & "_" & Me.Context.Preferences.Graphing.InternalID.ToString
                l_Thumbnail = Me.GetParameterizedCacheItem(Of Drawing.Bitmap)(l_CacheKey, l_CacheText)

                If Not l_Thumbnail Is Nothing Then
                    Return l_Thumbnail
                End If

                Using l_Graph As DT.Graphing.DistributionGraph = Graphs.SimResultDistributionGraph(Me, GraphDefaultsMode.ApplyUserPreferencesAndSavedSerialization, False)
                    l_Thumbnail = l_Graph.ConstructBitmap(p_Size, True)
                End Using

                AddParameterizedCacheItem(l_Thumbnail, l_CacheKey, l_CacheText)

                Return l_Thumbnail
            Catch ex As Exception
                Return New Drawing.Bitmap(p_Size.Width, p_Size.Height)
            End Try
        End Get
    End Property

    Public ReadOnly Property ScatterThumbnail(ByVal p_XAxisResult As SimulatedResult, Optional ByVal p_Highlighting As ScatterGraphHighlightOptions = Nothing, Optional ByVal p_ThumbnailText As String = Nothing, Optional ByVal p_Size As Drawing.Size = Nothing) As Drawing.Bitmap
        Get
            Try
                If p_Size.IsEmpty Then p_Size = New Drawing.Size(100, 65)

                ' Ensure we don't have stale cached graphs
                Me.CheckForStaleCache()

                Dim l_Thumbnail As Drawing.Bitmap

                ' Check for cached thumbnail for this input item and simulation index
                ' against this output item and simulation index
                Dim l_IDPrefix As String
                ' The x-axis result is part of the key, e.g. "get_ScatterThumbnail_I3_0" for
                ' input 3 in simulation 0. This lets each x-axis keep its own slot, while
                ' size, highlighting and text variants for one x-axis share that slot.
                l_IDPrefix = String.Format("{0}{1}_{2}", If(p_XAxisResult.IsOutput, "O", "I"), p_XAxisResult.ItemIndex, p_XAxisResult.SimulationIndex)

                ' serialize the highlight options to a string, to distinguish diffferent highlights, clearing the highlight
                Dim l_CacheKey As String = System.Reflection.MethodBase.GetCurrentMethod.Name & "_" & l_IDPrefix
                Dim l_CacheText As String = p_Size.Width.ToString & "_" & p_Size.Height.ToString & If(p_Highlighting Is Nothing, "", "_" & p_Highlighting.SerializeToString) & If(String.IsNullOrEmpty(p_ThumbnailText), "", "_" & p_ThumbnailText) & "_" & Me.Context.Preferences.Graphing.InternalID.ToString
                l_Thumbnail = Me.GetParameterizedCacheItem(Of Drawing.Bitmap)(l_CacheKey, l_CacheText)

                If Not l_Thumbnail Is Nothing Then
                    ' Thumbnail is in cache
                    Return l_Thumbnail
                End If

                ' Construct thumbnail using myself as the y-axis and the specified result as the x-axis
                ' Use preferences for histogram settings and also disable grid lines
                Dim l_2DReference As New TwoDSimulatedResultReference(Me.Context, _
                                                                      New SimulatedResultReference(p_XAxisResult), _
                                                                      New SimulatedResultReference(Me))

                Using l_Graph As DT.Graphing.ScatterGraph = Graphs.ScatterGraph(Me.Parent.Context, l_2DReference, True, p_Highlighting)
                    l_Graph.ThumbnailText = p_ThumbnailText
                    l_Thumbnail = l_Graph.ConstructBitmap(p_Size, True)
                End Using

                AddParameterizedCacheItem(l_Thumbnail, l_CacheKey, l_CacheText)

                Return l_Thumbnail
            Catch ex As Exception
                Return New Drawing.Bitmap(p_Size.Width, p_Size.Height)
            End Try
        End Get
    End Property

    Public Sub ClearBrowseThumbnailCache()
        ' Iterate over a ToList copy because removing entries from a Dictionary while
        ' enumerating it throws InvalidOperationException.
        For Each l_KeyValuePair As KeyValuePair(Of String, Object) In Me.m_CachedData.ToList
            If l_KeyValuePair.Key.StartsWith("BrowseThumbnail") Then
                Me.m_CachedData.Remove(l_KeyValuePair.Key)
            End If
        Next
    End Sub

#End Region

#Region " Correlation "

    Public Overloads Function Correlation(ByVal p_CorrelationType As DT.Native.SampleCorrelationType, ByVal p_OtherResult As SimulatedResult) As Double

        Me.CheckForStaleCache()

        Try
            Correlation = Double.NaN
            ' The key includes the correlation type, whether the other result is an input or
            ' an output, its index and its simulation index, e.g. "Correlation_<type>_I5_0".
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & p_CorrelationType.ToString() & "_" & If(p_OtherResult.IsOutput, "O", "I") & p_OtherResult.ItemIndex & "_" & p_OtherResult.SimulationIndex
            If Me.m_CachedData.ContainsKey(l_Key) Then
                Correlation = CType(Me.m_CachedData.Item(l_Key), Double)
            Else
                Correlation = m_NativeResults.CorrelationCoefficient(p_CorrelationType, p_OtherResult.m_NativeResults)
                Me.m_CachedData.Add(l_Key, Correlation)
            End If
        Catch
            ' Any failure gives NaN and is not cached.
            Return Double.NaN
        End Try
    End Function

    ''' <summary>
    ''' Calculate Spearman rank correlation between the inputs and this output result
    ''' </summary>
    ''' <returns>Array of Spearman rank correlation results</returns>
    Public Function GetCorrelationResults() As Simulation.OutputSimResults.CorrelationResult()
        ' Spearman results exist only for SimulatedOutput itself, so every other type returns
        ' Nothing before the cache is touched.
        If Not Me.IsOutputFunction Then Return Nothing

        Me.CheckForStaleCache()

        Try
            Dim l_CorrelationResults As Simulation.OutputSimResults.CorrelationResult() = Nothing
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_CorrelationResults = CType(Me.m_CachedData.Item(l_Key), Simulation.OutputSimResults.CorrelationResult())
            Else
                l_CorrelationResults = CType(Me.m_NativeResults, Simulation.OutputSimResults).SpearmanCorrelations()
                Me.m_CachedData.Add(l_Key, l_CorrelationResults)
            End If

            Return l_CorrelationResults
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Sensitivity and Scenario "

    Public Function GetStepwiseRegressionResults(ByVal p_OrderMethod As Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod) As Simulation.OutputSimResults.StepwiseRegressionResults
        If Not Me.IsOutput Then Return Nothing

        Me.CheckForStaleCache()

        Try
            Dim l_StepwiseRegressionResults As Simulation.OutputSimResults.StepwiseRegressionResults = Nothing
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & p_OrderMethod.ToString()

            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_StepwiseRegressionResults = CType(Me.m_CachedData.Item(l_Key), Simulation.OutputSimResults.StepwiseRegressionResults)
            Else
                l_StepwiseRegressionResults = CType(Me.m_NativeResults, Simulation.OutputSimResults).StepwiseRegression(p_OrderMethod)
                Me.m_CachedData.Add(l_Key, l_StepwiseRegressionResults)
            End If

            Return l_StepwiseRegressionResults
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetConditionalSensitivityResults(ByVal p_NumDivisions As Integer, ByVal p_WhichStat As DT.Core.DistributionStatistic, ByVal p_Percentile As Double, ByVal p_MaxToReturn As Integer) As Simulation.OutputSimResults.ConditionalSensitivityResults()
        If Not Me.IsOutput Then Return Nothing

        Me.CheckForStaleCache()

        Try
            ' DistributionStatistic is mapped to WhichStat by name, ignoring case. A statistic
            ' with no matching name makes Enum.Parse throw, and the catch returns Nothing.
            Dim l_WhichStat As Simulation.OutputSimResults.ConditionalSensitivityResults.WhichStat = CType([Enum].Parse(GetType(Simulation.OutputSimResults.ConditionalSensitivityResults.WhichStat), p_WhichStat.ToString(), True), Simulation.OutputSimResults.ConditionalSensitivityResults.WhichStat)
            Dim l_ConditionalSensitivityResults As Simulation.OutputSimResults.ConditionalSensitivityResults() = Nothing
            ' Every argument is part of the key, so each combination is cached separately.
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & p_WhichStat.ToString() & "_" & p_Percentile.ToString() & "_" & p_NumDivisions & "_" & p_MaxToReturn

            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_ConditionalSensitivityResults = CType(Me.m_CachedData.Item(l_Key), Simulation.OutputSimResults.ConditionalSensitivityResults())
            Else
                l_ConditionalSensitivityResults = CType(Me.m_NativeResults, Simulation.OutputSimResults).ConditionalSensitivities(p_NumDivisions, l_WhichStat, p_Percentile, p_MaxToReturn)
                Me.m_CachedData.Add(l_Key, l_ConditionalSensitivityResults)
            End If

            Return l_ConditionalSensitivityResults
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetSensitivityValues(ByVal p_SensitivitySettings As SensitivitySettings, Optional ByRef p_SortedInputIndices() As Integer = Nothing) As Double()
        If Not Me.IsOutput Then Return Nothing

        Try
            ' There is one slot per input with saved samples. The NaN fill marks inputs that
            ' the chosen method gave no value for.
            Dim l_Values() As Double = New Double(CType(Parent.NumInputsWithSavedSamples - 1, Integer)) {}

            For i As Integer = 0 To l_Values.Length - 1
                l_Values(i) = Double.NaN
            Next

            Select Case p_SensitivitySettings.CalculationMethod
                Case SensitivityTornadoFormat.RegressionCoefficients, SensitivityTornadoFormat.RegressionMappedValues, SensitivityTornadoFormat.ContributionToVariance
                    ' Contribution to variance orders the regression by Ssrfraction. Both
                    ' coefficient formats use Sss.
                    Dim l_OrderMethod As Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod = If(p_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ContributionToVariance, Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod.sssrFraction, Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod.stdBCoeff)
                    Dim l_StepwiseRegressionResults As Simulation.OutputSimResults.StepwiseRegressionResults = GetStepwiseRegressionResults(l_OrderMethod)

                    If Not l_StepwiseRegressionResults Is Nothing Then
                        If p_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.RegressionCoefficients Then
                            For Each l_RegressionCoeefficient As Simulation.OutputSimResults.StepwiseRegressionResults.RegressionCoeffs In l_StepwiseRegressionResults.Coeffs
                                l_Values(l_RegressionCoeefficient.InputIndex) = l_RegressionCoeefficient.StandardizedB
                            Next
                        ElseIf p_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.RegressionMappedValues Then
                            For Each l_RegressionCoeefficient As Simulation.OutputSimResults.StepwiseRegressionResults.RegressionCoeffs In l_StepwiseRegressionResults.Coeffs
                                l_Values(l_RegressionCoeefficient.InputIndex) = l_RegressionCoeefficient.Mapped
                            Next
                        Else
                            For Each l_RegressionCoeefficient As Simulation.OutputSimResults.StepwiseRegressionResults.RegressionCoeffs In l_StepwiseRegressionResults.Coeffs
                                l_Values(l_RegressionCoeefficient.InputIndex) = l_RegressionCoeefficient.SssrFraction
                            Next
                        End If
                    End If
                Case SensitivityTornadoFormat.ChangeInOutputStatistic
                    Dim l_ConditionalSensitivityResults As Simulation.OutputSimResults.ConditionalSensitivityResults() = GetConditionalSensitivityResults(p_SensitivitySettings.NumDivisions, p_SensitivitySettings.Statistic, p_SensitivitySettings.Percentile, Me.Context.SimulationResults.NumInputsWithSavedSamples)
                    If Not l_ConditionalSensitivityResults Is Nothing Then
                        For Each l_ConditionalSensitivity As Simulation.OutputSimResults.ConditionalSensitivityResults In l_ConditionalSensitivityResults
                            ' This is the swing of the output statistic across the input's
                            ' divisions; for example, 120 − 80 = 40.
                            l_Values(l_ConditionalSensitivity.InputIndex) = l_ConditionalSensitivity.MaxStat - l_ConditionalSensitivity.MinStat
                        Next
                    End If
                Case SensitivityTornadoFormat.CorrelationCoefficients
                    Dim l_CorrelationresultS() As Simulation.OutputSimResults.CorrelationResult = GetCorrelationResults()
                    If Not l_CorrelationresultS Is Nothing Then
                        For Each l_CorrelationResult As Simulation.OutputSimResults.CorrelationResult In l_CorrelationresultS
                            l_Values(l_CorrelationResult.InputIndex) = l_CorrelationResult.CorrCoeff
                        Next
                    End If
            End Select

            ' Any non-Nothing array passed for p_SortedInputIndices asks for sorted output.
            ' Its contents are ignored and it is replaced with the input indices in the
            ' returned order, so the returned values no longer line up with input indices.
            If Not p_SortedInputIndices Is Nothing Then
                ' OrderByDescending with this comparer sorts by absolute value, largest first.
                ' Ties put the higher input index first. NaN entries (inputs with no result)
                ' go last and keep ascending index order, because Double.CompareTo treats NaN
                ' as smaller than any number and equal to another NaN, and LINQ ordering is
                ' stable. Example: values {0.2, -0.5, 0.5, NaN} give indices {2, 1, 0, 3} and
                ' values {0.5, -0.5, 0.2, NaN}.
                Dim l_SortedSensitivities As List(Of KeyValuePair(Of Integer, Double)) = l_Values.Select(Function(x, i) New KeyValuePair(Of Integer, Double)(i, x)).OrderByDescending(Function(kv) kv, Comparer(Of KeyValuePair(Of Integer, Double)).Create(Function(kv1, kv2) SensitivitiesAndScenariosComparer(kv1.Value, kv2.Value, kv1.Key, kv2.Key))).ToList
                p_SortedInputIndices = l_SortedSensitivities.Select(Function(x) x.Key).ToArray
                Return l_SortedSensitivities.Select(Function(x) x.Value).ToArray
            Else
                Return l_Values
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetScenarioResults(ByVal p_ScenarioDefinition As ScenarioDefinition) As Simulation.OutputSimResults.ScenarioResults
        Return GetScenarioResults(p_ScenarioDefinition.IsPercentile, p_ScenarioDefinition.LowerBound, p_ScenarioDefinition.UpperBound)
    End Function

    Public Function GetScenarioResults(ByVal p_TargetsArePercentiles As Boolean, ByVal p_TargetMin As Double, ByVal p_TargetMax As Double) As Simulation.OutputSimResults.ScenarioResults
        If Not Me.IsOutputFunction Then Return Nothing

        Me.CheckForStaleCache()

        Try
            Dim l_ScenarioResults As Simulation.OutputSimResults.ScenarioResults = Nothing
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name & "_" & p_TargetsArePercentiles.ToString() & "_" & p_TargetMin.ToString() & "_" & p_TargetMax.ToString()

            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_ScenarioResults = CType(Me.m_CachedData.Item(l_Key), Simulation.OutputSimResults.ScenarioResults)
            Else
                l_ScenarioResults = CType(Me.m_NativeResults, Simulation.OutputSimResults).ScenarioAnalysis(p_TargetsArePercentiles, p_TargetMin, p_TargetMax)
                Me.m_CachedData.Add(l_Key, l_ScenarioResults)
            End If

            Return l_ScenarioResults
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetScenarioValues(ByVal p_ScenarioSettings As ScenarioSettings, ByVal p_SelectedScenario As Integer, Optional ByVal p_SignificanceThreshold As Double = 0.5, Optional ByRef p_SortedInputIndices() As Integer = Nothing) As Double()
        If Not Me.IsOutput Then Return Nothing

        Try
            Dim l_Values() As Double = New Double(CType(Parent.NumInputsWithSavedSamples - 1, Integer)) {}

            For i As Integer = 0 To l_Values.Length - 1
                l_Values(i) = Double.NaN
            Next

            Dim l_ScenarioDefinition As ScenarioDefinition = p_ScenarioSettings.Scenarios(p_SelectedScenario)
            ' If GetScenarioResults returns Nothing, calling Coeffs on it throws. The catch
            ' below then makes this method return Nothing as well.
            For Each l_ScenarioCoeff As Simulation.OutputSimResults.ScenarioResults.ScenarioCoeffs In GetScenarioResults(l_ScenarioDefinition.IsPercentile, l_ScenarioDefinition.LowerBound, l_ScenarioDefinition.UpperBound).Coeffs()
                ' The threshold applies to the absolute significance, so strongly negative
                ' inputs are kept too. Inputs below it stay NaN in the result.
                If Math.Abs(l_ScenarioCoeff.Significance) >= p_SignificanceThreshold Then
                    Select Case p_ScenarioSettings.DisplayMode
                        Case ScenarioDisplayMode.ActualValues
                            l_Values(l_ScenarioCoeff.InputIndex) = l_ScenarioCoeff.SubsetMedian
                        Case ScenarioDisplayMode.PercentileValues
                            l_Values(l_ScenarioCoeff.InputIndex) = l_ScenarioCoeff.SubsetMedianPercentile
                        Case ScenarioDisplayMode.InputSignificance
                            l_Values(l_ScenarioCoeff.InputIndex) = l_ScenarioCoeff.Significance
                    End Select
                End If
            Next

            If Not p_SortedInputIndices Is Nothing Then
                Dim l_SortedValues As List(Of KeyValuePair(Of Integer, Double)) = Nothing
                If p_ScenarioSettings.DisplayMode = ScenarioDisplayMode.InputSignificance Then
                    l_SortedValues = l_Values.Select(Function(x, i) New KeyValuePair(Of Integer, Double)(i, x)).OrderByDescending(Function(kv) kv, Comparer(Of KeyValuePair(Of Integer, Double)).Create(Function(kv1, kv2) SensitivitiesAndScenariosComparer(kv1.Value, kv2.Value, kv1.Key, kv2.Key))).ToList
                Else
                    Dim l_OriginalScenarioSettingscenarioDisplayMode As ScenarioDisplayMode = p_ScenarioSettings.DisplayMode
                    ' The shared settings object is switched to InputSignificance for the
                    ' nested call and restored on the next line. The nested call passes
                    ' Nothing for the indices, so it returns unsorted significance values and
                    ' does not recurse again.
                    p_ScenarioSettings.DisplayMode = ScenarioDisplayMode.InputSignificance
                    Dim l_SignificanceValues() As Double = GetScenarioValues(p_ScenarioSettings, p_SelectedScenario, p_SignificanceThreshold, Nothing)
                    p_ScenarioSettings.DisplayMode = l_OriginalScenarioSettingscenarioDisplayMode
                    ' Outside significance mode, rows are ranked by the significance of their
                    ' input, not by the displayed median or percentile. Inputs below the
                    ' threshold have NaN significance and therefore sort last.
                    l_SortedValues = l_Values.Select(Function(x, i) New KeyValuePair(Of Integer, Double)(i, x)).OrderByDescending(Function(kv) kv, Comparer(Of KeyValuePair(Of Integer, Double)).Create(Function(kv1, kv2) SensitivitiesAndScenariosComparer(l_SignificanceValues(kv1.Key), l_SignificanceValues(kv2.Key), kv1.Key, kv2.Key))).ToList
                End If
                p_SortedInputIndices = l_SortedValues.Select(Function(x) x.Key).ToArray
                Return l_SortedValues.Select(Function(x) x.Value).ToArray
            Else
                Return l_Values
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This orders by absolute value and falls back to the index on ties, so the sort order is
    ''' fully determined.
    ''' </summary>
    Private Function SensitivitiesAndScenariosComparer(ByVal p_Value1 As Double, ByVal p_Value2 As Double, ByVal p_Index1 As Integer, ByVal p_Index2 As Integer) As Integer
        Dim l_AbsValue1 As Double = Math.Abs(p_Value1)
        Dim l_AbsValue2 As Double = Math.Abs(p_Value2)
        If l_AbsValue1 = l_AbsValue2 Then
            Return p_Index1.CompareTo(p_Index2)
        Else
            Return l_AbsValue1.CompareTo(l_AbsValue2)
        End If
    End Function

#End Region

#Region " Six Sigma "

    Public ReadOnly Property SixSigmaParameters() As DT.Simulation.SixSigmaParams?
        Get
            ' Six sigma parameters are read only for exact SimulatedOutput instances.
            If Not Me.IsOutputFunction Then Return Nothing
            Dim l_Params As DT.Simulation.SixSigmaParams = CType(Me.NativeOutput, DT.Simulation.Excel.Output).SixSigmaParams
            ' Parameters are returned when at least one of LSL, Target or USL is set. Nothing
            ' is returned only when all three are NaN.
            If Double.IsNaN(l_Params.LSL) AndAlso Double.IsNaN(l_Params.Target) AndAlso Double.IsNaN(l_Params.USL) Then Return Nothing
            Return l_Params
        End Get
    End Property

    Public ReadOnly Property SixSigmaStatistics() As DT.Simulation.SixSigmaStatistics?
        Get
            ' The six sigma statistics only apply to output functions
            If Not Me.IsOutputFunction Then Return Nothing

            ' If user hasn't set spec limits, six sigma statistics don't apply
            If Not Me.SixSigmaParameters.HasValue Then Return Nothing

            ' We can compute six sigma statistics, so do so
            Me.CheckForStaleCache()

            Try
                Dim l_SixSigmaStatistics As New DT.Simulation.SixSigmaStatistics?
                Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name

                If Me.m_CachedData.ContainsKey(l_Key) Then
                    l_SixSigmaStatistics = CType(Me.m_CachedData.Item(l_Key), DT.Simulation.SixSigmaStatistics)
                Else
                    l_SixSigmaStatistics = CType(Me.m_NativeResults, Simulation.OutputSimResults).SixSigmaStatistics()
                    Me.m_CachedData.Add(l_Key, l_SixSigmaStatistics)
                End If

                Return l_SixSigmaStatistics
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

#End Region

#Region " PDF "

    Public ReadOnly Property PDFFormula(Optional ByVal p_LocalFormat As Boolean = False) As String
        Get
            Try
                'input only 
                If Me.IsOutput Then Return Nothing
                ' PDF formulas exist only for inputs, and only per simulation index.
                Dim l_ForumulaString As String = Me.NativeInput.PdfFormulaLocal(Me.m_SimIndex)
                If l_ForumulaString Is Nothing Then Return Nothing
                If p_LocalFormat Then Return l_ForumulaString
                ' The formula is translated from Excel's local syntax into US syntax when the
                ' caller asks for the non-local form.
                Return Me.Context.ExcelLocalization.TranslateSimpleFormula(l_ForumulaString, DT.XLUtil.TranslateFormulaMode.LocalToUS)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property PDFFormulaDescription() As String
        Get
            Me.CheckForStaleCache()

            Dim l_PDFFormulaDescription As String
            Dim l_Key As String = System.Reflection.MethodBase.GetCurrentMethod().Name

            If Me.m_CachedData.ContainsKey(l_Key) Then
                l_PDFFormulaDescription = CType(Me.m_CachedData.Item(l_Key), String)
            Else
                Dim l_Description As String = Nothing
                Try
                    Dim l_PdfFormula As String = Me.PDFFormula(True)
                    ' Throwing here sends a missing formula to the same Nothing result as a
                    ' parse failure.
                    If l_PdfFormula Is Nothing Then Throw New Exception
                    Dim l_PdfRiskDistributionDefinition As RiskDistributionDefinition = _
                        New RiskDistributionDefinition(Me.Context, Me.ExcelCell, l_PdfFormula, False, Nothing, False)
                    ' Date inputs are reparameterized before display, so that the description
                    ' uses date mode.
                    If Me.NativeInput.DateFlag = DT.Native.TriBool.yes Then
                        l_PdfRiskDistributionDefinition = l_PdfRiskDistributionDefinition.ReparameterizeDateMode(True)
                    End If
                    l_Description = l_PdfRiskDistributionDefinition.DisplayFunction
                Catch ex As Exception
                    l_Description = Nothing
                End Try

                ' A failed description is cached as Nothing. ContainsKey then stays true, so
                ' no retry is made until the cache goes stale.
                Me.m_CachedData.Add(l_Key, l_Description)
                l_PDFFormulaDescription = l_Description
            End If

            Return l_PDFFormulaDescription
        End Get
    End Property

#End Region

#Region " Outputs "

    Public ReadOnly Property OutputConvergenceLevel() As Integer
        Get
            Return m_NativeResults.ConvergenceLevel
        End Get
    End Property

    Public Overridable Function GetBaseValue() As Double
        Return Galvator.DT.XLUtil.XLRange.CellToDouble(Me.ExcelCell, Double.NaN)
    End Function

    Public Function GetChangeValue(ByVal p_Iteration As Integer) As Double
        Dim l_Base As Double = Me.GetBaseValue()

        ' This is the sample minus the cell's current value; for example, 120 − 100 = 20.
        Return Me.GetSampleValue(p_Iteration) - l_Base
    End Function

    Public Function GetPercentChange(ByVal p_Iteration As Integer) As Double
        Dim l_Base As Double = Me.GetBaseValue()

        ' This is a fraction, not a percentage: a sample of 120 against a base of 100 gives
        ' 0.2. A zero base gives infinity or NaN from Double division instead of an exception.
        Return (Me.GetSampleValue(p_Iteration) - l_Base) / l_Base
    End Function

#End Region


#Region " Summary table field names "

    ''' <summary>Names of the distribution statistic columns of the results summary table (the RiskFieldCommonType names).</summary>
    Public NotInheritable Class DistributionFieldNames
        Public Const Minimum As String = "Minimum", Maximum As String = "Maximum", Mean As String = "Mean", Mode As String = "Mode",
                     Median As String = "Median", StdDeviation As String = "StdDeviation", Variance As String = "Variance",
                     Skewness As String = "Skewness", Kurtosis As String = "Kurtosis", LPercentile As String = "LPercentile",
                     UPercentile As String = "UPercentile"
    End Class

    ''' <summary>Names of the count columns of the results summary table (the RiskFieldCommonType names).</summary>
    Public NotInheritable Class OtherFieldNames
        Public Const Errors As String = "Errors", FilteredValues As String = "FilteredValues"
    End Class

    ''' <summary>Names of the six sigma columns of the results summary table.</summary>
    Public NotInheritable Class SixSigmaFieldNames
        Public Const CapabilityIndex As String = "CapabilityIndex", CapabilityIndexMin As String = "CapabilityIndexMin",
                     CapabilityIndexModified As String = "CapabilityIndexModified", Cp As String = "Cp", CpkLower As String = "CpkLower",
                     CpkUpper As String = "CpkUpper", DefectsPerMillion As String = "DefectsPerMillion", K As String = "K",
                     LowerXBound As String = "LowerXBound", PNC As String = "PNC", PNCLower As String = "PNCLower", PNCUpper As String = "PNCUpper",
                     PPMLower As String = "PPMLower", PPMUpper As String = "PPMUpper", SigmaLevel As String = "SigmaLevel",
                     UpperXBound As String = "UpperXBound", YV As String = "YV", ZLower As String = "ZLower", ZUpper As String = "ZUpper"
    End Class

#End Region

End Class
