''' <summary>
''' Turns optimization values into display text and Excel number format strings, in one of two modes
''' fixed by the constructor used. The first constructor marks the quantity as distributed and
''' builds a DistributionNumberFormatter, to which FormatValue and ExcelNumberFormatEquivalent then
''' hand each value together with the stored statistic. The second constructor serves plain cell
''' values, optionally integer or with a known Excel format, and leaves that inner formatter as
''' Nothing. So the DistributedRange setter, which forwards to the inner formatter, needs an
''' instance from the first constructor.
''' </summary>
Public Class OptimizationNumberFormatter
    Private m_IsDistributed As Boolean
    Private m_Statistic As DistributionStatistic
    Private m_Context As ProductContext
    Private m_QuantityType As OptQuantityType
    Private m_IsDate As Boolean
    ''' <summary>
    ''' NaN means no range was given; the inner formatter then gets 100 while this field stays NaN,
    ''' so the getter still returns NaN.
    ''' </summary>
    Private m_DistributedRange As Double = Double.NaN
    Private m_DistributionNumberFormatter As DistributionNumberFormatter
    Private m_IsInteger As Boolean
    Private m_KnownNonDistributedCellNumberFormat As String

    Public Sub New(p_Statistic As DistributionStatistic, p_Context As ProductContext, _
        p_QuantityType As OptQuantityType, p_IsDate As Boolean, _
        Optional p_DistributedRange As Double = Double.NaN)
        ' Rejecting adjustable cells here means a distributed formatter never holds
        ' AdjustableCell.
        If p_QuantityType = OptQuantityType.AdjustableCell Then
            Throw New PalException("The constructor for distributed quantities cannot be used for adjustable cells.")
        End If
        m_IsDistributed = True
        m_Statistic = p_Statistic
        m_Context = p_Context
        m_QuantityType = p_QuantityType
        m_IsDate = p_IsDate
        m_DistributedRange = p_DistributedRange
        ' Dates use the DateValue category and everything else Number.
        m_DistributionNumberFormatter = New DistributionNumberFormatter(p_Context, If(Double.IsNaN(m_DistributedRange), 100, m_DistributedRange), CType(If(p_IsDate, NumberFormatCategory.DateValue, NumberFormatCategory.Number), NumberFormatCategory), "", False)
    End Sub

    Public Sub New(p_Context As ProductContext, p_QuantityType As OptQuantityType, p_IsDate As Boolean, _
         Optional p_IsInteger As Boolean = False, _
        Optional p_KnownNonDistributedCellNumberFormat As String = Nothing)
        m_IsDistributed = False
        m_Context = p_Context
        m_QuantityType = p_QuantityType
        m_IsDate = p_IsDate
        m_IsInteger = p_IsInteger
        m_KnownNonDistributedCellNumberFormat = p_KnownNonDistributedCellNumberFormat
    End Sub

    Public ReadOnly Property IsDistributed As Boolean
        Get
            Return m_IsDistributed
        End Get
    End Property

    Public ReadOnly Property DistributionStatistic As DistributionStatistic
        Get
            Return m_Statistic
        End Get
    End Property

    Public Property DistributedRange() As Double
        Get
            Return m_DistributedRange
        End Get
        Set(ByVal Value As Double)
            ' The inner formatter is updated before the field, so the getter returns the new value
            ' only once forwarding has succeeded.
            m_DistributionNumberFormatter.DistributedRange_Set(Value)
            m_DistributedRange = Value
        End Set
    End Property

    Public Function FormatValue(p_Value As Double, Optional supportNA As Boolean = True) As String
        ' Only target cells get the NA text, and only with supportNA; both NaN and the VB6 NaN
        ' value count, while other quantity types pass NaN on to normal formatting.
        If supportNA AndAlso m_QuantityType = OptQuantityType.TargetCell AndAlso (Double.IsNaN(p_Value) OrElse DoubleUtil.IsVB6NaN(p_Value)) Then
            Return m_Context.CommonString(CommonString.ValueNA, Nothing, Nothing, Nothing)
        End If
        If m_IsDistributed Then
            Return m_DistributionNumberFormatter.FormatStatistic(p_Value, m_Statistic)
        Else
            Return FormatUtil.FormatSimpleValue(p_Value, m_IsDate, m_Context.Language, "0.0000", True, m_IsInteger)
        End If
    End Function

    Public Function ExcelNumberFormatEquivalent(p_Value As Double) As String
        If m_IsDistributed Then
            Return m_DistributionNumberFormatter.ExcelNumberFormatEquivalent(p_Value, m_Statistic)
        Else
            ' A format from the second constructor wins; otherwise the choice depends on m_IsDate
            ' alone, ignoring p_Value and m_IsInteger.
            If m_KnownNonDistributedCellNumberFormat Is Nothing Then
                ' if not provided, make a guess.
                If m_IsDate Then
                    Return "m/d/yyyy"
                Else
                    Return "0.0000"
                End If
            Else
                Return m_KnownNonDistributedCellNumberFormat
            End If
        End If
    End Function

End Class
