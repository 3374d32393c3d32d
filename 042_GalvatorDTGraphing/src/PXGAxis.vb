''' <summary>
''' Settings of one graph axis as the Chart-in-Excel code needs them: range, ticks, scaling,
''' formats, fonts, tick labels and (for the summary trend's X axis) zone labels. Title and
''' tick label font are owned here and disposed with this object.
''' </summary>
Friend Class PXGAxis
    Implements IDisposable

    Private m_Title As New PXGTitle
    Private m_TickLabelFont As New PXGFont
    Private m_TickLabels() As String = New String() {}
    Private m_ZoneLabels() As String = New String() {}
    Private m_ZoneLabelsSmall() As String = New String() {}
    Private m_ZoneLabelsMin() As Double = New Double() {}
    Private m_ZoneLabelsMax() As Double = New Double() {}
    Private m_Disposed As Boolean

    Public Property Min As Double
    Public Property Max As Double
    Public Property NumberOfTicks As Integer
    Public Property LogScale As Boolean
    Public Property Display As Boolean
    Public Property DisplayTickLabels As Boolean = True
    Public Property DisplayGridlines As Boolean
    Public Property DisplayScaleFactor As Boolean
    Public Property DisplayZoneLabels As Boolean
    Public Property DisplayOverlayOnSecondary As Boolean
    Public Property ForceXTickLabelHorizontal As Boolean
    Public Property DateScaling As Boolean
    ''' <summary>The .NET date pattern of the tick labels (when DateScaling).</summary>
    Public Property DateFormatDotNET As String = String.Empty
    ''' <summary>The Excel date format the chart uses (when DateScaling).</summary>
    Public Property DateFormat As String = String.Empty
    Public Property ExcelNumberFormat As String = String.Empty
    Public Property ScaleFactor As ScaleFactor = ScaleFactor.None

    Public Property Title As PXGTitle
        Get
            Return m_Title
        End Get
        Set(value As PXGTitle)
            m_Title = value
        End Set
    End Property

    Public Property TickLabelFont As PXGFont
        Get
            Return m_TickLabelFont
        End Get
        Set(value As PXGFont)
            m_TickLabelFont = value
        End Set
    End Property

    ''' <summary>True when the axis values are shown divided by a power of ten.</summary>
    Public ReadOnly Property IsScaling As Boolean
        Get
            Return ScaleFactor <> ScaleFactor.None AndAlso GraphAxis.ScaleFactorNumericValueFromEnum(ScaleFactor) <> 0
        End Get
    End Property

    ''' <summary>The divisor of the scale factor as text, e.g. "1000" for thousands.</summary>
    Public ReadOnly Property DisplayUnitCustom As String
        Get
            Return CStr(10.0 ^ GraphAxis.ScaleFactorNumericValueFromEnum(ScaleFactor))
        End Get
    End Property

    Public Sub PutTickLabels(p_Labels() As String)
        m_TickLabels = If(p_Labels, New String() {})
    End Sub

    ''' <summary>The tick label at a 0-based index; empty beyond the labels put.</summary>
    Public ReadOnly Property TickLabel(p_Index As Integer) As String
        Get
            If p_Index < 0 OrElse p_Index >= m_TickLabels.Length Then Return String.Empty
            Return m_TickLabels(p_Index)
        End Get
    End Property

    Public Sub PutZoneLabels(p_Labels() As String)
        m_ZoneLabels = If(p_Labels, New String() {})
    End Sub

    Public Sub PutZoneLabelsSmall(p_Labels() As String)
        m_ZoneLabelsSmall = If(p_Labels, New String() {})
    End Sub

    Public Sub PutZoneLabelsMin(p_Values() As Double)
        m_ZoneLabelsMin = If(p_Values, New Double() {})
    End Sub

    Public Sub PutZoneLabelsMax(p_Values() As Double)
        m_ZoneLabelsMax = If(p_Values, New Double() {})
    End Sub

    Public ReadOnly Property ZoneLabel(p_Index As Integer) As String
        Get
            Return m_ZoneLabels(p_Index)
        End Get
    End Property

    Public ReadOnly Property ZoneLabelSmall(p_Index As Integer) As String
        Get
            Return m_ZoneLabelsSmall(p_Index)
        End Get
    End Property

    Public ReadOnly Property ZoneLabelsMin(p_Index As Integer) As Double
        Get
            Return m_ZoneLabelsMin(p_Index)
        End Get
    End Property

    Public ReadOnly Property ZoneLabelsMax(p_Index As Integer) As Double
        Get
            Return m_ZoneLabelsMax(p_Index)
        End Get
    End Property

    ''' <summary>The length of all full zone labels together.</summary>
    Public Function ZoneLabelsTotalCharacters() As Integer
        Return m_ZoneLabels.Sum(Function(s) If(s Is Nothing, 0, s.Length))
    End Function

    Friend Sub Dispose() Implements IDisposable.Dispose
        If m_Disposed Then Exit Sub
        If m_Title IsNot Nothing Then m_Title.Dispose() : m_Title = Nothing
        If m_TickLabelFont IsNot Nothing Then m_TickLabelFont.Dispose() : m_TickLabelFont = Nothing
        m_Disposed = True
        GC.SuppressFinalize(Me)
    End Sub

End Class
