' Holds the markers drawn on a chart as parallel zero-based arrays of X value, Y value, label and
' curve index, together with one font, a colour, an orientation and a display flag. Each array can
' be filled whole through its Put method or one element at a time through its In method, and
' copied out through its Get method. The arrays are sized independently, and Count reports only
' the X array. The marker owns its font and disposes it when the font is replaced or the marker is
' disposed.
Imports Galvator.DT.Graphing.Layout

Friend Class PXGMarker 
    Implements IDisposable

    Private m_Font As PXGFont
    Private m_Color As System.Drawing.Color
    Private m_Display As Boolean
    Private m_XValues() As Double
    Private m_YValues() As Double
    Private m_Labels() As String
    Private m_CurveIndex() As Integer
    Private m_Disposed As Boolean
    Private m_Orientation As TextOrientation

    ''' <summary>
    ''' Returns zero when no X values are stored; the Y, label and curve index arrays may have other
    ''' lengths.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            If m_XValues Is Nothing Then Return 0
            Return m_XValues.Length
        End Get
    End Property

    Public Property Font() As PXGFont
        Get
            Font = m_Font
        End Get
        Set(ByVal Value As PXGFont)
            ' Setting a different font disposes the old one; assigning the current instance again
            ' leaves it alive.
            If m_Font IsNot Nothing AndAlso m_Font IsNot Value Then m_Font.Dispose()
            m_Font = Value
        End Set
    End Property


    Public Property Color() As System.Drawing.Color
        Get
            Color = m_Color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_Color = Value
        End Set
    End Property


    Public Property Display() As Boolean
        Get
            Display = m_Display
        End Get
        Set(ByVal Value As Boolean)
            m_Display = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns 0 for an index outside the array or when nothing is stored, because the failed read
    ''' is skipped and v keeps its starting value.
    ''' </summary>
    Public Function X(ByVal p_Index As Integer) As Double
        On Error Resume Next
        Dim v As Double
        v = 0
        v = m_XValues(p_Index)
        Return v
    End Function


    ''' <summary>
    ''' Copies the input into a new zero-based array of the same length, replacing any earlier
    ''' values. An empty input leaves an empty array, and Nothing throws at .Length.
    ''' </summary>
    Public Sub PutXArray(ByVal p_Values() As Double)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = p_Values.Length
        tmp_Min = LBound(p_Values, 1)
        ReDim m_XValues(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            m_XValues(tmp_Loop) = p_Values(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub


    ''' <summary>
    ''' Replaces the caller's array with an element-by-element copy, so later edits on either side
    ''' do not affect the other. It throws if no X values have been stored.
    ''' </summary>
    Public Sub GetXArray(ByRef p_Values() As Double)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = m_XValues.Length
        tmp_Min = LBound(m_XValues, 1)
        ReDim p_Values(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            p_Values(tmp_Loop) = m_XValues(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub


    ''' <summary>
    ''' ReDim Preserve sets the length to p_Index + 1, so values must be added in rising index
    ''' order: Xin(2, v) after five values keeps only indexes 0 to 2. Yin, LabelsIn and CurveIndexIn
    ''' behave the same way.
    ''' </summary>
    Public Sub Xin(ByVal p_Index As Integer, ByVal p_Value As Double)
        ReDim Preserve m_XValues(p_Index)
        m_XValues(p_Index) = p_Value
    End Sub


    ''' <summary>
    ''' Unlike X, this throws for an index outside the array.
    ''' </summary>
    Public Function Y(ByVal p_Index As Integer) As Double
        Y = m_YValues(p_Index)
    End Function


    Public Sub PutYArray(ByVal p_Values() As Double)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = p_Values.Length
        tmp_Min = LBound(p_Values, 1)
        ReDim m_YValues(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            m_YValues(tmp_Loop) = p_Values(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub


    Public Sub GetYArray(ByRef p_Values() As Double)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = m_YValues.Length
        tmp_Min = LBound(m_YValues, 1)
        ReDim p_Values(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            p_Values(tmp_Loop) = m_YValues(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub


    Public Sub Yin(ByVal p_Index As Integer, ByVal p_Value As Double)
        ReDim Preserve m_YValues(p_Index)
        m_YValues(p_Index) = p_Value
    End Sub


    ''' <summary>
    ''' Returns vbNullString when no labels are stored or the index is out of range. The bounds test
    ''' handles an out-of-range index, and On Error Resume Next covers the unallocated array.
    ''' </summary>
    Public Function Labels(ByVal p_Index As Integer) As String
        On Error Resume Next
        Labels = vbNullString
        If p_Index <= UBound(m_Labels, 1) And p_Index >= LBound(m_Labels, 1) Then
            Labels = m_Labels(p_Index)
        End If
    End Function


    Public Sub PutLabels(ByVal p_Values() As String)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = p_Values.Length
        tmp_Min = LBound(p_Values, 1)
        ReDim m_Labels(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            m_Labels(tmp_Min) = p_Values(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub


    Public Sub GetLabels(ByRef p_Values() As String)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = m_Labels.Length
        tmp_Min = LBound(m_Labels, 1)
        ReDim p_Values(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            p_Values(tmp_Loop) = m_Labels(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub


    Public Sub LabelsIn(ByVal p_Index As Integer, ByVal p_Value As String)
        ReDim Preserve m_Labels(p_Index)
        m_Labels(p_Index) = p_Value
    End Sub


    ''' <summary>
    ''' Like Y, this throws for an index outside the array.
    ''' </summary>
    Public Function CurveIndex(ByVal p_Index As Integer) As Integer
        CurveIndex = m_CurveIndex(p_Index)
    End Function


    Public Sub PutCurveIndexArray(ByVal p_Values() As Integer)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = p_Values.Length
        tmp_Min = LBound(p_Values, 1)
        ReDim m_CurveIndex(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            m_CurveIndex(tmp_Loop) = p_Values(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub


    Public Sub GetCurveIndexArray(ByRef p_Values() As Integer)
        Dim tmp_Max As Integer
        Dim tmp_Min As Integer
        Dim tmp_Loop As Integer
        tmp_Max = m_CurveIndex.Length
        tmp_Min = LBound(m_CurveIndex, 1)
        ReDim p_Values(tmp_Max - 1)
        For tmp_Loop = 0 To tmp_Max - 1
            p_Values(tmp_Loop) = m_CurveIndex(tmp_Min)
            tmp_Min = tmp_Min + 1
        Next tmp_Loop
    End Sub

    Public Sub CurveIndexIn(ByVal p_Index As Integer, ByVal p_Value As Integer)
        ReDim Preserve m_CurveIndex(p_Index)
        m_CurveIndex(p_Index) = p_Value
    End Sub

    Friend Property Orientation() As TextOrientation
        Get
            Orientation = m_Orientation
        End Get
        Set(ByVal Value As TextOrientation)
            m_Orientation = Value
        End Set
    End Property

    ''' <summary>
    ''' Each marker starts with its own PXGFont, so Font is not Nothing until the marker is
    ''' disposed.
    ''' </summary>
    Public Sub New()
        m_Font = New PXGFont
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        If Not m_Disposed Then
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Friend Sub CheckDisposed()
        If m_Disposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

    ''' <summary>
    ''' Releases the owned font; errors are swallowed so disposal always finishes.
    ''' </summary>
    Private Sub DisposeUnmanagedResources()
        On Error Resume Next
        If m_Font IsNot Nothing Then
            m_Font.Dispose()
            m_Font = Nothing
        End If
        On Error GoTo 0
    End Sub

End Class
