' Configures DevExpress text-edit repository items with input masks built from the current
' culture's number symbols or from standard date/time format strings, and finds a repository item
' by name. Each mask method overwrites the item's existing mask type and edit mask.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Mask

Public Class DXRepositoryItemUtil

	''' <summary>
	''' "G" and "T" are standard .NET patterns: the general date with long time, and the long time
	''' alone.
	''' </summary>
	Public Const DATETIME_FORMAT As String = "G"
	Public Const TIME_FORMAT As String = "T"

	Public Shared Sub ApplyPercentageMask(ByVal p_RepItem As RepositoryItemTextEdit)
		Dim l_PercentSymbol As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol

		With p_RepItem
			.Mask.MaskType = MaskType.RegEx
			' The mask accepts any run of characters other than the percent symbol, followed by
			' exactly one percent symbol. With "%" the mask is [^%]*%{1}, and "12.5%" is accepted.
			.Mask.EditMask = "[^" & l_PercentSymbol & "]*" & l_PercentSymbol & "{1}"
		End With
	End Sub

	Public Shared Sub ApplyNumericMask(ByVal p_RepItem As RepositoryItemTextEdit, Optional ByVal p_AllowNegativeSign As Boolean = False,
																			Optional ByVal p_AllowIntegersOnly As Boolean = False)
		Dim l_NegSign As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign
		Dim l_PosSign As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.PositiveInfinitySymbol

		With p_RepItem
			.Mask.UseMaskAsDisplayFormat = True
			.Mask.MaskType = MaskType.RegEx
			If p_AllowIntegersOnly Then
				' With negatives allowed and "-" as the culture's sign, this yields -?(\d+).
				.Mask.EditMask = If(p_AllowNegativeSign, l_NegSign & "?", String.Empty) & "(\d+)"
			Else
				' In DevExpress regex masks, \R. is the culture's decimal separator, so digits may
				' be followed by a separator and any number of further digits.
				.Mask.EditMask = If(p_AllowNegativeSign, l_NegSign & "?", String.Empty) & "((\d+)(\R.\d{0,})?|(\R.\d{0,})?|" & l_PosSign & "?)"
			End If
		End With

	End Sub

	Public Shared Sub ApplyDateTimeMask(ByVal p_RepItem As RepositoryItemTextEdit, Optional ByVal p_AllowTimeOnly As Boolean = False)
		Dim l_NegSign As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign
		Dim l_PosSign As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.PositiveInfinitySymbol
		With p_RepItem
			.Mask.UseMaskAsDisplayFormat = True
			.Mask.MaskType = MaskType.DateTime
			If p_AllowTimeOnly Then
				.Mask.EditMask = TIME_FORMAT
			Else
				.Mask.EditMask = DATETIME_FORMAT
			End If
		End With

	End Sub

	Public Shared Function GetRepositoryItemByName(ByRef p_Collection As DevExpress.XtraEditors.Repository.RepositoryItemCollection,
																												 ByVal p_ItemNameToFind As String) As RepositoryItem
		Dim l_ItemToFind As RepositoryItem = Nothing

		' A linear scan returns the first item whose Name matches, or Nothing when none does.
		For Each l_Item As RepositoryItem In p_Collection
			If l_Item.Name = p_ItemNameToFind Then
				l_ItemToFind = l_Item
				Exit For
			End If
		Next

		Return l_ItemToFind

	End Function

End Class
