' Holds the labels and probabilities for one delimiter pair on a graph: left and right x-values
' with their display strings, and parallel lists of left and right cumulative p-values.
' AddPValueLeft and AddPValueRight append to these lists and also build percentage texts joined by
' line feeds. For each entry they record its 1-based start and length in that text, so a caller
' can pick out or color single lines. The right side is shown as 1 minus the value and the center
' as right minus left, so each right value must be added after the left value at the same index.
' Indexed getters return fixed defaults instead of failing on a bad index.
Option Strict On
Imports Galvator.DT.Core

Friend Class PXGDelimiter
   Implements IDisposable

   ''' <summary>
   ''' Starts as a font this class creates and owns; the Font setter disposes it only while it is
   ''' still this default.
   ''' </summary>
   Private m_Font As New PXGFont
   Private m_FontIsDefault As Boolean = True
   Private m_Color As Color 'Actual (mixed) color of Delimiter string line.
   Private m_Display As Boolean
   Private m_TextStringLeft As String
   Private m_TextStringRight As String
   Private m_XValueLeft As Double
   Private m_XValueRight As Double
   Private m_PTextStringLeft As String
   Private m_PTextStringCenter As String
   Private m_PTextStringRight As String
   ''' <summary>
   ''' The three value arrays begin with one NegativeInfinity element, set in Class_Initialize,
   ''' which marks the list as empty until the first Add call overwrites it.
   ''' </summary>
   Private m_PValueLeftArray() As Double
   Private m_PValueRightArray() As Double
   Private m_PValueCenterArray() As Double
   ''' <summary>
   ''' 1-based character offsets and lengths of each entry inside the matching PText string, filled
   ''' alongside the value arrays.
   ''' </summary>
   Private m_PValueLeftStart() As Integer
   Private m_PValueCenterStart() As Integer
   Private m_PValueRightStart() As Integer
   Private m_PValueLeftLength() As Integer
   Private m_PValueCenterLength() As Integer
   Private m_PValueRightLength() As Integer
   Private m_NumberOfDisplayedDelimiters As Integer
   ''' <summary>
   ''' Sized by the NumberOfDisplayedDelimiters setter and Nothing until that setter runs.
   ''' </summary>
   Private m_ColorOfDisplayedDelimiters() As Color
   Private m_Disposed As Boolean

   ''' <summary>
   ''' Called from New so that the first-entry test in both Add methods can read element 0 of each
   ''' value array.
   ''' </summary>
   Private Sub Class_Initialize()
      ReDim m_PValueLeftArray(0)
      m_PValueLeftArray(0) = Double.NegativeInfinity
      ReDim m_PValueRightArray(0)
      m_PValueRightArray(0) = Double.NegativeInfinity
      ReDim m_PValueCenterArray(0)
      m_PValueCenterArray(0) = Double.NegativeInfinity
   End Sub

   ''' <summary>
   ''' Default indexer that formats the stored left value as a percentage with one decimal, e.g.
   ''' 0.05 gives "5.0%". An index outside the array raises an error that On Error Resume Next
   ''' skips, which leaves 0 and returns "0.0%".
   ''' </summary>
   Default Public ReadOnly Property PValueLeftArray(ByVal p_Index As Integer) As String
      Get
         On Error Resume Next
         Dim l_Value As Double
         l_Value = CDbl(0)
         'Return the p-value for the specified interval (i.e., intervals between ticks).
         l_Value = m_PValueLeftArray(p_Index)
         Return String.Format("{0}{1}", String.Empty, Format(l_Value, "0.0%"))
      End Get
   End Property

   ''' <summary>
   ''' Center values are right minus left and are filled only by AddPValueRight; a bad index returns
   ''' "0.0%".
   ''' </summary>
   Public ReadOnly Property PValueCenterArray(ByVal p_Index As Integer) As String
      Get
         On Error Resume Next
         Dim l_Value As Double
         l_Value = CDbl(0)
         'Return the p-value for the specified interval (i.e., intervals between ticks).
         l_Value = m_PValueCenterArray(p_Index)
         Return String.Format("{0}{1}", String.Empty, Format(l_Value, "0.0%"))
      End Get
   End Property

   Public ReadOnly Property PValueRightArray(ByVal p_Index As Integer) As String
      Get
         On Error Resume Next
         Dim l_Value As Double
         l_Value = CDbl(0)
         'Return the p-value for the specified interval (i.e., intervals between ticks).
         l_Value = m_PValueRightArray(p_Index)
         ' Shows the upper tail, 1 minus the stored value: 0.95 gives "5.0%". A bad index leaves 0
         ' and gives "100.0%".
         Return String.Format("{0}", Format(1.0 - l_Value, "0.0%"))
      End Get
   End Property

   Public Property TextStringLeft() As String
      Get
         TextStringLeft = CStr(String.Empty)
         On Error Resume Next
         TextStringLeft = m_TextStringLeft
      End Get
      Set(ByVal Value As String)
         ' Stored trimmed; a later XValueLeft assignment overwrites this text.
         m_TextStringLeft = Trim(Value)
      End Set
   End Property

   Public Property TextStringRight() As String
      Get
         TextStringRight = CStr(String.Empty)
         On Error Resume Next
         TextStringRight = m_TextStringRight
      End Get
      Set(ByVal Value As String)
         m_TextStringRight = Trim(Value)
      End Set
   End Property

   Public Property Font() As PXGFont
      Get
         Return m_Font
      End Get
      Set(ByVal Value As PXGFont)
         ' Ownership rule: only the font created by this class is disposed when it is replaced.
         ' Once a caller's font is assigned, later replacements leave the old one to its owner.
         ' Dispose still disposes whatever font is held at that time.
         If m_FontIsDefault AndAlso m_Font IsNot Nothing AndAlso m_Font IsNot Value Then m_Font.Dispose()
         m_FontIsDefault = False
         m_Font = Value
      End Set
   End Property

   Public Property Color() As Color
      Get
         Return m_Color
      End Get
      Set(ByVal value As Color)
         m_Color = value
      End Set
   End Property

   Public Property Display() As Boolean
      Get
         Return m_Display
      End Get
      Set(ByVal Value As Boolean)
         m_Display = Value
      End Set
   End Property

   Public Property XValueLeft() As Double
      Get
         Return m_XValueLeft
      End Get
      Set(ByVal Value As Double)
         m_XValueLeft = Value
         ' Negative infinity is shown as a minus sign and the infinity symbol; any other value
         ' goes through CStr, which follows the current culture.
         If (Double.IsNegativeInfinity(Value)) Then
            m_TextStringLeft = String.Format("-{0}", ChrW(&H221E))
         Else
            m_TextStringLeft = String.Format("{0}", CStr(m_XValueLeft))
         End If
      End Set
   End Property

   Public Property XValueRight() As Double
      Get
         Return m_XValueRight
      End Get
      Set(ByVal Value As Double)
         m_XValueRight = Value
         ' Only positive infinity gets the symbol; a right value of negative infinity falls
         ' through to CStr.
         If (Double.IsPositiveInfinity(Value)) Then
            m_TextStringRight = String.Format("+{0}", ChrW(&H221E))
         Else
            m_TextStringRight = String.Format("{0}", CStr(m_XValueRight))
         End If
      End Set
   End Property

   Public ReadOnly Property PTextStringRight() As String
      Get
         ' Returns the line-feed-joined list built by AddPValueRight, each entry already shown as
         ' 1 minus its value; it is Nothing until the first call.
         PTextStringRight = String.Empty
         On Error Resume Next
         PTextStringRight = m_PTextStringRight
      End Get
   End Property

   Public ReadOnly Property PTextStringLeft() As String
      Get
         PTextStringLeft = String.Empty
         On Error Resume Next
         PTextStringLeft = m_PTextStringLeft
      End Get
   End Property

   Public ReadOnly Property PTextStringCenter() As String
      Get
         PTextStringCenter = String.Empty
         On Error Resume Next
         PTextStringCenter = m_PTextStringCenter
      End Get
   End Property

   ''' <summary>
   ''' Appends a left p-value and its percentage line. The first call replaces the NegativeInfinity
   ''' marker and starts the text at offset 1. Later calls grow the arrays by one and record the
   ''' start just past the line feed. Example: adding 0.05 then 0.1 gives "5.0%", a line feed and
   ''' "10.0%", with starts 1 and 6 and lengths 4 and 5.
   ''' </summary>
   Public Sub AddPValueLeft(ByVal newValue As Double)

      Dim l_Index As Integer
      Dim l_Start As Integer
      Dim l_Length As Integer
      'Add a new tick mark value for a position from the p-value array. The p-value array must be
      'arranged in ascending order.
      If (Double.IsNegativeInfinity(m_PValueLeftArray(0))) Then
         'If there are no values in the array then add the specified tick mark.
         m_PValueLeftArray(0) = newValue
         m_PTextStringLeft = String.Format("{0}{1}", String.Empty, Format(m_PValueLeftArray(0), "0.0%"))
         l_Start = 1
         l_Length = Len(Format(m_PValueLeftArray(0), "0.0%"))
         ReDim m_PValueLeftStart(0)
         ReDim m_PValueLeftLength(0)
         m_PValueLeftStart(0) = l_Start
         m_PValueLeftLength(0) = l_Length
      Else
         l_Index = m_PValueLeftArray.Length

         'Otherwise index one element past the end of the array and redimension the array
         ReDim Preserve m_PValueLeftArray(l_Index)
         m_PValueLeftArray(l_Index) = newValue
         ' Len gives the current text length, so +1 is where the line feed goes, and the stored +1
         ' is the first character after it.
         l_Start = Len(m_PTextStringLeft) + 1
         l_Length = Len(Format(m_PValueLeftArray(l_Index), "0.0%"))
         ReDim Preserve m_PValueLeftStart(l_Index)
         ReDim Preserve m_PValueLeftLength(l_Index)
         m_PValueLeftStart(l_Index) = l_Start + 1
         m_PValueLeftLength(l_Index) = l_Length
         m_PTextStringLeft = String.Format("{0}{1}{2}", m_PTextStringLeft, ControlChars.Lf, Format(m_PValueLeftArray(l_Index), "0.0%"))
      End If
   End Sub

   ''' <summary>
   ''' Appends a right p-value and, at the same index, the center value right minus left. It builds
   ''' both the right text (1 minus the value) and the center text. It reads m_PValueLeftArray at
   ''' that index, so the left value must already be added there; otherwise the index is past the
   ''' left array and an IndexOutOfRangeException is thrown. Example: left 0.05 and right 0.95 give
   ''' right text "5.0%" and center "90.0%".
   ''' </summary>
   Public Sub AddPValueRight(ByVal newValue As Double)

      Dim l_Index As Integer
      Dim l_Start As Integer
      Dim l_Length As Integer
      'Add a new tick mark value for a position from the p-value array. The p-value array must be
      'arranged in ascending order.
      If (Double.IsNegativeInfinity(m_PValueRightArray(0))) Then
         'If there are no values in the array then add the specified tick mark.
         m_PValueRightArray(0) = newValue
         m_PValueCenterArray(0) = m_PValueRightArray(0) - m_PValueLeftArray(0)
         m_PTextStringRight = String.Format("{0}", Format(1.0 - m_PValueRightArray(0), "0.0%"))
         m_PTextStringCenter = String.Format("{0}", Format((m_PValueRightArray(0) - m_PValueLeftArray(0)), "0.0%"))
         ReDim m_PValueRightStart(0)
         ReDim m_PValueRightLength(0)
         ReDim m_PValueCenterStart(0)
         ReDim m_PValueCenterLength(0)
         l_Start = 1
         l_Length = Len(Format(1.0 - m_PValueRightArray(0), "0.0%"))
         m_PValueRightStart(0) = l_Start
         m_PValueRightLength(0) = l_Length
         l_Start = 1
         l_Length = Len(Format((m_PValueRightArray(0) - m_PValueLeftArray(0)), "0.0%"))
         m_PValueCenterStart(0) = l_Start
         m_PValueCenterLength(0) = l_Length
      Else
         'Otherwise index one element past the end of the array and redimension the array
         l_Index = m_PValueRightArray.Length
         ReDim Preserve m_PValueRightArray(l_Index)
         ' The center array grows only here, together with the right array, never in
         ' AddPValueLeft.
         ReDim Preserve m_PValueCenterArray(l_Index)
         m_PValueRightArray(l_Index) = newValue
         m_PValueCenterArray(l_Index) = m_PValueRightArray(l_Index) - m_PValueLeftArray(l_Index)
         ReDim Preserve m_PValueRightStart(l_Index)
         ReDim Preserve m_PValueRightLength(l_Index)
         ReDim Preserve m_PValueCenterStart(l_Index)
         ReDim Preserve m_PValueCenterLength(l_Index)
         ' Offsets follow the same rule as in AddPValueLeft and are computed separately for the
         ' right and center texts, because their line lengths differ.
         l_Start = Len(m_PTextStringRight) + 1
         l_Length = Len(Format(1.0 - m_PValueRightArray(l_Index), "0.0%"))
         m_PValueRightStart(l_Index) = l_Start + 1
         m_PValueRightLength(l_Index) = l_Length
         l_Start = Len(m_PTextStringCenter) + 1
         l_Length = Len(Format(m_PValueRightArray(l_Index) - m_PValueLeftArray(l_Index), "0.0%"))
         m_PValueCenterStart(l_Index) = l_Start + 1
         m_PValueCenterLength(l_Index) = l_Length
         m_PTextStringRight = String.Format("{0}{1}{2}", m_PTextStringRight, ControlChars.Lf, Format(1.0 - m_PValueRightArray(l_Index), "0.0%"))
         m_PTextStringCenter = String.Format("{0}{1}{2}", m_PTextStringCenter, ControlChars.Lf, Format(m_PValueRightArray(l_Index) - m_PValueLeftArray(l_Index), "0.0%"))
      End If
   End Sub

   Public ReadOnly Property PValueCenterStart(ByVal newValue As Integer) As Integer
      Get
         ' Each start and length getter returns 1 instead of raising when the index is out of
         ' range or no entry exists yet.
         PValueCenterStart = CInt(1)
         On Error Resume Next
         PValueCenterStart = m_PValueCenterStart(newValue)
      End Get
   End Property

   Public ReadOnly Property PValueCenterLength(ByVal newValue As Integer) As Integer
      Get
         PValueCenterLength = CInt(1)
         On Error Resume Next
         PValueCenterLength = m_PValueCenterLength(newValue)
      End Get
   End Property

   Public ReadOnly Property PValueLeftStart(ByVal newValue As Integer) As Integer
      Get
         PValueLeftStart = CInt(1)
         On Error Resume Next
         PValueLeftStart = m_PValueLeftStart(newValue)
      End Get
   End Property

   Public ReadOnly Property PValueLeftLength(ByVal newValue As Integer) As Integer
      Get
         PValueLeftLength = CInt(1)
         On Error Resume Next
         PValueLeftLength = m_PValueLeftLength(newValue)
      End Get
   End Property

   Public ReadOnly Property PValueRightStart(ByVal newValue As Integer) As Integer
      Get
         PValueRightStart = CInt(1)
         On Error Resume Next
         PValueRightStart = m_PValueRightStart(newValue)
      End Get
   End Property

   Public ReadOnly Property PValueRightLength(ByVal newValue As Integer) As Integer
      Get
         PValueRightLength = CInt(1)
         On Error Resume Next
         PValueRightLength = m_PValueRightLength(newValue)
      End Get
   End Property

   Public Property NumberOfDisplayedDelimiters() As Integer
      Get
         Return m_NumberOfDisplayedDelimiters
      End Get
      Set(ByVal Value As Integer)
         m_NumberOfDisplayedDelimiters = Value
         ' ReDim makes Value + 1 slots, indices 0 to Value, all reset to the empty Color, so
         ' colors must be set again after each change of the count.
         ReDim m_ColorOfDisplayedDelimiters(Value)
      End Set
   End Property

   Public ReadOnly Property ColorOfDisplayedDelimiters(ByVal newValue As Integer) As Color
      Get
         Dim retVal As Color
         ' Black is returned when the array is still Nothing or the index is out of range, because
         ' the Try swallows either exception.
         retVal = Color.Black
         Try
            retVal = m_ColorOfDisplayedDelimiters(newValue)
         Catch
         End Try
         Return retVal
      End Get
   End Property

   Public Sub SetColorOfDisplayedDelimiters(ByVal newValue As Integer, ByVal newColor As Color)
      ' Writes outside the sized range, or before NumberOfDisplayedDelimiters is set, are silently
      ' ignored.
      On Error Resume Next
      m_ColorOfDisplayedDelimiters(newValue) = newColor
   End Sub

   Public Sub New()
      MyBase.New()
      Class_Initialize()
   End Sub

#Region "IDisposable Support"

   Friend Sub Dispose() Implements IDisposable.Dispose
      ' After the first call m_Disposed makes later calls do nothing.
      If Not m_Disposed Then
         DisposeUnmanagedResources()
         m_Disposed = True
         GC.SuppressFinalize(Me)
      End If
   End Sub

   Friend Sub CheckDisposed()
      ' Throws ObjectDisposedException, named after the runtime type, once Dispose has run.
      If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
   End Sub

   ''' <summary>
   ''' Disposes and drops the held font while ignoring errors; On Error GoTo 0 then restores normal
   ''' error handling.
   ''' </summary>
   Private Sub DisposeUnmanagedResources()
      On Error Resume Next
      If Not (m_Font Is Nothing) Then
         m_Font.Dispose()
         m_Font = Nothing
      End If
      On Error GoTo 0
   End Sub

#End Region

End Class
