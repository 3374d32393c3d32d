' Shows a modal dialog to edit a distribution value marker's label and X value. The value is
' formatted for display according to the graph's X-axis scaling and parsed back the same way on
' OK. DisplayDialog stores the graph, sets the captions, fills the text boxes and shows the form.
' ButtonOK_Click runs ValidateDialog and keeps the form open while input fails, so DisplayDialog
' reads the boxes only after they have passed validation.
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Core

Namespace Dialog
Friend Class DistributionValueMarkerDefinitionDialog

    Private m_Graph As Graph

    ''' <summary>
    ''' Returns True and overwrites both ByRef arguments only when the user confirms with OK; on
    ''' cancel the caller's label and value are left as they were.
    ''' </summary>
    Public Function DisplayDialog(ByVal p_Graph As Graph, ByRef p_MarkerLabel As String, ByRef p_MarkerValue As Double) As Boolean
        m_Graph = p_Graph

        ' Must follow the assignment above, because LocalizeDialog reads every caption through
        ' m_Graph.
        LocalizeDialog()

        Me.TextMarkerLabel.Text = p_MarkerLabel
        ' NaN means there is no value yet and is shown as an empty box; with percent formatting,
        ' 0.25 is shown as 25%.
        If Double.IsNaN(p_MarkerValue) Then
            Me.TextMarkerValue.Text = ""
        ElseIf p_Graph.XAxis.DateScaling Then
            Me.TextMarkerValue.Text = DateTime.FromOADate(p_MarkerValue).ToString("G")
        ElseIf p_Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Percent Then
            Me.TextMarkerValue.Text = CStr(p_MarkerValue * 100) & "%"
        Else
            Me.TextMarkerValue.Text = CStr(p_MarkerValue)
        End If

        If Me.ShowDialog() = DialogResult.OK Then
            p_MarkerLabel = Trim(Me.TextMarkerLabel.Text)
            ' This branch mirrors the date display above, so a value shown as date text is read
            ' back as a date rather than as a number.
            If p_Graph.XAxis.DateScaling Then
                p_MarkerValue = DateSuppoort.DateStringToDouble(Me.TextMarkerValue.Text)
            Else
                p_MarkerValue = StringUtilities.ParseDouble(Me.TextMarkerValue.Text, True)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub LocalizeDialog()
        Me.Text = m_Graph.GetString("DistributionValueMarkerDialog_WindowCaption")

        Me.LabelMarkerLabel.Text = m_Graph.GetString("DistributionValueMarkerDialog_ControlCaption_LabelMarkerLabel")
        Me.LabelMarkerValue.Text = m_Graph.GetString("DistributionValueMarkerDialog_ControlCaption_LabelMarkerValue")

        Me.ButtonOK.Text = m_Graph.GetString("CommonString_CommandButtonText_OK")
        Me.ButtonCancel.Text = m_Graph.GetString("CommonString_CommandButtonText_Cancel")
    End Sub

    ''' <summary>
    ''' Checks the label first, then the value, either as a date or as a number depending on the
    ''' X-axis scaling; only the first failure is reported.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        Dim H As Control = Nothing
        Dim Message As String = ""
        Dim Valid As Boolean
        If Trim(Me.TextMarkerLabel.Text) = "" Then
            H = Me.TextMarkerLabel
            Message = m_Graph.GetString("ValidationMessage_MissingValue")
        ElseIf m_Graph.XAxis.DateScaling Then
            If Not Validation.ValidateDate(m_Graph, Me.TextMarkerValue.Text, Message) Then
                H = Me.TextMarkerValue
            Else
                Valid = True
            End If
        ElseIf Not Validation.ValidateValue(m_Graph, Me.TextMarkerValue.Text, False, True, Message) Then
            H = Me.TextMarkerValue
        Else
            Valid = True
        End If

        If Not Valid Then
            'Additional visual cue, for controls
            Dim CurrentBackColor As Color
            Dim CurrentForeColor As Color
            If H IsNot Nothing Then
                CurrentBackColor = H.BackColor
                CurrentForeColor = H.ForeColor
                H.Focus()
                ' The highlight colours last only while DisplayProgramMessage runs and are
                ' restored right after, with the text selected so the user can retype it.
                H.BackColor = Color.FromKnownColor(KnownColor.Highlight)
                H.ForeColor = Color.FromKnownColor(KnownColor.HighlightText)
            End If

            StringUtilities.DisplayProgramMessage(Message)

            If H IsNot Nothing Then
                If TypeOf H Is TextBox Then CType(H, TextBox).SelectAll()
                H.BackColor = CurrentBackColor
                H.ForeColor = CurrentForeColor
            End If

        End If

        Return Valid
    End Function

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If Not ValidateDialog() Then
            ' Setting DialogResult to None stops the modal form from closing, so invalid input
            ' never reaches the reading code in DisplayDialog.
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
    End Sub
End Class
End Namespace
