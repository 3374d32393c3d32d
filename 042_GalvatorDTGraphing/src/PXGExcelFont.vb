' Wraps a System.Drawing.Font built from separate style flags and exposes its name, size and flags
' as read-only properties. The weight and the integer color are only stored here and are not
' applied to the font. PXGFont creates one per SetExcelFont call and disposes it when it is
' replaced or when PXGFont itself is disposed.
Option Strict On
Friend Class PXGExcelFont
   Implements IDisposable

   Private m_Font As Font
   Private m_Weight As Single
   Private m_Color As Integer
   Private m_Disposed As Boolean

   ''' <summary>
   ''' Every font-backed property reads m_Font directly, so reading one after Dispose fails because
   ''' the field is then Nothing.
   ''' </summary>
   Public ReadOnly Property Bold() As Boolean
      Get
         Return m_Font.Bold
      End Get
   End Property

   Public ReadOnly Property Name() As String
      Get
         Return m_Font.Name
      End Get
   End Property

   Public ReadOnly Property Italic() As Boolean
      Get
         Return m_Font.Italic
      End Get
   End Property

   Public ReadOnly Property Size() As Double
      Get
         ' Widens the font's Single size to Double.
         Return CDbl(m_Font.Size)
      End Get
   End Property

   Public ReadOnly Property Strikethrough() As Boolean
      Get
         Return m_Font.Strikeout
      End Get
   End Property

   Public ReadOnly Property Underline() As Boolean
      Get
         Return m_Font.Underline
      End Get
   End Property

   Public Property Weight() As Single
      Get
         Return m_Weight
      End Get
      Set(ByVal Value As Single)
         m_Weight = Value
      End Set
   End Property

   Public Property Color() As Integer
      Get
         Return m_Color
      End Get
      Set(ByVal Value As Integer)
         m_Color = Value
      End Set
   End Property

   Public Sub New(ByVal p_FontName As String, ByVal p_Italic As Boolean, ByVal p_Bold As Boolean, ByVal p_Strikethrough As Boolean, ByVal p_Underline As Boolean, ByVal p_Size As Single)
      MyBase.New()
      ' Starts from Bold or Regular and ORs in each requested flag, e.g. bold and italic give Bold
      ' Or Italic; the style is fixed for this object's life.
      Dim style As FontStyle = If(p_Bold, FontStyle.Bold, FontStyle.Regular)
      If (p_Italic) Then
         style = style Or FontStyle.Italic
      End If
      If (p_Strikethrough) Then
         style = style Or FontStyle.Strikeout
      End If
      If (p_Underline) Then
         style = style Or FontStyle.Underline
      End If
      m_Font = New Font(p_FontName, p_Size, style)
   End Sub

#Region "IDisposable Support"

   Friend Sub Dispose() Implements IDisposable.Dispose
      ' Only the first call disposes the font.
      If Not m_Disposed Then
         DisposeUnmanagedResources()
         m_Disposed = True
         GC.SuppressFinalize(Me)
      End If
   End Sub

   Friend Sub CheckDisposed()
      If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
   End Sub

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
