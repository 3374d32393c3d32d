Option Strict On
Option Explicit On

Imports Galvator.DT.CoreUI

Public Class EvolverTableStatusItemCollection
    Inherits PalGenericCollection(Of EvolverTableStatusItem)


    ''' <summary>
    ''' Returns Nothing when no item has this location. Tooltips are joined in collection order.
    ''' </summary>
    Public Function GetToolTipToDisplay(ByVal p_Location As EvolverTableStatusLocation) As String
        '  Returns a concatenated string that can be displayed in the tool-tip that pops up when the
        '  mouse hovers over the item:
        Dim ToolTip As String = Nothing
        For Each item As EvolverTableStatusItem In Me
            If item.Location = p_Location Then
                '  don't put a line feed in front of the first line that will be displayed.  All
                '  remaining lines must be preceded by a line feed (concatenated to the existing string):
                ToolTip &= If(ToolTip Is Nothing, item.ToolTip, Environment.NewLine & item.ToolTip)
            End If
        Next
        Return ToolTip
    End Function

    ''' <summary>
    ''' The first matching item in collection order wins, so higher-priority items must be added
    ''' first.
    ''' </summary>
    Public Function GetImageToDisplay(ByVal p_Location As EvolverTableStatusLocation) As SVGButtonImage
        '  Returns the highest priority image to display in a wide column
        For Each item As EvolverTableStatusItem In Me
            If item.Location = p_Location Then
                Return item.Image
            End If
        Next
        ' With no match this returns the enum's zero value.
        Return CType(Nothing, SVGButtonImage)
    End Function

    Public Function HasItem(ByVal p_Location As EvolverTableStatusLocation) As Boolean
        Return Me.Any(Function(x) x.Location = p_Location)
    End Function

End Class
