Imports Galvator.DT
Imports Galvator.DT.Core

''' <summary>
''' A collection of all the fits attempted in a fit.
''' </summary>
Partial Public Class FitResultCollection
    Implements IReadOnlyCollection(Of FitResult)
    Private m_Context As RiskContext

    Private m_FitResults As New List(Of FitResult) 'Immutable after the constructor.
    Private m_FitDefinitionClone As FitDefinition 'Immutable after the constructor.  Always read only.
    Private m_FitInput As FitInput 'Immutable after the constructor.
    Private m_BootstrapEnabled As Boolean 'Immutable after the constructor.
    Private m_BootstrapConfidenceLevel As Double 'Immutable after the constructor.
    Private m_BootstrapNumResamples As Integer 'Immutable after the constructor.
    Private m_LinkedFunctionsAllowed As Boolean 'Immutable after the constructor.
    Private m_LiveFunctionsAllowed As Boolean 'Immutable after the constructor.

    Friend Sub New(p_Context As RiskContext, p_FitInput As FitInput, p_UpdatingLinkedFit As Boolean, p_FitDefinition As FitDefinition)
        m_Context = p_Context
        ' BestFit and the Live format read from this stored definition, not from p_FitDefinition.
        m_FitDefinitionClone = p_FitDefinition.MakeReadOnlyClone
        m_FitInput = p_FitInput

        'Bootstrap Enabled is weird...
        'If the input data is samples, then we read bootstrap params from the fit definition.
        'Otherwise (meaning the input data is density), then bootstrap is never enabled,
        'and we return NaN for the various confidence levels and zero for num resamples.
        m_BootstrapEnabled = False
        m_BootstrapConfidenceLevel = Double.NaN
        m_BootstrapNumResamples = 0
        Dim dataType = p_FitInput.DataType
        ' Bootstrap settings are taken only for sample data types and only when this is not a
        ' linked-fit update. In every other case the fields keep False, NaN and 0, which the
        ' Bootstrap properties then report.
        If (Not p_UpdatingLinkedFit) And p_FitDefinition.BootstrapEnabled And _
            ((dataType = FitDataType.ContinuousSamples) Or _
             (dataType = FitDataType.DiscreteSamples) Or _
             (dataType = FitDataType.CountedDiscreteSamples)) Then
            m_BootstrapEnabled = p_FitDefinition.BootstrapEnabled
            m_BootstrapConfidenceLevel = p_FitDefinition.BootstrapConfidenceLevel
            m_BootstrapNumResamples = p_FitDefinition.BootstrapNumResamples
        End If

        'Linked and Live Functions Allowed
        If m_Context.PackFeatureIsLicensed(Galvator.DT.Core.PackFeature.GraphingModule) Then
            ' Linked functions need only a data range, on top of the licensed feature.
            m_LinkedFunctionsAllowed = p_FitDefinition.DataRange IsNot Nothing

            'Updated such that Excel Fit (Live) permitted for FitAsDistributions fits.
            m_LiveFunctionsAllowed = _
                (p_FitDefinition.DataRange IsNot Nothing) And _
                (p_FitDefinition.ChiSqBinArrangement = ChiSqBinArrangement.EqualProbabilities) And _
                (p_FitDefinition.ChiSqBinCount = -1) And _
                (p_FitDefinition.FilterType = FitFilterType.Off) And _
                (p_FitDefinition.FitMethod = FitMethod.EstimatedParameters)
        Else
            m_LinkedFunctionsAllowed = False
            m_LinkedFunctionsAllowed = False
        End If
    End Sub

    Friend Sub AddResult(p_FitResult As FitResult)
        m_FitResults.Add(p_FitResult)
    End Sub

    Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of FitResult).Count
        Get
            Count = m_FitResults.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of valid fits.
    ''' </summary>
    Public ReadOnly Property CountValid As Integer
        Get
            Return m_FitResults.Where(Function(x) _
                           x.ValidFit).Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of FitResult) Implements IEnumerable(Of FitResult).GetEnumerator
        Return m_FitResults.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_FitResults.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns the best valid fit result for the requested fit statistic.
    ''' </summary>
    ''' <param name="p_FitStatistic">Test statistic for selecting the best fit.
    ''' When omitted, the default Best Fit Selector Statistic is used,
    ''' according to <seealso cref="FitDefinition.BestFitSelectorStatistic"/>.
    ''' </param>
    ''' <returns>The best fit result, or Nothing if there are no valid fit results.</returns>
    Public Function BestFit(Optional p_FitStatistic As FitStatistic = FitStatistic.None) As FitResult
        Dim tStatistic = p_FitStatistic
        ' None means the BestFitSelectorStatistic of the stored fit definition is used.
        If tStatistic = FitStatistic.None Then
            tStatistic = m_FitDefinitionClone.BestFitSelectorStatistic
        End If

        'Get a list of all valid fits
        Dim tFits As New List(Of FitResult)
        For Each tFit In m_FitResults
            If tFit.ValidFit Then
                ' Fits with no value for this statistic are dropped here, so the comparator below
                ' can dereference TestStatistic without a null check.
                If tFit.TestStatistic(tStatistic) IsNot Nothing Then
                    tFits.Add(tFit)
                End If
            End If
        Next

        'Sort the fits
        If tFits.Count = 0 Then
            'No valid fits: Return nothing
            Return Nothing
        Else
            ' AvLogL is the only statistic where a larger value means a better fit.
            Dim tIsAvLogL = tStatistic = FitStatistic.AvLogL 'AvLogL is maximized, everything else is minimized
            tFits.Sort(
                Function(x, y)
                    Dim tTestValueX As Double = x.TestStatistic(tStatistic).TestValue
                    Dim tTestValueY As Double = y.TestStatistic(tStatistic).TestValue
                    ' NaN is checked before infinity, so the final order is finite values, then
                    ' infinite values, then NaN. Any two NaN values compare equal, and so do any
                    ' two infinite values, whatever their signs.
                    If Double.IsNaN(tTestValueX) Or Double.IsNaN(tTestValueY) Then
                        'NaN values go to the end of the list
                        If Double.IsNaN(tTestValueX) And Double.IsNaN(tTestValueY) Then
                            Return 0
                        Else
                            Return If(Double.IsNaN(tTestValueX), 1, -1)
                        End If
                    ElseIf Double.IsInfinity(tTestValueX) Or Double.IsInfinity(tTestValueY) Then
                        'Infinite values go after the finite ones
                        If Double.IsInfinity(tTestValueX) And Double.IsInfinity(tTestValueY) Then
                            Return 0
                        Else
                            Return If(Double.IsInfinity(tTestValueX), 1, -1)
                        End If
                    Else
                        ' Two finite values are ordered ascending, so the lowest AIC, BIC, ChiSq,
                        ' KS, AD or RMSError comes first. The -1 factor reverses this for AvLogL,
                        ' so the highest comes first. For example, AIC values 10.2, 8.7 and NaN
                        ' sort as 8.7, 10.2, NaN, and 8.7 is the best fit.
                        Return Math.Sign(tTestValueX - tTestValueY) * If(tIsAvLogL, -1, 1)
                    End If
                End Function)
            ' The list is not empty here, so this always returns the first sorted fit.
            Dim tBestFit = tFits.FirstOrDefault
            Return If(tBestFit IsNot Nothing AndAlso tBestFit.ValidFit, tBestFit, Nothing)
        End If
    End Function

    ''' <summary>
    ''' The result for the specified fit distribution, by name.
    ''' Case is sensitive.
    ''' Returns Nothing if the fit distribution was not attempted.
    ''' </summary>
    Default Public ReadOnly Property ItemByFitName(p_FitName As String) As FitResult
        Get
            For Each tFit In m_FitResults
                ' The first result with a matching name wins if more than one has the same name.
                If tFit.FitName = p_FitName Then
                    Return tFit
                End If
            Next

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns a value from the UDF arguments "Selector", which can be a fit statistic (such as "AIC" or "Best AIC")
    ''' or a distribution name (such as 'Normal').
    ''' </summary>
    Public ReadOnly Property ItemByUDFSelector(p_UDFSelector As String) As FitResult
        Get
            'The Selector is either a fit statistic (e.g. "AIC" or "Best AIC") or a distribution name
            Dim tFitStatistic As FitStatistic = FitTestStatistic.ParseFitStatisticUDFArgument(p_UDFSelector, True)
            If tFitStatistic <> FitStatistic.None Then
                ' BestFit returns Nothing when no fit is valid for this statistic.
                Return BestFit(tFitStatistic)
            Else
                ' The quotes are stripped so that the argument matches the FitName of a result.
                Return Me.ItemByFitName(StringUtil.RemoveSurroundingQuotes(p_UDFSelector, False))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Sorts the fit results based on the specified test statistic.
    ''' Invalid fits and fits for which the test statistic is NaN are sorted to the end of the list,
    ''' in either ascending or descending order depending on p_IsAscending.
    ''' <para>If the test statistic is AvLogL, fits are sorted from highest to lowest when p_IsAscending is set to false.</para>
    ''' </summary>
    ''' <param name="p_FitStatistic">The fit statistic by which to sort the fit test results.</param>
    ''' <param name="p_IsAscending">When true, sorts in ascending order with best at the end of the list;
    ''' when false, sorts in descending order with best at the start of the list.</param>
    Public Sub Sort(p_FitStatistic As FitStatistic, p_IsAscending As Boolean)
        ' This reorders m_FitResults in place, which changes the enumeration order and the values
        ' that IndexOf returns.
        m_FitResults.Sort(
            Function(x, y)
                Dim tFitStatisticX As FitTestStatistic = x.TestStatistic(p_FitStatistic)
                Dim tFitStatisticY As FitTestStatistic = y.TestStatistic(p_FitStatistic)
                ' A missing statistic is treated as NaN, so fits without it are placed with the
                ' NaN values.
                Dim tTestValueX As Double = If((tFitStatisticX IsNot Nothing), tFitStatisticX.TestValue, Double.NaN)
                Dim tTestValueY As Double = If((tFitStatisticY IsNot Nothing), tFitStatisticY.TestValue, Double.NaN)
                Dim tAscending As Boolean = p_IsAscending

                'Replace +/-inf with +inf when ascending and with -inf when descending.
                If Double.IsInfinity(tTestValueX) Then tTestValueX = If(tAscending, Double.PositiveInfinity, Double.NegativeInfinity)
                If Double.IsInfinity(tTestValueY) Then tTestValueY = If(tAscending, Double.PositiveInfinity, Double.NegativeInfinity)

                'Ascending -> In way, True = -1
                'Descending -> Out way, True = +1
                If Double.IsNaN(tTestValueX) And Double.IsNaN(tTestValueY) Then
                    'Item x eq item y due to both NaN
                    Return 0
                ElseIf Double.IsNaN(tTestValueX) Then
                    'Item x goes after item y because x is NaN
                    Return 1
                ElseIf Double.IsNaN(tTestValueY) Then
                    'Item y goes after item x because y is NaN
                    Return -1
                ElseIf tTestValueX > tTestValueY Then
                    'Item x is "greater than" item y because x is larger (more positive) value
                    Return If(tAscending, 1, -1)
                ElseIf tTestValueX < tTestValueY Then
                    'Item y is "greater than" item x because y is larger (more positive) value
                    Return If(tAscending, -1, 1)
                Else
                    'Item x (numerically) equals item y.
                    Return 0
                End If
            End Function)
    End Sub

    ''' <summary>
    ''' Gets the index of the specified FitResult object. For internal use only. 
    ''' </summary>
    Public ReadOnly Property IndexOf(p_Item As FitResult) As Integer
        Get
            ' This returns -1 when the item is not in the collection.
            Return m_FitResults.IndexOf(p_Item)
        End Get
    End Property

    ''' <summary>
    ''' The fit definition that produced the results held in this collection.
    ''' This is a clone and is therefore read only.
    ''' </summary>
    Public ReadOnly Property FitDefinition As FitDefinition
        Get
            Return m_FitDefinitionClone
        End Get
    End Property

    ''' <summary>
    ''' Fit Input - the definition of the dataset from which this result collection was derived
    ''' </summary>
    Public ReadOnly Property FitInput As FitInput
        Get
            Return m_FitInput
        End Get
    End Property

    ''' <summary>
    ''' Was bootstrapping requested for this fit results collection?
    ''' </summary>
    Public ReadOnly Property BootstrapEnabled As Boolean
        Get
            Return m_BootstrapEnabled
        End Get
    End Property

    ''' <summary>
    ''' The confidence level used int boot strap, NaN if not applicable.
    ''' </summary>
    Public ReadOnly Property BootstrapConfidenceLevel As Double
        Get
            Return m_BootstrapConfidenceLevel
        End Get
    End Property

    ''' <summary>
    ''' The number of resamples used in bootstrap, 0 if bootstrap was not applicable
    ''' </summary>
    Public ReadOnly Property BootstrapNumResamples As Integer
        Get
            Return m_BootstrapNumResamples
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the Linked Fit functions are allowed for this result.
    ''' </summary>
    Public ReadOnly Property LinkedFunctionsAllowed As Boolean
        Get
            Return m_LinkedFunctionsAllowed
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the Live Fit Functions are allowed for this result.
    ''' </summary>
    Public ReadOnly Property LiveFunctionsAllowed As Boolean
        Get
            Return m_LiveFunctionsAllowed
        End Get
    End Property

    Public ReadOnly Property FitStatisticList As IEnumerable(Of FitStatistic)
        Get
            Dim tList As New List(Of FitStatistic)
            If Me.FitStatisticIsRelevant(FitStatistic.AIC) Then tList.Add(FitStatistic.AIC)
            If Me.FitStatisticIsRelevant(FitStatistic.BIC) Then tList.Add(FitStatistic.BIC)
            If Me.FitStatisticIsRelevant(FitStatistic.ChiSq) Then tList.Add(FitStatistic.ChiSq)
            If Me.FitStatisticIsRelevant(FitStatistic.KolmogorovSmirnov) Then tList.Add(FitStatistic.KolmogorovSmirnov)
            If Me.FitStatisticIsRelevant(FitStatistic.AndersonDarling) Then tList.Add(FitStatistic.AndersonDarling)
            If Me.FitStatisticIsRelevant(FitStatistic.AvLogL) Then tList.Add(FitStatistic.AvLogL)
            If Me.FitStatisticIsRelevant(FitStatistic.RMSError) Then tList.Add(FitStatistic.RMSError)

            Return tList
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the specified fit statistic is valid for the current data type of this result collection
    ''' </summary>
    Public ReadOnly Property FitStatisticIsRelevant(p_Statistic As FitStatistic) As Boolean
        Get
            Return FitTestStatistic.FitStatisticIsRelevant(m_FitInput.DataType, p_Statistic)
        End Get
    End Property

    ''' <summary>
    ''' Gets the valid Default Fit Statistic for the current data type of this result collection
    ''' </summary>
    Public ReadOnly Property DefaultFitStatistic As FitStatistic
        Get
            Return FitTestStatistic.DefaultFitStatistic(m_FitInput.DataType)
        End Get
    End Property

 
    ''' <summary>
    ''' Uses the FitFunctionOptions to generate a UDF for this collection.
    ''' The result can be a linked or live UDF.
    ''' The selector statistic (AIC, Best AIC) or distribution name is in the FitFunctionOptions object.
    ''' Use this method to generate linked fit and live fit UDFs.
    ''' Use distribution functions to generate distribution UDFs.
    ''' </summary>
    ''' <param name="p_FunctionOptions">Defines the fit result for which the UDF is created, the UDF format, and other options.</param>
    ''' <returns>The UDF text (with no leading "=" sign), or "#NAME?" if the function cannot be constructed.</returns>
    Public Function ConstructLocalFitFunction(p_FunctionOptions As FitFunctionOptions) As String
        'Find the fit result
        Dim tResult As FitResult
        ' With no selector statistic, the result is looked up by FitName. Otherwise the best fit
        ' for that statistic is used.
        If p_FunctionOptions.SelectorStatistic = FitStatistic.None Then
            tResult = Me.ItemByFitName(p_FunctionOptions.FitName)
        Else
            tResult = Me.BestFit(p_FunctionOptions.SelectorStatistic)
        End If
        ' This returns the Excel error text instead of throwing when no matching or valid fit
        ' exists.
        If tResult Is Nothing Then Return "#NAME?"

        'Construct the function
        Select Case p_FunctionOptions.Format
            Case FitFunctionFormat.Linked, FitFunctionFormat.Standard
                'Get the distribution function and strip the closing parenthesis from the fitted functions.
                'The larger FitFunction (Linked/Value) will have the terminating parenthesis added as part of the "Risk" function name addition.
                'This also saves us moving the localization-dependent terminating parenthesis to language neutral format.
                Dim tFunc = tResult.DistributionFunction(True) 'name is callback (FitName third arg)
                ' The closing parenthesis is removed so that the RiskFit and RiskName arguments
                ' can be appended inside the same call. It is added back once, at the end of this
                ' branch.
                tFunc = StringUtil.RemoveTrailingString(tFunc, ")")

                If p_FunctionOptions.Format = FitFunctionFormat.Linked Then
                    'Construct the RiskFit function to be wrapped: RiskFit("Data" [,fit name | statistic])
                    Dim tArgs As New List(Of String)
                    tArgs.Add(StringUtil.SurroundInQuotes(m_FitInput.Name))
                    If p_FunctionOptions.SelectorStatistic = FitStatistic.None Then
                        ' A double quote inside the fit name is doubled so that it stays a literal
                        ' inside the quoted formula argument. For example, My"Dist becomes
                        ' "My""Dist".
                        tArgs.Add(StringUtil.SurroundInQuotes(Replace(tResult.FitName, """", """""")))
                    Else
                        tArgs.Add(FitTestStatistic.FitStatisticUDFArgument(p_FunctionOptions.SelectorStatistic, True))
                    End If
                    Dim tRiskFit = Galvator.DT.XLUtil.FormulaUtil.ConstructLocalFunction(m_Context, "RiskFit", tArgs, True)
                    ' The localized list separator is used because this text is written into a
                    ' formula in the user's Excel language.
                    tFunc = tFunc & m_Context.ExcelLocalization.ListSeparator & tRiskFit
                End If
                'RiskName("datasetname")
                Dim tDatasetNameEscapedQuotes = Trim(m_FitInput.Name)
                ' Double quotes in the dataset name become apostrophes rather than doubled quotes.
                ' For example, A"B becomes "A'B" in RiskName.
                tDatasetNameEscapedQuotes = Replace(tDatasetNameEscapedQuotes, """", "'")
                'Do not localize the token names
                tFunc += m_Context.ExcelLocalization.ListSeparator &
                    "RiskName(" & StringUtil.SurroundInQuotes(tDatasetNameEscapedQuotes) & ")"
                ' This is the single closing parenthesis that matches the one removed from tFunc
                ' above.
                tFunc += ")"
                Return tFunc
            Case FitFunctionFormat.Live
                'Construct the distribution function
                If p_FunctionOptions.SelectorStatistic = FitStatistic.None Then
                    ' With no selector, the live function names the fitted distribution type. With
                    ' a selector, the type is left as Nothing and the statistic is passed instead.
                    Return m_FitDefinitionClone.ConstructRiskFitDistributionFunction(FitStatistic.None, True,
                                      m_Context.ExcelApplication.ActiveWorkbook, tResult.FittedDistributionType, Nothing)
                Else
                    Return m_FitDefinitionClone.ConstructRiskFitDistributionFunction(p_FunctionOptions.SelectorStatistic,
                                      True, m_Context.ExcelApplication.ActiveWorkbook, Nothing, Nothing)
                End If
            Case Else
                ' Only the Linked, Value and Live formats are handled.
                Throw New ArgumentOutOfRangeException("Format")
        End Select
    End Function

End Class

''' <summary>
''' Summary of a fit test statistic for a given distribution and selection statistic.
''' </summary>
Public Class FitTestStatistic

    Private m_FitResult As FitResult
    Private m_FitStatistic As FitStatistic
    Private m_TestValue As Double

    Private m_BootstrapSupported As Boolean
    Private m_BootstrapHasSomeBadValues As Boolean
    Private m_BootstrapDataSnapshot As Native.DataSnapshot
    Private m_PValue As Double

    Private m_TempData As Double() '  A temp array for the bootstrap values used to build the bootstrap snapshot.

    ''' <summary>
    ''' Returns the string value used as the argument for Selector or FitStatistic
    ''' that identifies the specified fit statistic in FitAsDistribution
    ''' </summary>
    ''' <param name="p_FitStatistics">The fit statistic name to convert</param>
    ''' <param name="p_IncludeSurroundingQuotes">true to include surrounding quotes; false to omit quotes</param>
    Public Shared Function FitStatisticUDFArgument(p_FitStatistics As FitStatistic, Optional p_IncludeSurroundingQuotes As Boolean = True) As String
        Dim tStr As String
        Select Case p_FitStatistics
            Case FitStatistic.ChiSq : tStr = "ChiSq"
            Case FitStatistic.KolmogorovSmirnov : tStr = "KS"
            Case FitStatistic.AndersonDarling : tStr = "AD"
            Case FitStatistic.RMSError : tStr = "RMSErr"
            Case FitStatistic.AIC : tStr = "AIC"
            Case FitStatistic.BIC : tStr = "BIC"
            Case FitStatistic.AvLogL : tStr = "AvLogL"
            ' None and any unlisted statistic throw, so callers must pass a real statistic.
            Case Else : Throw New ArgumentOutOfRangeException("FitStatistic")
        End Select
        If p_IncludeSurroundingQuotes Then tStr = """" & tStr & """"
        Return tStr
    End Function

    ''' <summary>
    ''' Parses the string from the fit UDF for a FitStatistic, such as the selector 
    ''' Returns the selected fit statistic, or returns FitStatistic.None if the UDFText does not specify a fit statistic.
    ''' </summary>
    ''' <param name="p_UDFText">The UDF String, such as "Best AIC", "AIC", "ChiSq", etc.</param>
    ''' <param name="p_IncludesSurroundingQuotes">Whether UDFText includes quotes surrounding the UDF (e.g. """AIC""") or not (e.g. "AIC").</param>
    ''' <returns>The UDF text converted to the corresponding fit statistic, of FitStatistic.None if the text does not represent a fit statistic</returns>
    Public Shared Function ParseFitStatisticUDFArgument(p_UDFText As String, p_IncludesSurroundingQuotes As Boolean) As FitStatistic
        If p_IncludesSurroundingQuotes Then
            ' When quotes are required but absent, the text is treated as a distribution name
            ' rather than a statistic.
            If Not StringUtil.HasSurroundingQuotes(p_UDFText) Then Return FitStatistic.None
            p_UDFText = StringUtil.RemoveSurroundingQuotes(p_UDFText, False)
        End If
        ' UCase makes the match case-insensitive. AvLogL has no BEST form, unlike the other
        ' statistics.
        Select Case UCase(p_UDFText)
            Case "BEST CHISQ", "BEST CHI-SQ", "CHI-SQ", "CHISQ" : Return FitStatistic.ChiSq
            Case "BEST AD", "BEST A-D", "A-D", "AD" : Return FitStatistic.AndersonDarling
            Case "BEST KS", "BEST K-S", "K-S", "KS" : Return FitStatistic.KolmogorovSmirnov
            Case "BEST RMSERR", "RMSERR", "RMSERROR" : Return FitStatistic.RMSError
            Case "BEST AIC", "AIC" : Return FitStatistic.AIC
            Case "BEST BIC", "BIC" : Return FitStatistic.BIC
            Case "AVLOGL", "AV.LOGL", "AV. LOGL", "AV LOGL" : Return FitStatistic.AvLogL
            Case Else : Return FitStatistic.None
        End Select
    End Function

    Public Shared Function FitStatisticIsRelevant(p_DataType As FitDataType, p_Statistic As FitStatistic) As Boolean
        Select Case p_Statistic
            ' ChiSq, AIC, BIC and AvLogL apply only to sample data. RMSError applies only to
            ' density or cumulative points.
            Case FitStatistic.ChiSq : Return (p_DataType = FitDataType.ContinuousSamples) Or (p_DataType = FitDataType.DiscreteSamples) Or (p_DataType = FitDataType.CountedDiscreteSamples)
            Case FitStatistic.KolmogorovSmirnov : Return (p_DataType = FitDataType.ContinuousSamples)
            Case FitStatistic.AndersonDarling : Return (p_DataType = FitDataType.ContinuousSamples)
            Case FitStatistic.RMSError : Return (p_DataType = FitDataType.NormalizedDensityPoints) Or (p_DataType = FitDataType.UnnormalizedDensityPoints) Or (p_DataType = FitDataType.CumulativePoints)
            Case FitStatistic.AIC : Return (p_DataType = FitDataType.ContinuousSamples) Or (p_DataType = FitDataType.DiscreteSamples) Or (p_DataType = FitDataType.CountedDiscreteSamples)
            Case FitStatistic.BIC : Return (p_DataType = FitDataType.ContinuousSamples) Or (p_DataType = FitDataType.DiscreteSamples) Or (p_DataType = FitDataType.CountedDiscreteSamples)
            Case FitStatistic.AvLogL : Return (p_DataType = FitDataType.ContinuousSamples) Or (p_DataType = FitDataType.DiscreteSamples) Or (p_DataType = FitDataType.CountedDiscreteSamples)
            ' None is never relevant. An unknown statistic throws instead of returning False.
            Case FitStatistic.None : Return False
            ' The fit library computes no Shapiro or Hannan-Quinn value (FitResult stores none), so
            ' no data type can rank by them.
            Case FitStatistic.Shapiro, FitStatistic.HannanQuinn : Return False
            Case Else : Throw New ArgumentOutOfRangeException("Statistic")
        End Select
    End Function

    Public Shared Function DefaultFitStatistic(p_DataType As FitDataType) As FitStatistic
        Select Case p_DataType
            Case FitDataType.ContinuousSamples : Return FitStatistic.AIC
            Case FitDataType.DiscreteSamples : Return FitStatistic.AIC
            Case FitDataType.CountedDiscreteSamples : Return FitStatistic.AIC
            Case FitDataType.UnnormalizedDensityPoints : Return FitStatistic.RMSError
            Case FitDataType.NormalizedDensityPoints : Return FitStatistic.RMSError
            Case FitDataType.CumulativePoints : Return FitStatistic.RMSError
            ' Every data type handled above has a default: AIC for sample data and RMSError for
            ' point data.
            Case Else : Throw New ArgumentOutOfRangeException("DataType")
        End Select
    End Function

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_FitStatistic">The fit test statistic.</param>
    ''' <param name="p_FitResultPtr">The pointer resulting from a call to the LibContext's LCFitDistribution_fr method</param>
    Public Sub New(p_FitResult As FitResult, p_FitStatistic As FitStatistic, p_FitResultPtr As IntPtr)
        m_FitResult = p_FitResult
        m_FitStatistic = p_FitStatistic
        m_TestValue = Core.FitLib.ResultGetTestValue(p_FitResultPtr, p_FitStatistic)
        ' Only ChiSq, KS and AD get a bootstrap distribution. For every other statistic, PValue
        ' stays NaN.
        m_BootstrapSupported = _
            (m_FitStatistic = Main.FitStatistic.ChiSq) Or _
            (m_FitStatistic = Main.FitStatistic.KolmogorovSmirnov) Or _
            (m_FitStatistic = Main.FitStatistic.AndersonDarling)
        m_PValue = Double.NaN
    End Sub

    ''' <summary>
    ''' Must be called first by fit code before doing any of its bootstrap work.
    ''' </summary>
    Friend Sub Bootstrap_Initialize(p_NumResamples As Integer)
        ' Unsupported statistics never allocate m_TempData, so the other Bootstrap_ methods return
        ' early for them as well.
        If Not m_BootstrapSupported Then Return

        'Setup for bootstrapping stuff.
        m_TempData = New Double(p_NumResamples - 1) {}
    End Sub

    ''' <summary>
    ''' Collects the next value and notes whether it is bad (not finite).
    ''' </summary>
    ''' <param name="p_FitResultPtr">the pointer output from LCFitDistribution_fr</param>
    Friend Sub Bootstrap_SetDataValue(p_IterationIndex As Integer, p_FitResultPtr As IntPtr)
        If Not m_BootstrapSupported Then Return

        Dim tX = Core.FitLib.ResultGetTestValue(p_FitResultPtr, m_FitStatistic)
        ' Once set, this flag is never cleared for this statistic.
        If Not DoubleUtil.IsFinite(tX) Then m_BootstrapHasSomeBadValues = True
        ' p_IterationIndex must be within 0 to NumResamples - 1 as given to Bootstrap_Initialize.
        m_TempData(p_IterationIndex) = tX
    End Sub

    ''' <summary>
    ''' Must be called when all the bootstrap work is complete.
    ''' </summary>
    Friend Sub Bootstrap_Complete()
        If Not m_BootstrapSupported Then Return

        ' A single non-finite resample stops the snapshot from being built. BootstrapDataSnapshot
        ' then stays Nothing and PValue stays NaN.
        If Not m_BootstrapHasSomeBadValues Then
            m_BootstrapDataSnapshot = New Native.DataSnapshot(m_FitResult.Context.NativeContext, m_TempData, Nothing, False)
            ' This is the fraction of bootstrap resamples whose statistic lies above the observed
            ' one. For example, if XtoP returns 0.95 for m_TestValue, the p-value is 0.05. It is
            ' reached only when every resample was finite; otherwise PValue stays NaN.
            m_PValue = 1.0 - m_BootstrapDataSnapshot.XtoP(m_TestValue)
        End If
        ' The temporary buffer is released on both paths. Bootstrap_SetDataValue must not be
        ' called again after this.
        m_TempData = Nothing
    End Sub

    Public ReadOnly Property FitResult As FitResult
        Get
            Return m_FitResult
        End Get
    End Property

    Public ReadOnly Property FitStatistic As FitStatistic
        Get
            Return m_FitStatistic
        End Get
    End Property

    Public ReadOnly Property TestValue As Double
        Get
            Return m_TestValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the formatted test value.
    ''' </summary>
    ''' <remarks>To be used by Fit In Progress, and perhaps other scenarios in the future.</remarks>
    Friend ReadOnly Property FormattedTestValue() As String
        Get
            ' This formats the value with four decimal places (N4).
            Return Core.FormatUtil.FormatSimpleValue(
	        m_TestValue,
	        False,
	        m_FitResult.Context,
	        "N4",
	        False,
	        False)
        End Get
    End Property

    'For bootstrapping (supported only for K-S, A-D and ChiSq
    Public ReadOnly Property BootstrapSupported As Boolean
        Get
            Return m_BootstrapSupported
        End Get
    End Property

    Public ReadOnly Property BootstrapHasSomeBadValues As Boolean
        Get
            Return m_BootstrapHasSomeBadValues
        End Get
    End Property


    ''' <summary>
    ''' Returns the boostrap DataSnapthot for this testStatistic. 
    ''' <para>Note: Will be Nothing for for non-K-S, A-D or ChiSq test values.</para>
    ''' </summary>
    Public ReadOnly Property BootstrapDataSnapshot As Native.DataSnapshot
        Get
            Return m_BootstrapDataSnapshot
        End Get
    End Property

    Public ReadOnly Property PValue As Double
        Get
            Return m_PValue
        End Get
    End Property


    Default Public ReadOnly Property CriticalValue(p_SignificanceLevel As Double) As Double
        Get
            ' Both bounds are exclusive, so 0 and 1 throw, and so does NaN is not caught here
            ' because the comparisons are false.
            If (p_SignificanceLevel <= 0.0) Or (p_SignificanceLevel >= 1.0) Then
                Throw New ArgumentOutOfRangeException("Significance Level")
            End If
            ' There is no snapshot for statistics without bootstrap support, or when any resample
            ' was not finite. In both cases the result is NaN.
            If m_BootstrapDataSnapshot Is Nothing Then
                Return Double.NaN
            Else
                ' The critical value is the bootstrap quantile at 1 minus the significance level.
                ' For example, a significance level of 0.05 reads PtoX(0.95).
                Return m_BootstrapDataSnapshot.PtoX(1.0 - p_SignificanceLevel)
            End If
        End Get
    End Property

End Class

''' <summary>
''' A Predefined Fit can specify either a distribution name or an Expression.
''' The name is validated when the object is added to FitInput.PredefinedFits collection, and again at run time.
''' </summary>
Public Class PredefinedFit


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Enables or disables this predefined fit item
    ''' </summary>
    Public Property Enabled As Boolean

    ''' <summary>
    ''' A user defined name for the predefined fit. 
    ''' In most cases this will be the distribution name, e.g. "Normal" or "PERT"
    ''' <para>It is recommended that the name be restricted to alphanumeric characters and spaces.</para>
    ''' </summary>
    Public Property Name As String 'Needed for FIP - can be reset from "MyDistn" to "MyDistn (2)" if already there

    ''' <summary>
    ''' The name or expression of the defined predefined distribution function. e.g. "Normal" or "NORMINV(RAND(), mean, stdev)"
    ''' </summary>
    Public Property DistributionFunction As String

    Public Function Clone() As PredefinedFit
        ' This is a shallow copy. All members are Boolean or String, so changing the copy's
        ' properties does not affect the original.
        Return DirectCast(Me.MemberwiseClone, PredefinedFit)
    End Function

End Class
