''' <summary>
''' Stores the legend's position and visibility, along with two parallel zero-based arrays that hold
''' each entry's status and name. LegendEntryIn grows both arrays together, and LegendEntry and
''' LegendEntryCount read them back.
''' </summary>
Friend Class PXGLegend
    Implements IDisposable

    Private m_Position As PXGLegendPositionType
    Private m_Display As Boolean
    Private m_LegendEntry() As PXGLegendEntryStatusType
    Private m_LegendEntryName() As String
    Private m_Disposed As Boolean

    Public Property Position() As PXGLegendPositionType
        Get
            Position = m_Position
        End Get
        Set(ByVal Value As PXGLegendPositionType)
            m_Position = Value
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
    ''' Returns 0 before any entry is set; otherwise returns the array length, which is the highest
    ''' index set plus one, unset gaps included.
    ''' </summary>
    Public Function LegendEntryCount() As Integer
        On Error Resume Next
        If m_LegendEntry Is Nothing Then
            LegendEntryCount = 0
        Else
            LegendEntryCount = m_LegendEntry.Length
        End If
    End Function


    ''' <summary>
    ''' An out-of-range index is caught by On Error Resume Next, and the default status value is
    ''' returned.
    ''' </summary>
    Public Function LegendEntry(ByVal p_Index As Integer) As PXGLegendEntryStatusType
        On Error Resume Next
        LegendEntry = m_LegendEntry(p_Index)
    End Function


    ''' <summary>
    ''' UBound fails on the unallocated array, and that caught error allocates slot 0; a larger
    ''' index then grows both arrays with ReDim Preserve. Example: on an empty legend,
    ''' LegendEntryIn(3, s) gives four slots, with 0 to 2 left at their defaults. A negative index
    ''' still throws at the assignment, since error trapping is off by then.
    ''' </summary>
    Public Sub LegendEntryIn(ByVal p_Index As Integer, ByVal p_Value As PXGLegendEntryStatusType, Optional ByVal p_Name As String = "None")
        On Error Resume Next
        UBound(m_LegendEntry, 1)
        If Err.Number <> 0 Then
            ReDim Preserve m_LegendEntry(0)
            ReDim Preserve m_LegendEntryName(0)
        End If
        If p_Index > UBound(m_LegendEntry, 1) Then
            ReDim Preserve m_LegendEntry(p_Index)
            ReDim Preserve m_LegendEntryName(p_Index)
        End If
        On Error GoTo 0

        m_LegendEntry(p_Index) = p_Value
        m_LegendEntryName(p_Index) = p_Name

    End Sub


    Public Sub New()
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

    Private Sub DisposeUnmanagedResources()
    End Sub

End Class
