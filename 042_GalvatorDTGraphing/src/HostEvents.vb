' Defines the common base type for requests raised to the hosting control, and the request to edit
' a text region in place. EditTextHostEvent wraps a TextLayoutRegion and the graph. It gives the
' host the edit box position and the font, alignment and colors, with alignment and colors offered
' both as integers and as .NET types. It ends the edit by calling the region's EndEdit through
' Cancel or Accept.
Imports Galvator.DT.Graphing.Layout
Imports Galvator.DT.Core

''' <summary>
''' Has no members; it serves as a common type for host event objects such as EditTextHostEvent and
''' ContextMenuHostEvent.
''' </summary>
Public MustInherit Class HostEvent
End Class

Public Class EditTextHostEvent : Inherits HostEvent
	Private m_Owner As TextLayoutRegion
	Private m_Graph As Graph
	Private m_CaretPosition As Integer
	Private m_BoundsRectangle As Rectangle


	Public Sub New(ByVal owner As TextLayoutRegion, ByVal theGraph As Graph, _
		ByVal caretPosition As Integer, ByVal boundsRectangle As Rectangle)
		m_Owner = owner
		m_Graph = theGraph
		m_CaretPosition = caretPosition
		m_BoundsRectangle = boundsRectangle
	End Sub	' New

	Public ReadOnly Property OriginalText() As String
		Get
			Return m_Owner.Text
		End Get
	End Property

	''' <summary>
	''' Left, Top, Width and Height read the bounds rectangle captured at construction, not the
	''' region's current bounds.
	''' </summary>
	Public ReadOnly Property Left() As Integer
		Get
			Return m_BoundsRectangle.X
		End Get
	End Property
	Public ReadOnly Property Top() As Integer
		Get
			Return m_BoundsRectangle.Y
		End Get
	End Property
	Public ReadOnly Property Width() As Integer
		Get
			Return m_BoundsRectangle.Width
		End Get
	End Property
	Public ReadOnly Property Height() As Integer
		Get
			Return m_BoundsRectangle.Height
		End Get
	End Property

	Public Sub GetFontInformation(ByRef fontName As String, ByRef fontSize As Double, _
		ByRef bold As Boolean, ByRef italic As Boolean, ByRef underline As Boolean)
		With m_Owner.Font
			fontName = .Name
			fontSize = .Size
			bold = .Bold
			italic = .Italic
			underline = .Underline
		End With
	End Sub	' GetFontInformation
	Public ReadOnly Property FontNET() As Font
		Get
			Return m_Owner.Font
		End Get
	End Property

	''' <summary>
	''' Integer code for horizontal text: Near gives 0, Far gives 1 and Center gives 2; vertical
	''' text or any other alignment yields 0.
	''' </summary>
	Public ReadOnly Property TextAlignment() As Integer
		Get
			If m_Owner.Orientation = TextOrientation.Horizontal Then
				Select Case m_Owner.Alignment
					Case StringAlignment.Near
						Return 0
					Case StringAlignment.Center
						Return 2
					Case StringAlignment.Far
						Return 1
				End Select
			End If
			Return 0
		End Get
	End Property

	''' <summary>
	''' Unlike TextAlignment, vertical text or any other alignment falls back to Center here, not to
	''' Left.
	''' </summary>
	Public ReadOnly Property TextAlignmentNET() As System.Windows.Forms.HorizontalAlignment
		Get
			If m_Owner.Orientation = TextOrientation.Horizontal Then
				Select Case m_Owner.Alignment
					Case StringAlignment.Near
						Return Windows.Forms.HorizontalAlignment.Left
					Case StringAlignment.Center
						Return Windows.Forms.HorizontalAlignment.Center
					Case StringAlignment.Far
						Return Windows.Forms.HorizontalAlignment.Right
				End Select
			End If
			Return Windows.Forms.HorizontalAlignment.Center
		End Get
	End Property
	Public ReadOnly Property BackgroundColor() As Integer
		Get
			Return ColorUtil.ColorToCOMRGBInteger(m_Graph.BackgroundColor, False)
		End Get
	End Property
	Public ReadOnly Property BackgroundColorNET() As System.Drawing.Color
		Get
			Return m_Graph.BackgroundColor
		End Get
	End Property
	Public ReadOnly Property TextColor() As Integer
		Get
			Return ColorUtil.ColorToCOMRGBInteger(m_Owner.Color, False)
		End Get
	End Property
	Public ReadOnly Property TextColorNET() As System.Drawing.Color
		Get
			Return m_Owner.Color
		End Get
	End Property

	''' <summary>
	''' Cancel passes True and an empty string to EndEdit, while Accept passes False with the user's
	''' text.
	''' </summary>
	Public Sub Cancel()
		m_Owner.EndEdit(True, "")
	End Sub

	Public Sub Accept(ByVal newText As String)
		m_Owner.EndEdit(False, newText)
	End Sub
End Class	' EditTextHostEvent
