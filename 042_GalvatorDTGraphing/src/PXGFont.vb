' Holds an optional font description and a color in COM RGB form, and exposes each attribute with
' a fallback default. SetExcelFont must run before the getters return real values. Until then each
' getter hits Nothing, On Error Resume Next skips the error, and the default is returned: not
' bold, Arial, size 10, no italic, strikethrough or underline.
Option Strict On
Friend Class PXGFont
   Implements IDisposable

   Private m_Font As PXGExcelFont
   Private m_Color As Integer 'This is in COM RGB format
   Private m_Disposed As Boolean

   ''' <summary>
   ''' Disposes any previous font before replacing it, then copies the style flags and SizeInPoints,
   ''' so the size is always in points. The default color argument is a marker that is converted to
   ''' black.
   ''' </summary>
   Public Sub SetExcelFont(ByRef p_Font As Font, Optional ByVal p_Color As Integer = -16777216)
      If Not (m_Font Is Nothing) Then m_Font.Dispose()
      m_Font = New PXGExcelFont(p_Font.Name, p_Font.Italic, p_Font.Bold, p_Font.Strikeout, p_Font.Underline, p_Font.SizeInPoints)
      m_Color = If(p_Color = -16777216, Core.ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.Black, False), p_Color)
   End Sub

   Public ReadOnly Property Bold() As Boolean

      Get
         Bold = False
         On Error Resume Next
         Bold = m_Font.Bold
      End Get

   End Property

   Public ReadOnly Property Name() As String

      Get

         Name = "Arial"
         On Error Resume Next
         Name = m_Font.Name
      End Get

   End Property

   Public ReadOnly Property Italic() As Boolean
      Get
         Italic = False
         On Error Resume Next
         Italic = m_Font.Italic
      End Get
   End Property

   Public ReadOnly Property Size() As Single
      Get
         Size = CSng(10)
         On Error Resume Next
         Size = CSng(m_Font.Size)
      End Get
   End Property

   Public ReadOnly Property Strikethrough() As Boolean
      Get
         Strikethrough = False
         On Error Resume Next
         Strikethrough = m_Font.Strikethrough
      End Get
   End Property

   Public ReadOnly Property Underline() As Boolean
      Get
         Underline = False
         On Error Resume Next
         Underline = m_Font.Underline
      End Get
   End Property

   Public ReadOnly Property Color() As Integer
      Get
         ' m_Color starts at 0 and reading a field does not raise, so before SetExcelFont this
         ' returns 0 rather than the black default.
         Color = Core.ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.Black, False)
         On Error Resume Next
         Color = m_Color
      End Get
   End Property

   Public Sub New()
      MyBase.New()
   End Sub


#Region "IDisposable Support"

   Friend Sub Dispose() Implements IDisposable.Dispose
      If Not m_Disposed Then
         DisposeUnmanagedResources()
         m_Disposed = True
         GC.SuppressFinalize(Me)
      End If
   End Sub

   Friend Sub CheckDisposed()
      If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
   End Sub

   ''' <summary>
   ''' After disposing the font it forces a full garbage collection with GC.Collect.
   ''' </summary>
   Private Sub DisposeUnmanagedResources()
      On Error Resume Next
      If Not (m_Font Is Nothing) Then
         m_Font.Dispose()
         m_Font = Nothing
      End If
      GC.Collect()
      On Error GoTo 0
   End Sub

#End Region

End Class
