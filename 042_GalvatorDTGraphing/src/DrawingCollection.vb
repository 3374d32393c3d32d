' Typed collection of the drawings belonging to one curve, which forwards reset and layout calls
' to each drawing and merges their data bounds. The owning curve is stored at construction so
' Layout can hand every drawing that curve's graph.
Imports System.Drawing
Imports Galvator.DT.Core

'***********************************************************************
' class DrawingCollection
'
'***********************************************************************
Friend Class DrawingCollection : Inherits System.Collections.CollectionBase

   Private m_Curve As GraphCurve

   '----------------------------------------------------------------------
   Friend Sub New(ByVal p_Curve As GraphCurve)
      m_Curve = p_Curve
   End Sub

   '----------------------------------------------------------------------
   Friend Sub Add(ByVal p_Drawing As GraphDrawing)
      InnerList.Add(p_Drawing)
   End Sub

   '----------------------------------------------------------------------
   Default Public ReadOnly Property Item(ByVal p_Index As Integer) As GraphDrawing
      Get
         Return CType(InnerList(p_Index), GraphDrawing)
      End Get
   End Property

   '----------------------------------------------------------------------
   Friend ReadOnly Property DataBounds() As RectangleD
      Get
         ' Starts from RectangleD.Null and unions in each drawing's bounds, so an empty collection
         ' returns the null rectangle.
         Dim result As RectangleD = RectangleD.Null()
         Dim oneDrawing As GraphDrawing

         For Each oneDrawing In Me
            result = RectangleD.Union(result, oneDrawing.DataBounds)
         Next

         Return result
      End Get
   End Property

   '----------------------------------------------------------------------
   Friend Sub ResetLayout()
      For Each oneDrawing As GraphDrawing In Me
         oneDrawing.ResetLayout()
      Next
   End Sub

   '----------------------------------------------------------------------
   Friend Sub Layout(ByVal g As Graphics, ByVal p_ThumbnailMode As Boolean)
      For Each oneDrawing As GraphDrawing In Me
         ' Drawings are laid out in insertion order, all against the owning curve's graph.
         oneDrawing.Layout(m_Curve.Graph, p_ThumbnailMode, g)
      Next
   End Sub

End Class
