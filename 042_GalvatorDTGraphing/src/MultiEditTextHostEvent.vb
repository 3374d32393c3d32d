''' <summary>
''' Host event that asks the hosting application to edit several named values of one layout region
''' together. It exposes the region's current values, an edit rectangle in host coordinates, and the
''' graph's background color as both a COM RGB integer and a .NET Color. The host ends the edit with
''' Cancel, which passes no values, or Accept, which passes the new dictionary. Both hand the result
''' to the owning region through EndEditMultiValues, with the first argument marking a cancellation.
''' </summary>
Public Class MultiEditTextHostEvent
  Inherits HostEvent

  Public Sub New(ByVal owner As Galvator.DT.Graphing.Layout.LayoutRegion, _
                 ByVal theGraph As Graph, _
                 ByVal caretPosition As Integer, _
                 ByVal boundsRectangle As Rectangle)
    MyBase.New()

    m_Owner = owner
    m_Graph = theGraph
    m_CaretPosition = caretPosition
    m_BoundsRectangle = boundsRectangle
  End Sub

  ReadOnly Property OriginalValues() As Dictionary(Of String, String)
    Get
      Return m_Owner.InternalValues
    End Get
  End Property

  ReadOnly Property Left() As Integer
    Get
      Return m_BoundsRectangle.X
    End Get
  End Property

  ReadOnly Property Top() As Integer
    Get
      Return m_BoundsRectangle.Y
    End Get
  End Property

  ReadOnly Property Bottom() As Integer
    Get
      Return m_BoundsRectangle.Bottom
    End Get
  End Property

  ReadOnly Property Width() As Integer
    Get
      Return m_BoundsRectangle.Width
    End Get
  End Property

  ReadOnly Property Height() As Integer
    Get
      Return m_BoundsRectangle.Height
    End Get
  End Property

  Public Sub GetFontInformation(ByRef fontName As String, _
                                ByRef fontSize As Double, _
                                ByRef bold As Boolean, _
                                ByRef italic As Boolean, _
                                ByRef underline As Boolean)

  End Sub

  ReadOnly Property FontNET() As Font
    Get
      Return Nothing
    End Get
  End Property

  ReadOnly Property TextAlignment() As Integer
    Get
    End Get
  End Property

  ReadOnly Property TextAlignmentNET() As HorizontalAlignment
    Get
    End Get
  End Property

  ReadOnly Property BackgroundColor() As Integer
    Get
      BackgroundColor = Core.ColorUtil.ColorToCOMRGBInteger( _
                        m_Graph.BackgroundColor, False)
    End Get
  End Property

  ReadOnly Property BackgroundColorNET() As Color
    Get
      Return m_Graph.BackgroundColor
    End Get
  End Property

  ReadOnly Property TextColor() As Integer
    Get
    End Get
  End Property

  ReadOnly Property TextColorNET() As Color
    Get
    End Get
  End Property

  Public Sub Cancel()
    m_Owner.EndEditMultiValues(True, Nothing)
  End Sub

  Public Sub Accept(ByVal p_NewValues As Dictionary(Of String, String))
    m_Owner.EndEditMultiValues(False, p_NewValues)
  End Sub

#Region "Private Data"

  Private m_Owner As Galvator.DT.Graphing.Layout.LayoutRegion
  Private m_Graph As Graph
  Private m_CaretPosition As Integer
  Private m_BoundsRectangle As Rectangle

#End Region

End Class
