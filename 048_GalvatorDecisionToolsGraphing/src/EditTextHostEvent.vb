Imports System.Drawing
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Graphing.Layout

''' <summary>
''' An <see cref="EditTextHostEvent"/> descibes within a host 'native' way what
''' text should be editted and where.
'''</summary>
Public Class EditTextHostEvent
    Inherits HostEvent

    '''<exclude/>
    Private m_Owner As TextLayoutRegion
    '''<exclude/>
    Private m_Graph As Graph
    '''<exclude/>
    Private m_CaretPosition As Integer
    '''<exclude/>
    Private m_BoundsRectangle As Rectangle
    ''' <summary>
    '''The <see cref="EditTextHostEvent"/> constructor.
    ''' </summary>
    '''<param name="owner">The <see cref="TextLayoutRegion"/> to be edited.</param>
    '''<param name="theGraph">The <see cref="Graph"/> that owns the region to be edited.</param>
    '''<param name="caretPosition">Location to place the caret when editing has finished.</param>
    '''<param name="boundsRectangle">Where <b>text</b> will be placed.</param>
    '''<exclude/>
    Public Sub New(owner As TextLayoutRegion, theGraph As Graph, caretPosition As Integer, _
                   boundsRectangle As Rectangle)
        ' Only references are stored. OriginalText, the font and the colours are read from the
        ' region and the graph each time they are asked for, not when the event is built.
        m_Owner = owner
        m_Graph = theGraph
        m_CaretPosition = caretPosition
        m_BoundsRectangle = boundsRectangle

    End Sub

  '''<remarks>The Evolver help topic
  '''     "Object_Model_Interface/Chart_Objects/TextLayoutRegion Object.htm"
  '''     would be helpful.</remarks>
  '''<value>The text we will be editing.</value>
    Public ReadOnly Property OriginalText() As String
        Get
            Return m_Owner.Text

        End Get
    End Property
    '''<exclude/>
    Public ReadOnly Property Left() As Integer
        Get
            Return m_BoundsRectangle.X

        End Get
    End Property
    '''<exclude/>
    Public ReadOnly Property Top() As Integer
        Get
            Return m_BoundsRectangle.Y

        End Get
    End Property

  '''<exclude/>
  Public ReadOnly Property Width() As Integer
        Get
            Return m_BoundsRectangle.Width

        End Get
    End Property
    '''<exclude/>
    Public ReadOnly Property Height() As Integer
        Get
            Return m_BoundsRectangle.Height

        End Get
    End Property
    '''<exclude/>
    Sub GetFontInformation(ByRef fontName As String, _
                           ByRef fontSize As Double, _
                           ByRef bold As Boolean, _
                           ByRef italic As Boolean, _
                           ByRef underline As Boolean)

        ' Size is given in the font's own unit, which need not be points.
        With m_Owner.Font
            fontName = .Name
            fontSize = .Size
            bold = .Bold
            italic = .Italic
            underline = .Underline

        End With
    End Sub
    '''<exclude/>
    Public ReadOnly Property FontNET() As Font
        Get
            Return m_Owner.Font

        End Get
    End Property
    '''<exclude/>
    Public ReadOnly Property TextAlignment() As Integer
        Get
            ' These integer codes are 0 for near, 1 for far and 2 for center. Vertical text always
            ' gives 0.
            If m_Owner.Orientation = TextOrientation.Horizontal Then
                Select Case m_Owner.Alignment
                    Case StringAlignment.Near
                        Return 0
                    Case StringAlignment.Far
                        Return 1
                    Case StringAlignment.Center
                        Return 2

                End Select
            Else
                Return 0

            End If
        End Get
    End Property

  '''<exclude/>
  Public ReadOnly Property TextAlignmentNET() As HorizontalAlignment
        Get
            ' Unlike TextAlignment, vertical text here gives Center rather than the near value.
            If m_Owner.Orientation = TextOrientation.Horizontal Then
                Select Case m_Owner.Alignment
                    Case StringAlignment.Near
                        Return HorizontalAlignment.Left
                    Case StringAlignment.Far
                        Return HorizontalAlignment.Right
                    Case StringAlignment.Center
                        Return HorizontalAlignment.Center

                End Select
            Else
                Return HorizontalAlignment.Center

            End If
        End Get
    End Property
    '''<exclude/>
    Public ReadOnly Property BackgroundColor() As Integer
        Get
            ' The background comes from the graph and not from the text region. It is converted to
            ' a COM RGB integer for non-.NET hosts.
            Return Galvator.DecisionTools.Core.ColorUtil.ColorToCOMRGBInteger(m_Graph.BackgroundColor)

        End Get
    End Property

  '''<exclude/>
  Public ReadOnly Property BackgroundColorNET() As Color
        Get
            Return m_Graph.BackgroundColor

        End Get
    End Property
    '''<exclude/>
    Public ReadOnly Property TextColor() As Integer
        Get
            Return Galvator.DecisionTools.Core.ColorUtil.ColorToCOMRGBInteger(m_Owner.Color)

        End Get
    End Property

  '''<exclude/>
  Public ReadOnly Property TextColorNET() As Color
        Get
            Return m_Owner.Color

        End Get
    End Property
    '''<exclude/>
    Sub Cancel()
        ' Cancel and Accept both end the edit through the owning region. They differ in the first
        ' argument, which is True only for cancel.
        m_Owner.EndEdit(True, "")

    End Sub
    '''<exclude/>
    Sub Accept(newText As String)
        m_Owner.EndEdit(False, newText)

    End Sub

End Class   ' EditTextHostEvent
