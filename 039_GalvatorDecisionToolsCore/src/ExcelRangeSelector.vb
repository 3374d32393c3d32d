' Provides a user control that pairs a range-address text box with a select button, for dialogs
' that need the user to name a worksheet range. The button itself picks nothing: it raises Click
' so the hosting form can run the selection and write the address back through Text. Later,
' ValidateRange parses that text against a live Excel application and checks it against the
' caller's limits. It returns an empty string when the range passes, or a localized message for
' the first limit it breaks.
Imports Microsoft.Office.Interop

Public Class ExcelRangeSelector
    Inherits System.Windows.Forms.UserControl

    Public Event Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Starts True, which matches the text box being enabled by default.
    ''' </summary>
    Private m_TextEditingAllowed As Boolean = True


    Public Sub New()

      MyBase.New()

      ' required by the designer
      InitializeComponent()

    End Sub


#Region " Public Properties "

    Public Property TextEditingAllowed() As Boolean
            Get
                Return m_TextEditingAllowed
            End Get
            Set(value As Boolean)
                m_TextEditingAllowed = value

                ' Disabling the text box stops typing, but the button still raises Click, so the
                ' host can still fill the address.
                TextBoxRange.Enabled = value
            End Set
        End Property

    ''' <summary>
    ''' The control stores no text of its own: reads and writes go straight to the inner text box.
    ''' </summary>
    Overrides Property Text() As String
      Get
          Return TextBoxRange.Text
      End Get
      Set(ByVal Value As String)
          TextBoxRange.Text = Value
      End Set
    End Property

#End Region

    Private Sub ButtonSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelect.Click

      ' Re-raised with this control as sender, so handlers see the selector rather than the inner
      ' button. Focus then returns to the text box once the host's handler has finished.
      RaiseEvent Click(Me, e)

      TextBoxRange.Focus()

    End Sub

    Private Sub TextBoxRange_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxRange.TextChanged

        RaiseEvent TextChanged(Me, e)

    End Sub

    ''' <summary>
    ''' A zero minimum or maximum disables that particular check. The result is "" when the range is
    ''' valid, and otherwise one localized message.
    ''' </summary>
    Public Function ValidateRange(ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, ByVal p_Language As PalLanguageID, _
                                  Optional ByVal p_MinimumNumRows As Integer = 0, Optional ByVal p_MaximumNumRows As Integer = 0 _
                                  , Optional ByVal p_MinimumNumColumns As Integer = 0, Optional ByVal p_MaximumNumColumns As Integer = 0 _
                                  , Optional ByVal p_MinimumNumCells As Integer = 0, Optional ByVal p_MaximumNumCells As Integer = 0 _
                                  , Optional ByVal p_AllowLargeRanges As Boolean = False, Optional ByVal p_AllowBlank As Boolean = False _
                                  , Optional ByVal p_AllowDisjoint As Boolean = False) As String

        Dim l_CurrentRange As String = Trim(TextBoxRange.Text)

        ' When blanks are not allowed, an empty entry goes on to parsing and is reported by the
        ' Nothing check below.
        If l_CurrentRange = "" And p_AllowBlank Then Return ""

        Dim l_TestRangeFromText As Microsoft.Office.Interop.Excel.Range = _
                ExcelUtil.RangeFromDialogDisplayString(TextBoxRange.Text, p_ExcelApplication)

        If l_TestRangeFromText Is Nothing Then Return LocalizationInternal.GetCommonString(CommonString.InvalidRange, p_Language)


        If p_AllowLargeRanges = False Then
            If ExcelUtil.RangeIsLarge(l_TestRangeFromText) Then Return LocalizationInternal.GetCommonString(CommonString.RangeTooLarge, p_Language)
        End If

        If p_AllowDisjoint = False Then
            ' A range with more than one area counts as disjoint, and it gets the generic
            ' invalid-range message.
            If l_TestRangeFromText.Areas.Count > 1 Then Return LocalizationInternal.GetCommonString(CommonString.InvalidRange, p_Language)
        End If

        Dim l_NumRows As Integer = l_TestRangeFromText.Rows.Count
        Dim l_NumColumns As Integer = l_TestRangeFromText.Columns.Count
        ' The product is taken in Long because a full-sheet selection can exceed Integer. For
        ' example, 1048576 rows times 16384 columns is about 17 billion.
        Dim l_NumCells As Long = CLng(l_NumRows) * l_NumColumns

        ' The checks run in a fixed order and only the first failure is reported. For example,
        ' with a minimum of 2 rows and a selection of 1 row, the at-least-rows message is returned
        ' with 2 as its argument, even if the column limits are also broken.
        If p_MinimumNumRows > 0 And l_NumRows < p_MinimumNumRows Then
            Return LocalizationInternal.GetResourceString("ExcelRangeSelector_ValidationMessage_SelectAtLeastXRows", p_Language, p_MinimumNumRows)
        ElseIf p_MaximumNumRows > 0 And l_NumRows > p_MaximumNumRows Then
            Return LocalizationInternal.GetResourceString("ExcelRangeSelector_ValidationMessage_SelectAtMostXRows", p_Language, p_MaximumNumRows)
        ElseIf p_MinimumNumColumns > 0 And l_NumColumns < p_MinimumNumColumns Then
            Return LocalizationInternal.GetResourceString("ExcelRangeSelector_ValidationMessage_SelectAtLeastXColumns", p_Language, p_MinimumNumColumns)
        ElseIf p_MaximumNumColumns > 0 And l_NumColumns > p_MaximumNumColumns Then
            Return LocalizationInternal.GetResourceString("ExcelRangeSelector_ValidationMessage_SelectAtMostXColumns", p_Language, p_MaximumNumColumns)
        ElseIf p_MinimumNumCells > 0 And l_NumCells < p_MinimumNumCells Then
            Return LocalizationInternal.GetResourceString("ExcelRangeSelector_ValidationMessage_SelectAtLeastXCells", p_Language, p_MinimumNumCells)
        ElseIf p_MaximumNumCells > 0 And l_NumCells > p_MaximumNumCells Then
            Return LocalizationInternal.GetResourceString("ExcelRangeSelector_ValidationMessage_SelectAtMostXCells", p_Language, p_MaximumNumCells)
        End If

        Return "" 'Valid

    End Function

End Class
