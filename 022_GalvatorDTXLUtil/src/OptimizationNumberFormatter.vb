' Turns optimizer values into display strings and gives the matching Excel number format, in one
' of two modes fixed at construction: distributed, driven by an OptimizerStatistic, or
' undistributed. Both constructors build a DistributionNumberFormatter, either from default
' settings or from a parsed known cell format, and FormatValue passes most values on to it. The
' formatter can be replaced through SetCustomNumberFormatter. Cloning goes through the copy
' constructor, which rebuilds the formatter instead of sharing it. The DistributedRange setter
' keeps the stored range and any existing formatter in step.
Option Explicit On
Option Strict On
Imports Galvator.DT.Core

Public Class OptimizationNumberFormatter
    Implements ICloneable
    ' Formats numbers in the Optimization Dashboard. As with CellNumberFormatter in
    ' Simulation there are two types of Number Formatter being modeled here
    ' 
    ' 1) Distributed - Distribution Statistics or some Target Cell statistics
    ' 2) Undistributed - Constraints, Adjustables, SolutionValues
    Friend Context As ProductContext
    Friend QuantityType As OptQuantityType
    Friend IsDate As Boolean
    Friend IsInteger As Boolean
    Friend KnownCellNumberFormat As String
    ''' <summary>
    ''' Chooses the branch taken in FormatValue and ExcelNumberFormatEquivalent.
    ''' </summary>
    Private m_IsDistributed As Boolean
    Private m_Statistic As OptimizerStatistic
    ''' <summary>
    ''' Stays Nothing for the TooClose statistic, and becomes Nothing after
    ''' SetCustomNumberFormatter(Nothing).
    ''' </summary>
    Private m_DistributionNumberFormatter As DistributionNumberFormatter
    ''' <summary>
    ''' NaN means no range was given; wherever a formatter is built, NaN is replaced with
    ''' DEFAULT_DISTRIBUTED_RANGE.
    ''' </summary>
    Private m_DistributedRange As Double = Double.NaN
    Private Const DEFAULT_DISTRIBUTED_RANGE As Double = 100.0
    ' Constructor for distributed quantities:
    Public Sub New(p_Statistic As OptimizerStatistic,
                   p_Context As ProductContext,
                   p_QuantityType As OptQuantityType,
                   p_IsDate As Boolean,
                   Optional p_DistributedRange As Double = Double.NaN,
                   Optional p_KnownCellNumberFormat As String = Nothing)
        ' A quantity type whose value is 0 is rejected, which the message ties to adjustable
        ' cells.
        If p_QuantityType = 0 Then
            Throw New PalException("The constructor for distributed quantities cannot be used for adjustable cells.")
        End If
        Me.m_IsDistributed = True
        Me.m_Statistic = p_Statistic
        Me.Context = p_Context
        Me.QuantityType = p_QuantityType
        Me.IsDate = p_IsDate
        Me.m_DistributedRange = p_DistributedRange
        Me.KnownCellNumberFormat = p_KnownCellNumberFormat
        ' TooClose is formatted with "P2" in FormatValue, so no formatter is built and the
        ' DistributedRange setter has nothing to update.
        If (Not Me.m_Statistic = OptimizerStatistic.TooClose) Then ' unnecessary to get number formatter 
            Me.m_DistributionNumberFormatter = Me.GetDistributionNumberFormatter()
        End If
    End Sub
    ''' <summary>
    ''' For example, with the range left at NaN and no known format, this builds a Number formatter
    ''' (DateValue when IsDate) with range 100, an empty currency symbol and False.
    ''' </summary>
    Private Function GetDistributionNumberFormatter() As DistributionNumberFormatter
        If Not Me.m_IsDistributed Then
            Throw New PalException("DistributionNumberFormatter can only be obtained if m_Distributed=True.")
        End If
        If Me.KnownCellNumberFormat Is Nothing Then
            Return New DistributionNumberFormatter(Me.Context,
                                           If(Double.IsNaN(Me.m_DistributedRange), DEFAULT_DISTRIBUTED_RANGE, Me.m_DistributedRange),
                                           If(Me.IsDate,
                                           NumberFormatCategory.DateValue,
                                           NumberFormatCategory.Number),
                                           "",
                                           False)
        Else
            ' The known format supplies the category and currency settings instead of the
            ' IsDate-based defaults.
            Dim PNF As New ParsedExcelNumberFormat(Me.KnownCellNumberFormat)
            With PNF
                Return New DistributionNumberFormatter(Me.Context,
                                               If(Double.IsNaN(Me.m_DistributedRange), DEFAULT_DISTRIBUTED_RANGE, Me.m_DistributedRange),
                                               .Category,
                                               .CurrencySymbol,
                                               .CurrencySymbolAfterText)
            End With
        End If
    End Function
    ' Constructor for undistributed quantities:
    Public Sub New(p_Context As ProductContext,
                   p_QuantityType As OptQuantityType,
                   p_IsDate As Boolean,
                   Optional p_IsInteger As Boolean = False,
                   Optional p_KnownCellNumberFormat As String = Nothing)
        Me.m_IsDistributed = False
        Me.Context = p_Context
        Me.QuantityType = p_QuantityType
        Me.IsDate = p_IsDate
        Me.IsInteger = p_IsInteger
        Me.KnownCellNumberFormat = p_KnownCellNumberFormat
        ' m_DistributedRange still holds its NaN initializer here, so this constructor always
        ' builds its formatter with the range 100.
        If Me.KnownCellNumberFormat Is Nothing Then
            Me.m_DistributionNumberFormatter =
                New DistributionNumberFormatter(Me.Context,
                                           If(Double.IsNaN(Me.m_DistributedRange), DEFAULT_DISTRIBUTED_RANGE, Me.m_DistributedRange),
                                           If(Me.IsDate,
                                           NumberFormatCategory.DateValue,
                                           NumberFormatCategory.Number),
                                           "",
                                           False)
        Else
            Dim PNF As New ParsedExcelNumberFormat(Me.KnownCellNumberFormat)
            With PNF
                Me.m_DistributionNumberFormatter =
                New DistributionNumberFormatter(Me.Context,
                                           If(Double.IsNaN(Me.m_DistributedRange), DEFAULT_DISTRIBUTED_RANGE, Me.m_DistributedRange),
                                           .Category,
                                           .CurrencySymbol,
                                           .CurrencySymbolAfterText)
            End With
        End If
    End Sub
    ''' <summary>
    ''' The distribution formatter is rebuilt, not shared, so one set through
    ''' SetCustomNumberFormatter is not carried over. For an undistributed source it is built as the
    ''' undistributed constructor builds it.
    ''' </summary>
    Public Sub New(ByVal p_Formatter As OptimizationNumberFormatter)
        Me.m_IsDistributed = p_Formatter.IsDistributed
        Me.m_Statistic = p_Formatter.OptimizerStatistic
        Me.m_DistributedRange = p_Formatter.DistributedRange
        Me.Context = p_Formatter.Context
        Me.QuantityType = p_Formatter.QuantityType
        Me.IsDate = p_Formatter.IsDate
        Me.IsInteger = p_Formatter.IsInteger
        Me.KnownCellNumberFormat = p_Formatter.KnownCellNumberFormat
        If Me.m_IsDistributed Then
            ' TooClose again skips building a formatter, as in the distributed constructor.
            If Not Me.m_Statistic = OptimizerStatistic.TooClose Then     ' unnecessary to get number formatter 
                Me.m_DistributionNumberFormatter = Me.GetDistributionNumberFormatter()
            End If
        Else
            ' The formatter is taken from a temporary undistributed instance, whose range is NaN.
            ' The rebuilt formatter therefore uses 100, even though the source's DistributedRange
            ' was copied above.
            Me.m_DistributionNumberFormatter = New OptimizationNumberFormatter(Me.Context, Me.QuantityType, Me.IsDate, Me.IsInteger, Me.KnownCellNumberFormat).m_DistributionNumberFormatter
        End If
    End Sub
    Public ReadOnly Property IsDistributed As Boolean
        Get
            Return Me.m_IsDistributed
        End Get
    End Property
    Public ReadOnly Property OptimizerStatistic As OptimizerStatistic
        Get
            Return Me.m_Statistic
        End Get
    End Property
    Public Property DistributedRange As Double
        Get
            Return Me.m_DistributedRange
        End Get
        Set(value As Double)
            ' The formatter is updated first, when one exists, so later output uses the new range.
            If Me.m_DistributionNumberFormatter IsNot Nothing Then
                Me.m_DistributionNumberFormatter.DistributedRange_Set(value)
            End If
            Me.m_DistributedRange = value
        End Set
    End Property
    Public Function FormatValue(p_Value As Double, Optional supportNA As Boolean = True, _
                                Optional p_DisallowDecimalPointIntegers As Boolean = False) As String
        ' "N/A"-style text replaces NaN, or the VB6 NaN value, only for target cells and only when
        ' supportNA is True.
        If supportNA Then
            If Me.QuantityType = OptQuantityType.TargetCell Then
                If Double.IsNaN(p_Value) OrElse DoubleUtil.IsVB6NaN(p_Value) Then
                    Return Me.Context.CommonString(CommonString.ZZTranslateNAIE, Nothing, Nothing, Nothing)
                End If
            End If
        End If
        If Me.m_IsDistributed Then
            If Me.m_Statistic = OptimizerStatistic.TooClose Then   ' special case - make it a %format
                ' Percent with two decimals, so 0.1234 shows as 12.34 with the current culture's
                ' percent symbol.
                Return Format(p_Value, "P2")
            Else
                ' A decimal point is requested only when IsInteger is False and the value is not
                ' integral, and only if the known format contains "." or the value's order of
                ' magnitude is below 2.
                Dim l_AddDecimalPoint As Boolean = (Not Me.IsInteger) AndAlso ((Not DoubleUtil.IsIntegerDoubleValue(p_Value, True)) _
                    AndAlso ((Me.KnownCellNumberFormat IsNot Nothing AndAlso Me.KnownCellNumberFormat.Contains(".")) OrElse DoubleUtil.OrderOfMagnitude(p_Value) < 2))
                Return Me.m_DistributionNumberFormatter.FormatStatistic(p_Value, Me.OptimizerStatisticToDistributionStatistic(Me.m_Statistic), l_AddDecimalPoint)
            End If
        Else
            ' This is Nothing after
            ' SetCustomNumberFormatter(Nothing). The value then goes to FormatSimpleValue with the
            ' pattern 0.0000.
            If Me.m_DistributionNumberFormatter IsNot Nothing Then
                ' Undistributed values are formatted as plain variable values, with a decimal
                ' point unless IsInteger is set. p_DisallowDecimalPointIntegers has no effect on
                ' this path.
                Return Me.m_DistributionNumberFormatter.FormatStatistic(p_Value, DistributionStatistic.XValueOrVariableValue, Not Me.IsInteger)
            Else
                ' Fallback when no formatter exists; the decimal point is suppressed if either
                ' IsInteger or p_DisallowDecimalPointIntegers is True.
                Return FormatUtil.FormatSimpleValue(p_Value, Me.IsDate, Me.Context.Language, "0.0000",
                                                    True, (Me.IsInteger Or p_DisallowDecimalPointIntegers))
            End If
        End If
    End Function
    Public Function ExcelNumberFormatEquivalent(p_Value As Double) As String
        If Me.m_IsDistributed Then
            Select Case Me.m_Statistic
                ' These statistics reuse the cell's own format, which is Nothing when none was
                ' supplied.
                Case OptimizerStatistic.XValue, OptimizerStatistic.Mean, OptimizerStatistic.StdDeviation,
                    OptimizerStatistic.Minimum, OptimizerStatistic.Median, OptimizerStatistic.Maximum, OptimizerStatistic.Converged
                    Return Me.KnownCellNumberFormat
                Case OptimizerStatistic.Target
                    If Me.IsDate Then
                        ' Only Target with a date value asks the formatter, which calls it with
                        ' DistributionStatistic.Target.
                        Return Me.m_DistributionNumberFormatter.ExcelNumberFormatEquivalent(p_Value, OptimizerStatisticToDistributionStatistic(Me.m_Statistic))
                    Else
                        Return Me.KnownCellNumberFormat
                    End If
                Case OptimizerStatistic.Skewness,
                    OptimizerStatistic.Kurtosis, OptimizerStatistic.Variance
                    Return "General"
                Case OptimizerStatistic.TooClose
                    Return "0.00%"
                Case Else
                    Return "General"
            End Select
        Else
            ' should be an undistributed value. Must return a dotnet friendly numberformat string
            If Me.KnownCellNumberFormat Is Nothing Then
                ' going to code this part since this is the first time we have seen it for "undistributed values"
                ' probably needs revision if things become more complex than the basic formatting we have going on now
                If Me.IsDate Then
                    Return "m/d/yyyy"
                Else
                    Return "0.0000"
                End If
            Else
                Return Me.KnownCellNumberFormat
            End If
        End If
    End Function
    ''' <summary>
    ''' Accepts Nothing, which sends undistributed values to the FormatValue fallback.
    ''' </summary>
    Public Sub SetCustomNumberFormatter(p_CustomNumberFormatter As DistributionNumberFormatter)
        Me.m_DistributionNumberFormatter = p_CustomNumberFormatter
    End Sub
    ''' <summary>
    ''' The clone is an independent instance from the copy constructor.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return New OptimizationNumberFormatter(Me)
    End Function
    ''' <summary>
    ''' Converged and TooClose have no distribution counterpart and raise ArgumentException.
    ''' FormatValue never passes TooClose here, because it branches on that statistic first.
    ''' </summary>
    Private Function OptimizerStatisticToDistributionStatistic(p_Statistic As OptimizerStatistic) As DistributionStatistic
        If p_Statistic = OptimizerStatistic.Converged OrElse p_Statistic = OptimizerStatistic.TooClose Then
            Throw New ArgumentException
        End If
        With p_Statistic
            Select Case p_Statistic
                Case OptimizerStatistic.Variance
                    Return DistributionStatistic.Variance
                Case OptimizerStatistic.StdDeviation
                    Return DistributionStatistic.StdDeviation
                Case OptimizerStatistic.XValue
                    Return DistributionStatistic.XValueOrVariableValue
                Case OptimizerStatistic.Mean
                    Return DistributionStatistic.Mean
                Case OptimizerStatistic.Median
                    Return DistributionStatistic.Median
                Case OptimizerStatistic.Maximum
                    Return DistributionStatistic.Maximum
                Case OptimizerStatistic.Minimum
                    Return DistributionStatistic.Minimum
                Case OptimizerStatistic.Kurtosis
                    Return DistributionStatistic.Kurtosis
                Case OptimizerStatistic.Target
                    Return DistributionStatistic.Target
                Case OptimizerStatistic.Skewness
                    Return DistributionStatistic.Skewness
                ' Any statistic not listed is treated as a plain variable value.
                Case Else
                    Return DistributionStatistic.XValueOrVariableValue
            End Select
        End With
    End Function
End Class
