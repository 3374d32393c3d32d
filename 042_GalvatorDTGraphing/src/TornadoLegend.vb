' A legend for tornado graphs that starts hidden. When bar splitting is allowed, it replaces its
' items with two entries for the first curve, labeled with the localized input-high and input-low
' strings. Otherwise it falls back to the standard item calculation.
Option Explicit On
Option Strict On

Public Class TornadoLegend
    Inherits StandardLegend

    Friend Sub New(ByVal p_Graph As TornadoBaseGraph, ByVal gr As GraphReader)
        MyBase.New(p_Graph, Nothing, Nothing, gr, True)

        ' Stays hidden until BarSplittingAllowed is set to True on the graph, which turns it
        ' visible.
        Visible = False
    End Sub
    Friend Overrides Sub Calculate()
        If DirectCast(Graph, TornadoBaseGraph).BarSplittingAllowed Then

            ' Clears any earlier items so repeated calculation never duplicates the pair. Both
            ' items use Curves(0), so at least one curve must exist.
            ClearItems()
            AddOneItem(New StandardLegendItem(Me, Graph.Curves(0), ComplementaryLabel, True))
            AddOneItem(New StandardLegendItem(Me, Graph.Curves(0), Label, False))
        Else
            MyBase.Calculate()
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing unless splitting is allowed; both labels follow this same rule.
    ''' </summary>
    Friend ReadOnly Property Label() As String
        Get
            If DirectCast(Graph, TornadoBaseGraph).BarSplittingAllowed Then
                Return Graph.GetString("TornadoLegend_InputLow")
            Else
                Return Nothing
            End If
        End Get
    End Property
    Friend ReadOnly Property ComplementaryLabel() As String
        Get
            If DirectCast(Graph, TornadoBaseGraph).BarSplittingAllowed Then
                Return Graph.GetString("TornadoLegend_InputHigh")
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class
