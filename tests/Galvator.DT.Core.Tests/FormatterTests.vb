Imports System.Globalization
Imports System.Threading

Public Class FormatterTests
    Implements IDisposable

    ''' <summary>
    ''' Captured when the instance is built, before the constructor switches the thread to the
    ''' invariant culture, so that Dispose can restore it after each test.
    ''' </summary>
    Private ReadOnly m_OldCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
    Private ReadOnly m_Context As New TestContext(Language.English)

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = m_OldCulture
    End Sub

    <Fact>
    Public Sub FormatsStatisticsByCategoryAndRange()
        Dim f As New DistributionNumberFormatter(m_Context, 100)
        ' With a range of 100, a mean shows two decimals with grouping and skewness shows four, so
        ' the statistic chooses the digits as well as the value does.
        Assert.Equal("1,234.50", f.FormatStatistic(1234.5, DistributionStatistic.Mean))
        Assert.Equal("1.2346", f.FormatStatistic(1.23456, DistributionStatistic.Skewness))
        Dim money As New DistributionNumberFormatter(m_Context, 100, NumberFormatCategory.Currency, "$")
        Assert.Equal("-$1,234.50", money.FormatStatistic(-1234.5, DistributionStatistic.Median))
        ' A date-category formatter shows a standard deviation as a count of days rather than as a
        ' date.
        Dim days As New DistributionNumberFormatter(m_Context, 100, NumberFormatCategory.DateValue)
        Assert.Equal("3 days", days.FormatStatistic(3.0, DistributionStatistic.StdDeviation))
    End Sub

    <Fact>
    Public Sub DigitsFollowValueAndRangeWithExponentOutsideThresholds()
        ' Worked cases: 1.5 with range 1 gives four decimals while 7 gives none; 0.00001 gets
        ' exponent notation E3; a date value with a NaN range falls back to general formatting G.
        Assert.Equal("N4", FormatUtil.DistributedRangeFormatString(1.5, 1, NumberFormatCategory.Number))
        Assert.Equal("N0", FormatUtil.DistributedRangeFormatString(7, 1, NumberFormatCategory.Number))
        Assert.Equal("E3", FormatUtil.DistributedRangeFormatString(0.00001, 1, NumberFormatCategory.Number))
        Assert.Equal("N0", FormatUtil.DistributedRangeFormatString(5000000000.0, 1000, NumberFormatCategory.Currency))
        Assert.Equal("P0", FormatUtil.DistributedRangeFormatString(0.25, 1, NumberFormatCategory.Percentage))
        Assert.Equal("d", FormatUtil.DistributedRangeFormatString(45000, 30, NumberFormatCategory.DateValue))
        Assert.Equal("G", FormatUtil.DistributedRangeFormatString(45000, Double.NaN, NumberFormatCategory.DateValue))
    End Sub

    <Fact>
    Public Sub NonFiniteValuesGetTheirText()
        Assert.Equal("N/A", FormatUtil.FormatDistributedValue(Double.NaN, 1, False))
        Assert.Equal("N/A", FormatUtil.FormatSimpleValue(1.01E+300, False))
        Assert.Equal("+Infinity", FormatUtil.FormatSimpleValue(Double.PositiveInfinity, False, Language.English, "", True))
        ' Magnitudes around 1E+300 are not shown as numbers: 1.01E+300 reads N/A, while -1.0E+300
        ' reads as the minus sign U+2212 followed by infinity U+221E.
        Assert.Equal(ChrW(&H2212) & ChrW(&H221E), FormatUtil.FormatSimpleValue(-1.0E+300, False))
        ' Sampled-data markers are NaN values told apart by their bits; the two built from Int64
        ' -16 and -1 show as Filtered and Error.
        Assert.Equal("Filtered", FormatUtil.FormatSampledDataValue(BitConverter.Int64BitsToDouble(-16), False))
        Assert.Equal("Error", FormatUtil.FormatSampledDataValue(BitConverter.Int64BitsToDouble(-1), False))
    End Sub

    <Fact>
    Public Sub OptimizationFormatterHandlesTargetsDatesAndAdjustableCells()
        Assert.Equal("N/A", New OptimizationNumberFormatter(m_Context, OptQuantityType.TargetCell, False).FormatValue(Double.NaN))
        Dim dated As New OptimizationNumberFormatter(DistributionStatistic.Mean, m_Context, OptQuantityType.TargetCell, True, 400)
        Assert.Equal(DateTime.FromOADate(45000).ToString("d"), dated.FormatValue(45000))
        ' A statistic-based formatter refuses an adjustable-cell quantity and throws PalException
        ' at construction.
        Assert.Throws(Of PalException)(Function() New OptimizationNumberFormatter(DistributionStatistic.Mean, m_Context, OptQuantityType.AdjustableCell, False))
    End Sub
End Class
