' Holds the GraphDrawing objects that belong to one curve. It combines their data bounds into one
' rectangle and passes layout calls on to each drawing in insertion order.
Option Compare Binary
Option Explicit On
Option Strict On

Friend Class DrawingCollection
    Inherits CollectionBase

    ''' <summary>
    ''' The owning curve. Only Layout reads it, to pass the curve's Graph to each drawing.
    ''' </summary>
    Private m_Curve As GraphCurve

#Region "Construction"

    Friend Sub New(ByVal p_Curve As GraphCurve)
        m_Curve = p_Curve
    End Sub

#End Region

#Region "Add"

    Friend Sub Add(ByVal p_Drawing As GraphDrawing)
        InnerList.Add(p_Drawing)
    End Sub

#End Region

#Region "Reference to Other Classes"

    Default Public Shadows ReadOnly Property Item(ByVal p_Index As Integer) As GraphDrawing
        Get
            Return CType(InnerList.Item(p_Index), GraphDrawing)
        End Get
    End Property

#End Region

#Region "Properties"

    ''' <summary>Return composite of all drawing data bounds.</summary>
    Friend ReadOnly Property DataBounds() As RectangleD
        Get
            Dim theDrawing As GraphDrawing
            ' Starts from RectangleD.Null(), so an empty collection returns that value unchanged.
            ' Each drawing's bounds are then merged in with RectangleD.Union.
            Dim theBounds As RectangleD = RectangleD.Null()

            For Each theDrawing In Me
                theBounds = RectangleD.Union(theBounds, theDrawing.DataBounds())
            Next

            Return theBounds
        End Get
    End Property

#End Region ' Properties

#Region "Layout"

    ''' <summary>Remove old layout information from all drawings.</summary>
    Friend Sub ResetLayout()
        Dim theDrawing As GraphDrawing
        For Each theDrawing In Me
            theDrawing.ResetLayout()
        Next
    End Sub

    ''' <summary>We layout all the drawings.</summary>
    ''' <param name="g">Graphics Context</param>
    Friend Sub Layout(ByVal g As Graphics, ByVal p_ThumbnailMode As Boolean)

        Dim theDrawing As GraphDrawing

        For Each theDrawing In Me
            ' Every drawing receives the owning curve's graph and the same thumbnail flag and
            ' graphics context.
            theDrawing.Layout(m_Curve.Graph, p_ThumbnailMode, g)
        Next

    End Sub

#End Region ' Layout

End Class
