' Event data holding the point where a drag may begin, plus a DragOccurred flag. The flag starts
' False, and a handler sets it to report that it started a drag.
Imports System.Runtime.InteropServices
<ComVisible(False)> _
Public Class GraphStartDragEventArgs
  Inherits EventArgs

  Public Sub New(ByVal p_Location As Point)
    m_Location = p_Location
    Me.DragOccurred = False
  End Sub
  Public ReadOnly Property Location() As Point
    Get
      Return m_Location
    End Get
  End Property
  Public Property DragOccurred() As Boolean
    Get
      Return m_DragOccurred
    End Get
    Set(ByVal value As Boolean)
      m_DragOccurred = value
    End Set
  End Property
  Private m_Location As Point
  Private m_DragOccurred As Boolean
End Class
