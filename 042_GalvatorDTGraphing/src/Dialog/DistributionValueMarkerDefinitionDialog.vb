' A modal dialog for editing the label and value of a distribution value marker on a graph.
' DisplayDialog keeps the graph, localizes the captions through it, formats the incoming value
' into the text box and shows the form. On OK, OnOKClick runs ValidateDialog and sets DialogResult
' to None when validation fails, so the dialog stays open. The edited values are written back
' through the ByRef arguments only when ShowDialog returns OK. The graph's X axis date scaling
' setting decides how the value is both displayed and parsed.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.Dialog
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core


Namespace Dialog
Friend Class DistributionValueMarkerDefinitionDialog
	Inherits GalvatorDialog

	Private m_Graph As Graph

	Public Sub New(ByVal p_Context As WinFormsProductContext)
		MyBase.New(p_Context)

		Me.HelpButtonVisible = False
		' This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	''' <summary>
	''' Returns True only when the dialog closes with OK. On any other result, both ByRef arguments
	''' keep their incoming values. A NaN value is shown as an empty box.
	''' </summary>
	Public Function DisplayDialog(ByVal p_Graph As Graph, ByRef p_MarkerLabel As String, ByRef p_MarkerValue As Double) As Boolean

		m_Graph = p_Graph

		LocalizeDialog()

		TextMarkerLabel.Text = p_MarkerLabel
		If Double.IsNaN(p_MarkerValue) Then
			TextMarkerValue.Text = ""
		Else
			If p_Graph.XAxis.DateScaling Then
				TextMarkerValue.Text = Date.FromOADate(p_MarkerValue).ToString("G")
			Else
                ' For a percentage format the stored fraction is scaled for display, for example
                ' 0.25 becomes "25%".
                If p_Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Percentage Then
                    TextMarkerValue.Text = p_MarkerValue * 100 & "%"
                Else
					TextMarkerValue.Text = CStr(p_MarkerValue)
				End If
			End If
		End If
		If MyBase.ShowDialog = Windows.Forms.DialogResult.OK Then
			p_MarkerLabel = Trim(TextMarkerLabel.Text)
			If p_Graph.XAxis.DateScaling Then
                ' The value is parsed the same way as the earlier display branch chose, so a date
                ' marker round-trips as an OLE Automation date number.
                p_MarkerValue = DateSuppoort.DateStringToDouble(TextMarkerValue.Text)
            Else
                p_MarkerValue = StringUtilities.ParseDouble(TextMarkerValue.Text, True)
			End If
			Return True
		Else
			Return False
		End If
	End Function

	Private Sub LocalizeDialog()
		Me.Text = m_Graph.GetString("DistributionValueMarkerDialog_WindowCaption")
		LabelMarkerLabel.Text = m_Graph.GetString("DistributionValueMarkerDialog_ControlCaption_LabelMarkerLabel")
		LabelMarkerValue.Text = m_Graph.GetString("DistributionValueMarkerDialog_ControlCaption_LabelMarkerValue")
	End Sub

	''' <summary>
	''' The label is checked first. The value is validated only when the label is not blank. Any
	''' failure shows a message and temporarily highlights the offending control.
	''' </summary>
	Private Function ValidateDialog() As Boolean

		Dim resultIsValid As Boolean
		Dim sMessage As String = ""
		Dim invalidControl As Windows.Forms.Control = Nothing
		Dim originalBackColor As Color
		Dim originalForeColor As Color

		' In this branch resultIsValid keeps its default False, so a blank label fails without the
		' value being checked.
		If Trim(TextMarkerLabel.Text) = "" Then
			invalidControl = TextMarkerLabel
			sMessage = m_Graph.GetString("ValidationMessage_MissingValue")
		Else
			If m_Graph.XAxis.DateScaling Then
                If Validation.ValidateDate(m_Graph, TextMarkerValue.Text, sMessage) = False Then
                    invalidControl = TextMarkerValue
                    resultIsValid = False
                Else
                    resultIsValid = True
                End If
            Else
                If Validation.ValidateValue(m_Graph, TextMarkerValue.Text, False, True, sMessage) = False Then
                    invalidControl = TextMarkerValue
                    resultIsValid = False
                Else
                    resultIsValid = True
                End If
			End If
		End If

		If Not resultIsValid Then
			' Give the user full information on the problem by enhancing the message with the field
			' name, and sending the error message to the application dialog
			If invalidControl IsNot Nothing Then
				' Highlight control with problem
				originalBackColor = invalidControl.BackColor
				originalForeColor = invalidControl.ForeColor
				' We can't use SystemColors.Highlight or SystemColors.HighlightText because if the
				' control has the focus the colors are reversed in XP mode
				invalidControl.Focus()
				' These colors last only until the message call returns. The original colors saved
				' above are restored after it.
				invalidControl.BackColor = Color.FromKnownColor(KnownColor.Highlight)
				invalidControl.ForeColor = Color.FromKnownColor(KnownColor.HighlightText)
			End If
			Dim correctForm As Windows.Forms.Form = Me.FindForm()
			If correctForm IsNot Nothing Then
                m_Graph.WinFormsProductContext.DisplayFormMessage(correctForm, sMessage, Nothing)
            Else
                m_Graph.WinFormsProductContext.DisplayAppMessage(sMessage, False, Nothing)
            End If
            If invalidControl IsNot Nothing Then
				If TypeOf (invalidControl) Is System.Windows.Forms.TextBox Then
					DirectCast(invalidControl, System.Windows.Forms.TextBox).SelectAll()
				End If
				invalidControl.BackColor = originalBackColor
				invalidControl.ForeColor = originalForeColor
			End If
		End If
		Return resultIsValid
	End Function

	Protected Overrides Sub OnOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

		MyBase.OnOKClick(sender, e)

		' Setting DialogResult to None cancels the close, so the user can correct the input and
		' press OK again.
		If ValidateDialog Then
			Me.DialogResult = Windows.Forms.DialogResult.OK
		Else
			Me.DialogResult = Windows.Forms.DialogResult.None
		End If
	End Sub

End Class
End Namespace
