' Holds a risk table's status items and answers queries by location, combining tooltips and
' picking an image for each slot.
Imports Galvator.DT.CoreUI


Public Class RiskTableStatusItemCollection
	Inherits PalGenericCollection(Of RiskTableStatusItem)

	Public Function GetToolTipToDisplay(p_Location As Main.RiskTableStatusLocation) As String
		Dim l_ToolTip As String = Nothing

		For Each l_StatusItem In Me
			If l_StatusItem.Location = p_Location Then
				' Joins every matching tooltip in collection order, one per line; with no match
				' the result stays Nothing.
				l_ToolTip += If(l_ToolTip Is Nothing, l_StatusItem.ToolTip, Environment.NewLine & l_StatusItem.ToolTip)
			End If
		Next

		Return l_ToolTip
	End Function

	Public Function GetImageToDisplay(ByVal p_Location As Main.RiskTableStatusLocation) As SVGButtonImage
		For Each l_StatusItem In Me
			If l_StatusItem.Location = p_Location Then Return l_StatusItem.Image
		Next

		' Returns the enum's zero value when no item matches, the value the first item constructor
		' rejects.
		Return Nothing
	End Function

	Public Function HasItem(p_Location As RiskTableStatusLocation) As Boolean
		Return Me.Any(Function(x) x.Location = p_Location)
	End Function

	Public Sub New()
		MyBase.New()
	End Sub

End Class
