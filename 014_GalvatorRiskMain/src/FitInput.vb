Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Graphing
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

#Region "FitInput"
''' <summary>
''' Holds information about a single data set to be fitted, and it can
''' be used as an input to the <see cref="FitContent">FitContent</see> object.  
''' </summary>
''' <remarks>
''' <para><b>FitInput Object</b></para>
''' <para>The FitInput object is used to define a single data set to fit.  If you
''' import your data set from Microsoft Excel, the class will throw an
''' exception if the data set does not meet certain restrictions.</para>
''' <para>The object is immutable and there is no associated interface.  The FitInput
''' object can be created from an Excel Range object, a DataSnapshot object, or
''' from a Double() array.  If you create a FitInput object from an array, you
''' will not get data set statistics information.  The reason for this 
''' restriction is that certain fitting options may be incompatible with the
''' data set.</para>
''' <para>By their nature, discrete distributions have to be fit with discrete
''' data sets and this restriction is enforced by the object.  You can apply
''' a filter to your data set and the object will automatically calculate and
''' keep track of error statistics.  If your data set contains errors, you
''' will be unable to fit discrete data with Excel.  (Fitting with error values
''' is something that is available in the Array data type.)</para>
''' <para><b>Usage</b></para>
''' <para>When you create a FitInput object from an Excel.Range or DataSnapshot,
''' you should specify whether your data is discrete or continuous.  Discrete
''' data can have explicity counts accompanying the data points or the counts
''' can be implicit.  Density point data can be continuous or discrete.
''' Finally, you are able to use cumulative points data for fitting, but if you
''' wish to use the ChiSq statistic in distribution selection, you must specify
''' ChiSq bins.  The chi-squared bins can be auto selected or you can specify
''' the bounds explicitly.</para>
''' <para>When you specify a FitInput object that was created with the Array data
''' type you provide, you loose all of the benefits of the auto data selection (i.e., 
''' auto bounds definition, auto filtering).  If you are very careful and choose
''' the fitting options appropriately, you should be able to choose the Array
''' data type for your FitInput object to get an equivalent fit.</para>
''' <para>In general, you never create a FitInput object, but instead specify
''' the appropriate options in your FitOptions and specify the ranges you wish
''' to fit in FitTool.</para>
''' <para>Finally, there is one informational topic left to discuss: the practical
''' range.  When you select a fitting option of EstimatedParameters, you can choose
''' to let your distributions be bound by the practically found minimums and
''' maximums (instead of the theoretically correct minimums and maximums).  
''' </para>
''' <para>The <b>Practical Minimum</b> is determined by finding the minimum value
''' whose fraction above would amount to at least 0.5%.  The <b>Practical Maximum</b>
''' is the maximum value whose fraction below would amount to at most 0.5%.  </para>
''' <para>Suppose you had a Lognormal(10, 20) distribution.  The theoretical minimum
''' is 0.0, but the practical minimum is about 0.43.  Similarly, the practical 
''' maximum for this distribution is 10528.  This range is the practical range and
''' is equal to 10527.6.</para>
''' </remarks>
Partial Public Class FitInput
    Private m_Context As RiskContext

    Private m_StringServer As Galvator.DT.Core.StringServer
    Private m_Name As String
    Private m_ValuesAreDates As Boolean
    ''' <summary>
    ''' Handle to the native input created in Initialize_Common. Every statistic and P/X
    ''' conversion goes through it.
    ''' </summary>
    Private m_FitInputPtr As IntPtr
    Private m_DataType As FitDataType
    Private m_Statistics As FitLib.StatisticCollection
    ''' <summary>
    ''' Asymptotic maximum minus asymptotic minimum, set once in Initialize_Common.
    ''' </summary>
    Private m_PracticalRange As Double
    Private m_ValuesWereIgnored As Boolean

    ''' <summary>
    ''' Builds the input from a worksheet range. The range is validated, read according to the
    ''' data type, and then passed to the shared initialization.
    ''' </summary>
    Friend Sub New(ByVal p_Context As RiskContext, ByVal p_Name As String, ByVal p_DataRange As Excel.Range, ByVal p_DataType As FitDataType, ByVal p_ValuesAreDates As Boolean, _
        ByVal p_FilterType As FitFilterType, ByVal p_FilterMinimum As Double, ByVal p_FilterMaximum As Double, ByVal p_FilterNumStdDeviations As Double, ByVal p_FitMethod As FitMethod, _
        ByVal p_LowerLimitType As FitLimitType, ByVal p_LowerLimitValue As Double, ByVal p_UpperLimitType As FitLimitType, ByVal p_UpperLimitValue As Double, _
        ByVal p_ChiSqBinArrangement As ChiSqBinArrangement, ByVal p_ChiSqBinCount As Integer, ByVal p_ChiSqBinAutomaticLimits As Boolean, ByVal p_ChiSqBinMinimum As Double, ByVal p_ChiSqBinMaximum As Double, ByVal p_ChiSqBinExtendToMinusInfinity As Boolean, ByVal p_ChiSqBinExtendToPlusInfinity As Boolean, ByRef p_ChiSqBinCustomBoundaries() As Double)
        Dim l_DataValues() As Double

        '   Set member variables
        m_Context = p_Context
        m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.Main, "FitInput")
        m_DataType = p_DataType
        m_ValuesAreDates = p_ValuesAreDates

        '   Get a one dimensional array of data from the data range
        If p_DataRange Is Nothing Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeMissing"))
        ' Each range check throws a displayable message. A single cell must be rejected before
        ' reading, because Range.Value returns a scalar for one cell and the Object(,) cast in
        ' the readers would fail. A multi-area range is rejected because Value reads only the
        ' first area.
        If XLRange.IsLarge(p_DataRange) Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeTooLarge"))
        If Not XLRange.ContainsMultipleCells(p_DataRange) Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeTooSmall"))
        If p_DataRange.Areas.Count > 1 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeCannotBeDisjoint"))

        '   Set Ignore Values flag
        m_ValuesWereIgnored = False

        ' Both density types are read with mode 0, which only requires Y >= 0. Cumulative
        ' points use mode 1, which requires 0 <= Y <= 1. Any other data type fails here before
        ' native work starts.
        Select Case p_DataType
            Case FitDataType.ContinuousSamples
                l_DataValues = GetDataFromExcel_ContinuousSampleData(p_DataRange, m_ValuesAreDates)
            Case FitDataType.DiscreteSamples
                l_DataValues = GetDataFromExcel_UncountedDiscreteSampleData(p_DataRange, m_ValuesAreDates)
            Case FitDataType.CountedDiscreteSamples
                l_DataValues = GetDataFromExcel_CountedDiscreteSampleData(p_DataRange)
            Case FitDataType.UnnormalizedDensityPoints
                l_DataValues = GetDataFromExcel_CurvePoints(0, p_DataRange, m_ValuesAreDates)
            Case FitDataType.NormalizedDensityPoints
                l_DataValues = GetDataFromExcel_CurvePoints(0, p_DataRange, m_ValuesAreDates)
            Case FitDataType.CumulativePoints
                l_DataValues = GetDataFromExcel_CurvePoints(1, p_DataRange, m_ValuesAreDates)
            Case Else
                Throw New ArgumentOutOfRangeException("DataType")
        End Select

        '   Initialize the rest of the object
        Initialize_Common(l_DataValues, p_Name, p_DataType, _
            p_FilterType, p_FilterMinimum, p_FilterMaximum, p_FilterNumStdDeviations, p_FitMethod, _
            p_LowerLimitType, p_LowerLimitValue, p_UpperLimitType, p_UpperLimitValue, _
            p_ChiSqBinArrangement, p_ChiSqBinCount, p_ChiSqBinAutomaticLimits, p_ChiSqBinMinimum, p_ChiSqBinMaximum, p_ChiSqBinExtendToMinusInfinity, p_ChiSqBinExtendToPlusInfinity, p_ChiSqBinCustomBoundaries)
    End Sub

    ''' <summary>
    ''' Builds the input from a data snapshot. Only continuous and uncounted discrete samples
    ''' are accepted.
    ''' </summary>
    Friend Sub New(ByVal p_Context As RiskContext, ByVal p_Name As String, ByVal p_DataSnapshot As DataSnapshot, ByVal p_DataType As FitDataType, _
        ByVal p_FilterType As FitFilterType, ByVal p_FilterMinimum As Double, ByVal p_FilterMaximum As Double, ByVal p_FilterNumStdDeviations As Double, ByVal p_FitMethod As FitMethod, _
        ByVal p_LowerLimitType As FitLimitType, ByVal p_LowerLimitValue As Double, ByVal p_UpperLimitType As FitLimitType, ByVal p_UpperLimitValue As Double, _
        ByVal p_ChiSqBinArrangement As ChiSqBinArrangement, ByVal p_ChiSqBinCount As Integer, ByVal p_ChiSqBinAutomaticLimits As Boolean, ByVal p_ChiSqBinMinimum As Double, ByVal p_ChiSqBinMaximum As Double, ByVal p_ChiSqBinExtendToMinusInfinity As Boolean, ByVal p_ChiSqBinExtendToPlusInfinity As Boolean, ByRef p_ChiSqBinCustomBoundaries() As Double)
        Dim l_DataValues() As Double

        '   Set member variables
        m_Context = p_Context
        m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.Main, "FitInput")
        m_DataType = p_DataType
        m_ValuesAreDates = p_DataSnapshot.ValuesAreDates

        '   Check data snapshot statistics
        If p_DataSnapshot.Statistics.NumValuesUsedForStatistics > 10000000L Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeTooManySamples", CStr(10000000L)))
        ' More than 10,000,000 values or no values at all are rejected before any data is
        ' copied.
        If p_DataSnapshot.Statistics.NumValuesUsedForStatistics = 0 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeHasNoValues"))

        '   Set Ignore Values flag
        m_ValuesWereIgnored = p_DataSnapshot.Statistics.NumErrorValues > 0

        '   Create the data
        Select Case p_DataType
            Case FitDataType.ContinuousSamples
                l_DataValues = p_DataSnapshot.Data
            Case FitDataType.DiscreteSamples
                Dim tempData() As Double = p_DataSnapshot.Data
                Dim numberOfDataPoints As Integer = tempData.Count
                ' Each snapshot value becomes a (value, 1) pair, which doubles the array
                ' length. For example, {3, 5} becomes {3, 1, 5, 1}.
                ReDim l_DataValues(0 To (2 * numberOfDataPoints) - 1)
                For i As Integer = 0 To numberOfDataPoints - 1
                    l_DataValues(2 * i) = tempData(i)
                    l_DataValues((2 * i) + 1) = 1
                Next
            Case Else
                Throw New ArgumentOutOfRangeException("DataType")
        End Select

        '   Initialize the rest of the object
        Initialize_Common(l_DataValues, p_Name, p_DataType, _
            p_FilterType, p_FilterMinimum, p_FilterMaximum, p_FilterNumStdDeviations, p_FitMethod, _
            p_LowerLimitType, p_LowerLimitValue, p_UpperLimitType, p_UpperLimitValue, _
            p_ChiSqBinArrangement, p_ChiSqBinCount, p_ChiSqBinAutomaticLimits, p_ChiSqBinMinimum, p_ChiSqBinMaximum, p_ChiSqBinExtendToMinusInfinity, p_ChiSqBinExtendToPlusInfinity, p_ChiSqBinCustomBoundaries)

    End Sub

    ''' <summary>
    ''' Creates a FitInput object from artist data.  This data is in an two-dimensional array of doubles.  The first dimension is point by X or Y and the second dimension is the index.
    ''' </summary>
    ''' <param name="p_Context">The engine context.</param>
    ''' <param name="p_Name">The name of the distribution being fit.</param>
    ''' <param name="p_ArtistData">The two dimensional data array (X, Y</param>
    ''' <param name="p_DataType">The FitDataType flag.</param>
    ''' <param name="p_ValuesAreDates">A flag indicating whether the data is date values or not.</param>
    ''' <param name="p_FilterType">The FitFilterType flag.</param>
    ''' <param name="p_FilterMinimum">The minimum absolute value of the filter if the filter type is manual.</param>
    ''' <param name="p_FilterMaximum">The maximum absolute value of the filter if the filter type is manual.</param>
    ''' <param name="p_FilterNumStdDeviations">The number of standard deviations to determine the filter that will cause a portion of the tails of the distribution to be ignored as outliers.</param>
    ''' <param name="p_FitMethod">The FitMethod to be used.</param>
    ''' <param name="p_LowerLimitType">The type of lower limit used if the fit method is EstimatedParamaters and you want to use a Lognormal Shift distribution.</param>
    ''' <param name="p_LowerLimitValue">The value of the lower limit if the lower limit is a fixed value.  If the value is set to zero, then the lower limit of the Lognormal Shift distribution will be set to Lognormal or Lognormal Shift with one parameter defined.</param>
    ''' <param name="p_UpperLimitType">The type of upper limit can be used if the fit method is EstimatedParameters and you want to use a limit on the distribution to be fit.</param>
    ''' <param name="p_UpperLimitValue">The value of the upper limit if the upper limit is a fixed value.</param>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Name As String, ByRef p_ArtistData(,) As Double, ByVal p_DataType As FitDataType, ByVal p_ValuesAreDates As Boolean, _
        ByVal p_FilterType As FitFilterType, ByVal p_FilterMinimum As Double, ByVal p_FilterMaximum As Double, ByVal p_FilterNumStdDeviations As Double, ByVal p_FitMethod As FitMethod, _
        ByVal p_LowerLimitType As FitLimitType, ByVal p_LowerLimitValue As Double, ByVal p_UpperLimitType As FitLimitType, ByVal p_UpperLimitValue As Double)
        Dim l_NumDataValues As Integer
        Dim l_DataValues() As Double

        '   Set member variables
        m_Context = p_Context
        m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.Main, "FitInput")
        m_DataType = p_DataType
        m_ValuesAreDates = p_ValuesAreDates

        '   Format the data for Artist.
        l_NumDataValues = p_ArtistData.Length
        ' Length counts every element of the two-dimensional array. A 2 x 5 array gives 10
        ' doubles and 5 (X, Y) pairs, interleaved as X0, Y0, X1, Y1 and so on.
        Dim l_NumSamples As Integer = l_NumDataValues \ 2
        ReDim l_DataValues(0 To l_NumDataValues - 1)
        For i As Integer = 0 To l_NumSamples - 1
            l_DataValues(2 * i) = p_ArtistData(0, i)
            l_DataValues(2 * i + 1) = p_ArtistData(1, i)
        Next

        '   Initialize the rest of the object
        Initialize_Common(l_DataValues, p_Name, p_DataType, _
            p_FilterType, p_FilterMinimum, p_FilterMaximum, p_FilterNumStdDeviations, p_FitMethod, _
            p_LowerLimitType, p_LowerLimitValue, p_UpperLimitType, p_UpperLimitValue, _
            ChiSqBinArrangement.EqualProbabilities, -1, True, 0.0, 1.0, True, True, Nothing)
    End Sub

    ''' <summary>
    ''' Shared setup for all constructors. It validates the point count and name, creates the
    ''' native input, then applies the filter, bounds and bins, and finally reads the
    ''' statistics. dataValues must be flat values for continuous samples and (X, Y) pairs
    ''' otherwise.
    ''' </summary>
    Private Sub Initialize_Common(ByRef dataValues() As Double, ByVal p_Name As String, ByVal p_DataType As FitDataType, _
        ByVal p_FilterType As FitFilterType, ByVal p_FilterMinimum As Double, ByVal p_FilterMaximum As Double, ByVal p_FilterNumStdDeviations As Double, ByVal p_FitMethod As FitMethod, _
        ByVal p_LowerLimitType As FitLimitType, ByVal p_LowerLimitValue As Double, ByVal p_UpperLimitType As FitLimitType, ByVal p_UpperLimitValue As Double, _
        ByVal p_ChiSqBinArrangement As ChiSqBinArrangement, ByVal p_ChiSqBinCount As Integer, ByVal p_ChiSqBinAutomaticLimits As Boolean, ByVal p_ChiSqBinMinimum As Double, ByVal p_ChiSqBinMaximum As Double, ByVal p_ChiSqBinExtendToMinusInfinity As Boolean, ByVal p_ChiSqBinExtendToPlusInfinity As Boolean, ByVal p_ChiSqBinCustomBoundaries() As Double)
        Dim l_NumDataValues As Integer

        '   Get the number of data values
        l_NumDataValues = If(dataValues Is Nothing, 0, dataValues.Count)
        ' Every type except continuous samples is stored as flat (X, Y) pairs, so the point
        ' count is half the array length. For example, discrete values {3, 5} arrive as {3, 1,
        ' 5, 1}, which is 4 doubles and 2 points. A Nothing array counts as 0 and is rejected
        ' just below.
        If p_DataType <> FitDataType.ContinuousSamples Then l_NumDataValues = l_NumDataValues \ 2

        '   Ensure # data values is greater than zero
        If l_NumDataValues = 0 Then Throw New PalDisplayableException(m_StringServer.ResourceString(If(m_ValuesAreDates, "DataRangeHasNoDateValues", "DataRangeHasNoNumericValues")))

        '   Ensure # is not more than 250 for the Limited Model Size
        If (m_Context.License.LimitedModelSize) AndAlso (l_NumDataValues > 250) Then Throw New PalDisplayableException(m_StringServer.ResourceString("LimitedModelWarning", CStr(250)))

        ' The name is checked only after the data checks, so a bad data range is reported
        ' before a missing name.
        If String.IsNullOrWhiteSpace(p_Name) Then Throw New ArgumentNullException("Name")
        m_Name = p_Name.Trim()

        '   Create the FitInput object for the native library
        Select Case p_DataType
            Case FitDataType.ContinuousSamples
                m_FitInputPtr = FitLib.InputDefine(InputDataType.Samples, False, False, l_NumDataValues, dataValues)
            ' Uncounted discrete data has already been expanded to (value, 1) pairs, so it is
            ' defined exactly like counted discrete data. The third flag is True only for
            ' unnormalized density points.
            Case FitDataType.DiscreteSamples
                m_FitInputPtr = FitLib.InputDefine(InputDataType.Samples, True, False, l_NumDataValues, dataValues)
            Case FitDataType.CountedDiscreteSamples
                m_FitInputPtr = FitLib.InputDefine(InputDataType.Samples, True, False, l_NumDataValues, dataValues)
            Case FitDataType.UnnormalizedDensityPoints
                m_FitInputPtr = FitLib.InputDefine(InputDataType.DensityCurve, False, True, l_NumDataValues, dataValues)
            Case FitDataType.NormalizedDensityPoints
                m_FitInputPtr = FitLib.InputDefine(InputDataType.DensityCurve, False, False, l_NumDataValues, dataValues)
            Case FitDataType.CumulativePoints
                m_FitInputPtr = FitLib.InputDefine(InputDataType.CumulativeCurve, False, False, l_NumDataValues, dataValues)
            Case Else
                Throw New ArgumentOutOfRangeException("DataType")
        End Select

        '   Add the Filter
        Select Case p_FilterType
            Case FitFilterType.Absolute
                FitLib.InputFilterApply(m_FitInputPtr, 0S, p_FilterMinimum, p_FilterMaximum, 0.0)
            Case FitFilterType.Relative
                FitLib.InputFilterApply(m_FitInputPtr, 1S, 0.0, 0.0, p_FilterNumStdDeviations)
            Case FitFilterType.Off
            Case Else
                Throw New ArgumentOutOfRangeException("FilterType")
        End Select

        '   Set bounds, if any
        If p_FitMethod = FitMethod.EstimatedParameters And Not (p_DataType = FitDataType.DiscreteSamples Or p_DataType = FitDataType.CountedDiscreteSamples) Then FitLib.InputSetBounds(m_FitInputPtr, CType(p_LowerLimitType, FitLib.LimitType), p_LowerLimitValue, CType(p_UpperLimitType, FitLib.LimitType), p_UpperLimitValue)

        '   Add the ChiSq bins
        If p_DataType = FitDataType.ContinuousSamples Or p_DataType = FitDataType.DiscreteSamples Or p_DataType = FitDataType.CountedDiscreteSamples Then
            Select Case p_ChiSqBinArrangement
                Case ChiSqBinArrangement.EqualIntervals
                    FitLib.InputDefineEqualIntervalChiSqBins(m_FitInputPtr, p_ChiSqBinCount, p_ChiSqBinAutomaticLimits, p_ChiSqBinMinimum, p_ChiSqBinMaximum, p_ChiSqBinExtendToMinusInfinity, p_ChiSqBinExtendToPlusInfinity)
                Case ChiSqBinArrangement.EqualProbabilities
                    FitLib.InputDefineEqualProbableChiSqBins(m_FitInputPtr, p_ChiSqBinCount)
                Case ChiSqBinArrangement.CustomBins
                    ' Custom bins need at least one boundary. Nothing and an empty array are
                    ' both rejected before the native call.
                    If p_ChiSqBinCustomBoundaries Is Nothing OrElse p_ChiSqBinCustomBoundaries.Length = 0 Then Throw New System.Exception("Chi-sq bin custom boundaries not set")
                    FitLib.InputDefineCustomChiSqBinsVB(m_FitInputPtr, p_ChiSqBinCustomBoundaries)
                Case Else
                    Throw New ArgumentOutOfRangeException("ChiSqBinArrangment")
            End Select

        End If


        '   Get the statistics, practical range.
        m_Statistics = FitLib.InputGetStats(m_FitInputPtr)

        ' The practical range is the asymptotic maximum minus the asymptotic minimum. For
        ' example, 10528 - 0.43 gives about 10527.6.
        m_PracticalRange = m_Statistics.Asymptotic_Max.Value - m_Statistics.Asymptotic_Min.Value

    End Sub


#Region "GetData Routines"

    ''' <summary>
    ''' Reads every usable cell as a continuous sample. Empty, error and non-numeric cells are
    ''' skipped and set the ignored flag. Returns Nothing if no cell is usable.
    ''' </summary>
    Private Function GetDataFromExcel_ContinuousSampleData(p_DataRange As Excel.Range, p_DateFormat As Boolean) As Double()
        Dim theArray(,) As Object
        Dim l_NumRows, l_NumColumns As Integer
        Dim l_NumDataCount As Integer
        Dim data() As Double

        l_NumRows = p_DataRange.Rows.Count
        l_NumColumns = p_DataRange.Columns.Count
        ' CountA counts non-empty cells. Every stored value comes from a non-empty cell, so
        ' CountA is a safe upper bound for the buffer size. The buffer is trimmed to the real
        ' count at the end.
        l_NumDataCount = CInt(m_Context.ExcelApplication.WorksheetFunction.CountA(p_DataRange))
        If l_NumDataCount <= 0 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeHasNoValues"))
        If l_NumDataCount > 10000000 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeTooManyCells", CStr(10000000L)))

        ' Value on a multi-cell range returns a 1-based two-dimensional array, hence the r + 1
        ' and c + 1 indexes below.
        theArray = CType(p_DataRange.Value(), Object(,))

        ReDim data(0 To l_NumDataCount - 1)
        Dim index As Integer = 0
        ' Columns form the outer loop, so values are collected down each column in turn, not
        ' across rows.
        For c As Integer = 0 To l_NumColumns - 1
            For r As Integer = 0 To l_NumRows - 1
                Dim value As Object = theArray(r + 1, c + 1)
                If value Is Nothing Then
                    '   Nothing in cell.  Ignore it.
                    m_ValuesWereIgnored = True
                ElseIf IsNumeric(value) Then
                    ' Excel error cells come through interop as integer codes, which IsNumeric
                    ' accepts, so they must be excluded here. In date mode, plain numbers are
                    ' skipped as well, because only date-typed cells are accepted as dates.
                    If p_DateFormat OrElse XLApplication.IsExcelErrorValue(value) Then

                        m_ValuesWereIgnored = True
                    Else
                        data(index) = CType(value, Double)
                        index += 1
                    End If
                ElseIf DateUtil.IsNonNumericDate(value) Then
                    If Not p_DateFormat Then
                        '   Cell is a non-numeric date value, but we are not interpreting as a date.  Ignore it.  
                        m_ValuesWereIgnored = True
                    Else
                        '   Cell is a non-numeric date value and date is enabled.  Interpret it.
                        data(index) = CDate(value).ToOADate
                        index += 1
                    End If
                Else
                    '   Cell is a non-numeric value that is not a date.  Ignore it.
                    m_ValuesWereIgnored = True
                End If
            Next r
        Next c

        If index > 0 Then
            ReDim Preserve data(0 To index - 1)
        Else
            ' Nothing, rather than an empty array, is returned when no cell was usable.
            ' Initialize_Common then raises the "no numeric values" or "no date values"
            ' message.
            data = Nothing
        End If

        Return data
    End Function

    ''' <summary>
    ''' Given a data range, return it as a double array.  Ignore
    ''' empty cells and non-numeric cells and report it via the ignored 
    ''' values flag.
    ''' </summary>
    ''' <returns>The data values with a count of one each, or Nothing if there are none.</returns>
    Private Function GetDataFromExcel_UncountedDiscreteSampleData(p_DataRange As Excel.Range, p_DateFormat As Boolean) As Double()
        Dim theArray(,) As Object
        Dim l_NumRows, l_NumColumns As Integer
        Dim l_NumDataCount As Integer
        Dim data() As Double

        l_NumRows = p_DataRange.Rows.Count
        l_NumColumns = p_DataRange.Columns.Count
        l_NumDataCount = CInt(m_Context.ExcelApplication.WorksheetFunction.CountA(p_DataRange))
        If l_NumDataCount <= 0 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeHasNoValues"))
        If l_NumDataCount > 10000000 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeTooManyCells", CStr(10000000L)))
        theArray = CType(p_DataRange.Value(), Object(,))

        ' Two slots are reserved per non-empty cell, one for the value and one for its
        ' implicit count of 1.
        ReDim data(0 To (2 * l_NumDataCount) - 1)
        Dim index As Integer
        For c As Integer = 0 To l_NumColumns - 1
            For r As Integer = 0 To l_NumRows - 1
                Dim value As Object = theArray(r + 1, c + 1)
                If value Is Nothing Then
                    '   Nothing in cell.  Ignore it.
                    m_ValuesWereIgnored = True
                ElseIf IsNumeric(value) Then
                    If p_DateFormat OrElse XLApplication.IsExcelErrorValue(value) Then

                        m_ValuesWereIgnored = True
                    Else
                        Dim value2 As Double = CDbl(value)
                        ' Discrete samples must be whole numbers. The first non-integer cell
                        ' stops the whole read and reports its address, instead of being
                        ' skipped.
                        If Fix(value2) <> value2 Then
                            '   Data value is not an integer.  
                            Dim errorRange As String = XLRange.Cell(p_DataRange, r + 1, c + 1).Address
                            Throw New PalDisplayableException(m_StringServer.ResourceString("CellNotInteger", errorRange))
                        Else
                            Dim twoIndex As Integer = 2 * index
                            data(twoIndex) = CDbl(value)
                            data(twoIndex + 1) = 1
                            index += 1
                        End If
                    End If
                Else
                    '   Cell is a non-numeric value.  Ignore it.
                    m_ValuesWereIgnored = True
                End If
            Next r
        Next c

        If index > 0 Then
            ' The array keeps 2 * index doubles, because each accepted cell produced one
            ' value-and-count pair.
            ReDim Preserve data(0 To (2 * index) - 1)
        Else
            data = Nothing
        End If

        Return data
    End Function

    ''' <summary>
    ''' Given a two column data range, return it as a double array.  Ignore
    ''' either empty cells or non-numeric cells and report it via the ignored 
    ''' values flag.
    ''' </summary>
    ''' <returns>The value and count pairs, or Nothing if there are none.</returns>
    Private Function GetDataFromExcel_CountedDiscreteSampleData(p_DataRange As Excel.Range) As Double()
        Dim numDataPoints As Integer = p_DataRange.Rows.Count
        ' Column 1 holds the values and column 2 holds their counts. Only column 1 is counted
        ' against the 10,000,000 cell limit.
        If p_DataRange.Columns.Count <> 2 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeMustBeInTwoColumns"))
        If m_Context.ExcelApplication.WorksheetFunction.CountA(p_DataRange.Columns(1)) > 10000000 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeTooManyCells", CStr(10000000L)))
        Dim theArray(,) As Object = CType(p_DataRange.Value(), Object(,))
        Dim data(0 To 2 * numDataPoints - 1) As Double
        Dim numRealDataPoints As Integer = 0
        For r As Integer = 0 To numDataPoints - 1
            Dim x As Object = theArray(r + 1, 1)
            Dim y As Object = theArray(r + 1, 2)
            ' AndAlso binds tighter than OrElse. A row is skipped if both cells are empty, or
            ' if either cell is non-numeric.
            If x Is Nothing AndAlso y Is Nothing OrElse Not IsNumeric(x) OrElse Not IsNumeric(y) OrElse XLApplication.IsExcelErrorValue(x) OrElse XLApplication.IsExcelErrorValue(y) Then
                m_ValuesWereIgnored = True
            Else
                Dim x2 As Double = CDbl(x)
                Dim y2 As Double = CDbl(y)
                ' Both the value and the count must be integers. The count must also be
                ' non-negative, though a zero count is accepted. A failing cell throws with
                ' its address; it is not skipped.
                If Fix(x2) <> x2 Then
                    '   X Data value is not an integer.  
                    Throw New PalDisplayableException(m_StringServer.ResourceString("CellNotInteger", XLRange.Cell(p_DataRange, r + 1, 1).Address))
                End If
                If Fix(y2) <> y2 Then
                    '   Y Data value is not an integer.  
                    Throw New PalDisplayableException(m_StringServer.ResourceString("CellNotInteger", XLRange.Cell(p_DataRange, r + 1, 2).Address))
                End If
                If y2 < 0 Then
                    Throw New PalDisplayableException(m_StringServer.ResourceString("CellCannotBeNegative", XLRange.Cell(p_DataRange, r + 1, 2).Address))
                End If
                ' Only accepted rows are packed, so skipped rows leave no gaps in the pair
                ' array.
                Dim index As Integer = 2 * numRealDataPoints
                data(index) = x2
                data(index + 1) = y2
                numRealDataPoints += 1
            End If
        Next
        '   Redim the array for just the real data points
        If numRealDataPoints > 0 Then
            ReDim Preserve data(0 To 2 * numRealDataPoints - 1)
        Else
            data = Nothing
        End If
        Return data
    End Function

    ''' <summary>
    ''' Mode 0 means density points (Y &gt;= 0) and mode 1 means cumulative points (0 &lt;= Y
    ''' &lt;= 1). Column 1 holds X and column 2 holds Y.
    ''' </summary>
    Private Function GetDataFromExcel_CurvePoints(p_DensityOrCumulative As Integer, p_DataRange As Excel.Range, p_DateFormat As Boolean) As Double()
        Dim numDataPoints As Integer = p_DataRange.Rows.Count
        If p_DataRange.Columns.Count <> 2 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeMustBeInTwoColumns"))
        If m_Context.ExcelApplication.WorksheetFunction.CountA(p_DataRange.Columns(1)) > 10000000 Then Throw New PalDisplayableException(m_StringServer.ResourceString("DataRangeTooManyCells", CStr(10000000L)))
        Dim theArray(,) As Object = CType(p_DataRange.Value(), Object(,))
        Dim data(0 To 2 * numDataPoints - 1) As Double
        Dim numRealDataPoints As Integer = 0
        For r As Integer = 0 To numDataPoints - 1
            Dim x As Object = theArray(r + 1, 1)
            Dim xval As Double
            Dim y As Object = theArray(r + 1, 2)


            ' A row with either cell empty is skipped and flagged as ignored, not treated as
            ' zero.
            If x Is Nothing OrElse y Is Nothing Then
                m_ValuesWereIgnored = True
            Else
                ' In date mode, X must be a date-typed cell, and plain numbers are ignored. Y
                ' is always read as a plain number.
                If p_DateFormat Then
                    If Not DateUtil.IsNonNumericDate(x) Then
                        '   The "X" is not a date.  Ignore it.
                        m_ValuesWereIgnored = True
                        Continue For
                    Else
                        xval = CDate(x).ToOADate
                    End If
                Else
                    If Not IsNumeric(x) OrElse XLApplication.IsExcelErrorValue(x) Then
                        m_ValuesWereIgnored = True
                        Continue For
                    Else
                        xval = CDbl(x)
                    End If
                End If

                Dim yval As Double
                If Not IsNumeric(y) OrElse XLApplication.IsExcelErrorValue(y) Then
                    m_ValuesWereIgnored = True
                    Continue For
                Else
                    yval = CDbl(y)
                End If

                ' Y values outside the allowed range throw with the cell address, whereas
                ' unreadable cells are only skipped.
                If p_DensityOrCumulative = 0 Then
                    '   This is the density Y.  It cannot be negative.
                    If yval < 0 Then
                        Throw New PalDisplayableException(m_StringServer.ResourceString("CellCannotBeNegative", XLRange.Cell(p_DataRange, r + 1, 2).Address))
                    End If
                Else
                    '   This is the cumulative Y.  It must be between 0 and 1.
                    If yval < 0 Or yval > 1 Then
                        Throw New PalDisplayableException(m_StringServer.ResourceString("CellBetweenZeroAndOne", XLRange.Cell(p_DataRange, r + 1, 2).Address))
                    End If
                End If

                Dim index As Integer = 2 * numRealDataPoints
                data(index) = xval
                data(index + 1) = yval
                numRealDataPoints += 1
            End If
        Next
        '   Redim the array for just the real data points
        If numRealDataPoints > 0 Then
            ReDim Preserve data(0 To 2 * numRealDataPoints - 1)
        Else
            data = Nothing
        End If
        Return data
    End Function

#End Region

    '   Properties
    ''' <summary>
    ''' Gets the name passed to the constructor.  This property returns the name passed 
    ''' to the constructor.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property ValuesAreDates() As Boolean
        Get
            Return m_ValuesAreDates
        End Get
    End Property

    Public ReadOnly Property FitInputPtr() As IntPtr
        Get
            Return m_FitInputPtr
        End Get
    End Property

    ''' <summary>
    ''' Gets a flag that returns true if value were ignored from when the
    ''' FitInput object is created from an Excel.Range object and there were cells
    ''' containing non-numeric values in the range or false otherwise.  If the 
    ''' FitInput object is created from an array of Double numbers, this 
    ''' property will return false.  
    ''' </summary>
    Public ReadOnly Property ValuesWereIgnored() As Boolean
        Get
            Return m_ValuesWereIgnored
        End Get
    End Property

    Public ReadOnly Property DataType() As FitDataType
        Get
            Return m_DataType
        End Get
    End Property

    Public ReadOnly Property IsDiscrete() As Boolean
        Get
            ' Only the two sample types count as discrete. Density and cumulative points are
            ' never reported as discrete.
            Return m_DataType = FitDataType.DiscreteSamples Or m_DataType = FitDataType.CountedDiscreteSamples
        End Get
    End Property

    ''' <summary>
    ''' Gets the X value given the cumulative probability, P.  Specifying P < 0 or P > 1
    ''' will result in an ArgumentOutOfRangeException being thrown.  Specifying P = 0 will 
    ''' return the theoretical lower bound, XMin.  Specifying P = 1 will return the 
    ''' theoretical upper bound, XMax.  The P property simply returns the value P converted
    ''' to a X value according to the following formula:
    ''' X = XMin + (P x (XMax - XMin))
    ''' Specifying an incorrect value for P will result in an ArgumentOutOfRangeException 
    ''' being thrown.
    ''' </summary>
    Default Public ReadOnly Property PToX(ByVal p_PValue As Double) As Double
        Get
            ' P is checked here, so values outside [0, 1] never reach the native call.
            If p_PValue < 0.0 Or p_PValue > 1.0 Then Throw New ArgumentOutOfRangeException("PValue")
            Return FitLib.InputPtoX(m_FitInputPtr, p_PValue)
        End Get
    End Property

    ''' <summary>
    ''' Gets the cumulative probability, P given an X value.  The X should be in the
    ''' range between the theoretical minimum and the theoretical maximum of the 
    ''' distribution.  If X does not fall in this range, the P value will be 0.0 or 
    ''' 1.0 accordingly.  For discrete distributions, the X value will be truncated
    ''' to the next lower integer.  The X->P property simply converts X values to
    ''' P values accordingly:
    ''' P = F(X) = (X - XMin) / (XMax - XMin)
    ''' </summary>
    Public ReadOnly Property XToP(ByVal p_XValue As Double) As Double
        Get
            ' The native call clamps X outside the data range to 0.0 or 1.0, as described in
            ' the summary.
            Return FitLib.InputXtoP(m_FitInputPtr, p_XValue, False)
        End Get
    End Property

    Public ReadOnly Property Minimum() As Double
        Get
            Return m_Statistics.Min.StdValue
        End Get
    End Property

    Public ReadOnly Property Maximum() As Double
        Get
            Return m_Statistics.Max.StdValue
        End Get
    End Property

    Public ReadOnly Property Mean() As Double
        Get
            Return m_Statistics.Mean.StdValue
        End Get
    End Property

    Public ReadOnly Property Mode() As Double
        Get
            Return m_Statistics.Mode.StdValue
        End Get
    End Property

    Public ReadOnly Property StdDeviation() As Double
        Get
            Return m_Statistics.StandardDeviation.StdValue
        End Get
    End Property

    Public ReadOnly Property Skewness() As Double
        Get
            Return m_Statistics.Skewness.StdValue
        End Get
    End Property

    Public ReadOnly Property Kurtosis() As Double
        Get
            Return m_Statistics.Kurtosis.StdValue
        End Get
    End Property

    ''' <summary>
    ''' Variance and Median are available only through this property, not as separate ones. Any
    ''' other statistic throws InvalidOperationException.
    ''' </summary>
    Public ReadOnly Property Statistic(ByVal p_WhichStatistic As DistributionStatistic) As FitLib.Statistic
        Get
            Select Case p_WhichStatistic
                Case DistributionStatistic.Mean
                    Return m_Statistics.Mean
                Case DistributionStatistic.Variance
                    Return m_Statistics.Variance
                Case DistributionStatistic.Skewness
                    Return m_Statistics.Skewness
                Case DistributionStatistic.Kurtosis
                    Return m_Statistics.Kurtosis
                Case DistributionStatistic.Mode
                    Return m_Statistics.Mode
                Case DistributionStatistic.Median
                    Return m_Statistics.Median
                Case DistributionStatistic.StdDeviation
                    Return m_Statistics.StandardDeviation
                Case DistributionStatistic.Minimum
                    Return m_Statistics.Min
                Case DistributionStatistic.Maximum
                    Return m_Statistics.Max
                Case Else
                    Throw New InvalidOperationException("Statistic not available.")
            End Select
        End Get
    End Property

    Public ReadOnly Property StandardThumbnail(Optional p_Size As System.Drawing.Size = Nothing) As Bitmap
        Get
            Try
                ' A default Size is empty, so omitting the argument gives a 100 x 65
                ' thumbnail.
                If p_Size.IsEmpty Then p_Size = New System.Drawing.Size(100, 65)
                Static s_Thumbnail As Bitmap = Nothing
                Static s_Size As Size = Nothing
                If s_Thumbnail IsNot Nothing AndAlso p_Size = s_Size Then Return (s_Thumbnail)
                ' An empty result array draws the comparison graph with the data only and no
                ' fitted curves.
                Using fingraph As DistributionGraph = Graphs.FitComparisonGraph(m_Context, Me, New FitResult() {}, True)
                    s_Thumbnail = fingraph.ConstructBitmap(p_Size, True)
                    s_Size = p_Size
                End Using
                Return (s_Thumbnail)
            Catch ex As Exception
                ' Any drawing failure returns a blank bitmap of the requested size, so callers
                ' always receive an image.
                Return New Bitmap(p_Size.Width, p_Size.Height)
            End Try
        End Get
    End Property

End Class


#End Region
