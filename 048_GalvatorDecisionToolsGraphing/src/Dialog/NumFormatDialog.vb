Imports Galvator.DecisionTools.Core

Namespace Dialog
Public Class NumFormatDialog

#Region " Instance Fields "
    Private m_Graph As Graph
    Private m_CurrencyFormatAllowed As Boolean
    Private m_OnlyWhenExcelFormatIsCurrencyCheckBoxDisplayed As Boolean
#End Region
#Region " Public Methods "
    Public Function DisplayDialog(ByVal p_Graph As Graph, _
                                  ByVal p_CurrencyFormatAllowed As Boolean, _
                                  ByVal p_OnlyWhenExcelFormatIsCurrencyCheckBoxDisplayed As Boolean, _
                                  ByRef p_NumberFormattingString As String) As Boolean
        'Purpose: Display the number format dialog.
        '    Return the number format string to the caller.

        m_Graph = p_Graph
        m_CurrencyFormatAllowed = p_CurrencyFormatAllowed
        m_OnlyWhenExcelFormatIsCurrencyCheckBoxDisplayed = p_OnlyWhenExcelFormatIsCurrencyCheckBoxDisplayed

        ' Set visibility before the saved style is applied, because the currency cases below
        ' depend on whether this check box is shown.
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Visible = m_OnlyWhenExcelFormatIsCurrencyCheckBoxDisplayed

        LocalizeDialog()

        Dim decPlacesNum As Integer
        Dim formatStyle As NumberFormatStyle
        Call NumberFormat.ParseNumberFormat(p_NumberFormattingString, formatStyle, decPlacesNum)

        Select Case formatStyle
            Case NumberFormatStyle.General
                OptionGeneral.Checked = True
                ' General stores no decimals, so 0 becomes 2; switching to Fixed or Currency then
                ' starts from 2. A Fixed format with 0 decimals keeps its 0.
                If decPlacesNum = 0 Then decPlacesNum = 2
            Case NumberFormatStyle.Fixed
                OptionFixed.Checked = True
            Case NumberFormatStyle.CurrencyWhenApplicable
                OptionCurrency.Checked = True
                ' With the check box hidden it stays unchecked, so a CurrencyWhenApplicable format
                ' returns from this dialog as "c".
                If m_OnlyWhenExcelFormatIsCurrencyCheckBoxDisplayed Then CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Checked = True
            Case NumberFormatStyle.CurrencyAlways
                OptionCurrency.Checked = True
                CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Checked = False
            Case Else
                'no other choices are allowed, so do nothing
        End Select

        ' Implicit Integer to String conversion, e.g. 2 becomes "2".
        TextNumDecimalPlaces.Text = decPlacesNum

        If Me.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The caller's string is only replaced on OK; on Cancel it keeps its incoming value.
            p_NumberFormattingString = GetFormattingString()
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#Region " Private Methods "
    Private Sub LocalizeDialog()
        Me.Text = m_Graph.GetString("NumFormatDialog_WindowCaption")

        AssignControlText(LabelOptions)
        AssignControlText(LabelNumDecimalPlaces)
        AssignControlText(OptionCurrency)
        AssignControlText(OptionFixed)
        AssignControlText(OptionGeneral)
        AssignControlText(LabelNumberFormatStyle)
        AssignControlText(CheckBoxOnlyWhenExcelCellHasCurrencyFormat)

        OK_Button.Text = m_Graph.GetString("CommonString_CommandButtonText_OK")
        Cancel_Button.Text = m_Graph.GetString("CommonString_CommandButtonText_Cancel")
    End Sub
    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key is built from the control's Name, e.g.
        ' "NumFormatDialog_ControlCaption_OptionFixed", so renaming a control also needs a new
        ' string.
        p_Control.Text = m_Graph.GetString("NumFormatDialog_ControlCaption_" & p_Control.Name)
    End Sub

    Private Function GetFormattingString() As String
        'Purpose: Produce a formatting string from current dialog settings.
        Dim formattingString As String

        'formatting string
        'the first char identifies the numeric format.
        'the successive characters are the number of decimals e.g., N3 means format as fixed with three decimals
        'the currency format is localized e.g. US prices would look like $5.63, but 
        'in Europe, prices would look like 5,63€. The decimal position and currency symbol
        'is incorporated in each locale's formatting string.

        'general format: ""
        'fixed format: N followed by the number of digits right of the decimal point
        'currency: c or C followed by the number of digits right of the decimal point

        If OptionGeneral.Checked Then
            formattingString = ""
        ElseIf OptionFixed.Checked Then
            formattingString = "N"
        ElseIf OptionCurrency.Checked Then
            ' "C" means currency only where the Excel cell is currency formatted, and "c" means
            ' always. A hidden check box always yields "c".
            If m_OnlyWhenExcelFormatIsCurrencyCheckBoxDisplayed And CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Checked Then
                formattingString = "C"
            Else
                formattingString = "c"
            End If
        Else
            ' Reached only when no style option is checked.
            Throw New EnumerationException("FormattingStyle")
        End If

        'append number of decimals
        If formattingString = "N" Or formattingString = "C" Or formattingString = "c" Then
            ' Example: Fixed with "3" gives "N3", and Currency with " 2 " gives "c2". General
            ' never gets a count appended.
            formattingString = formattingString & Trim(TextNumDecimalPlaces.Text)
        End If

        Return formattingString

    End Function
#End Region
#Region " Update Dialog "
    Private Sub UpdateDialog()
        ' These states are refreshed only when a style option changes.
        OptionCurrency.Enabled = m_CurrencyFormatAllowed
        CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Enabled = OptionCurrency.Checked
        Dim EnableNumberOfDecimals = OptionFixed.Checked Or OptionCurrency.Checked
        LabelNumDecimalPlaces.Enabled = EnableNumberOfDecimals
        TextNumDecimalPlaces.Enabled = EnableNumberOfDecimals
    End Sub

    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionCurrency.CheckedChanged, OptionFixed.CheckedChanged, OptionGeneral.CheckedChanged
        UpdateDialog()
    End Sub
#End Region
#Region " Validation and Event Handlers "
    Private Function ValidateDialog() As Boolean
        Dim errMsg As String = ""
        ' Runs on every OK, even when General is selected and the decimals box is disabled. The
        ' bounds 0 and 9 are passed here.
        If Not Validation.ValidateValue(m_Graph, TextNumDecimalPlaces.Text, True, 0, 9, False, errMsg) Then
            TextNumDecimalPlaces.Focus()
            DisplayProgramMessage(errMsg)
            Return False
        End If
        Return True
    End Function

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Not ValidateDialog() Then Exit Sub
        ' DialogResult is set only after validation passes, so invalid input keeps the dialog
        ' open.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

End Class
End Namespace
