Option Explicit On
Option Strict On

Imports Excel = Microsoft.Office.Interop.Excel

Friend Class WriteToSpreadsheetDialog
    Inherits System.Windows.Forms.Form

#Region " Member variables "
    Private m_FittedCopula As Core.Copula
    Private m_ValidatedAttachments As CorrelationAttachmentInstance
#End Region

#Region " Initialization "
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region " Show Window "

    Public Function ShowWindow(p_FittedCopula As Core.Copula) As Boolean
        Try
            m_FittedCopula = p_FittedCopula
            ' The default name is chosen to be unused in the active workbook.
            TextName.Text = CorrelationScan.UnusedDefaultName(CorrelationMethod.Copula, Root.ExcelApplication.ActiveWorkbook)

            SelectorDestinationCell.Text = ""
            RadioButtonUnattachedCopula.Checked = True

            LocalizeWindow()

            Core.WinFormUtil.ScaleControlsForHighDPI(Me)

            UpdateDialog()

            Root.AppContext.PrepareToDisplayModalForm(Me, Me.Container)
            ShowDialog(Core.ExcelUtil.ApplicationWin32Window(Root.ExcelApplication))
            Root.AppContext.ModalFormClosed(Me)

            If DialogResult = System.Windows.Forms.DialogResult.OK Then
                ' Only reached after ValidateDialog succeeded, so m_ValidatedAttachments is set
                ' for either radio choice.
                ApplyToSpreadsheet()
            End If

            ' True means the user confirmed. A write error is shown inside ApplyToSpreadsheet and
            ' does not change this result.
            Return (Me.DialogResult = System.Windows.Forms.DialogResult.OK)
        Finally
            ' The form is disposed on every path, so an instance can be shown only once.
            Dispose()
        End Try
    End Function

    Private Sub ApplyToSpreadsheet()
        Try
            Dim copulas As New CorrelationAttachmentInstanceCollection()
            ' In the unattached case this is the empty instance from ValidateDialog, so the
            ' collection always holds exactly one entry.
            copulas.Add(m_ValidatedAttachments)
            Dim newCorrelation As CorrelationDefinition = CorrelationDefinition.CreateNewCopulaFromObject(
                m_FittedCopula, Trim(TextName.Text), Core.ExcelUtil.RangeFromDialogDisplayString(SelectorDestinationCell.Text, Root.ExcelApplication), copulas)
            newCorrelation.WriteToModel(Nothing)
        Catch ex As System.Exception
            ' Failures are reported to the user instead of being rethrown to the caller.
            General.DisplayDialogMessage(Me, ex.Message)
        End Try
    End Sub

    Private Sub UpdateDialog()
        Dim copulaEnabled As Boolean = RadioButtonUnattachedCopula.Checked
        SelectorAttachmentCells.Enabled = copulaEnabled
    End Sub

#End Region

#Region " LocalizeWindow "

    Private Function GetWindowString(p_RelativeIDString As String, Optional p_Arg0 As Object = Nothing, Optional p_Arg1 As Object = Nothing, Optional p_Arg2 As Object = Nothing) As String
        Return General.GetResourceString("WriteToSpreadsheetDialog_" + p_RelativeIDString, p_Arg0, p_Arg1, p_Arg2)
    End Function

    Private Sub AssignControlText(p_Control As System.Windows.Forms.Control)
        ' The resource key comes from the control's Name, so renaming a control also needs its
        ' resource key renamed.
        p_Control.Text = GetWindowString("ControlCaption_" + p_Control.Name)
    End Sub

    Private Sub LocalizeWindow()
        Me.Text = GetWindowString("WindowCaption")

        AssignControlText(LabelRange)
        AssignControlText(LabelName)
        AssignControlText(RadioButtonUnattachedCopula)
        AssignControlText(RadioButtonAttachedCopula)

        ToolTips.SetToolTip(ButtonHelp, General.GetCommonString(Core.CommonString.Help, Nothing, Nothing, Nothing))

        ButtonOK.Text = General.GetCommonString(Core.CommonString.OK, Nothing, Nothing, Nothing)
        ButtonCancel.Text = General.GetCommonString(Core.CommonString.Cancel, Nothing, Nothing, Nothing)
    End Sub

#End Region

#Region " Validation "

    Private Function ValidateDialog() As Boolean
        ' An empty destination triggers the cell picker before the range is validated.
        If Trim(SelectorDestinationCell.Text) = "" Then
            Dim highlightedRange As Excel.Range = Core.ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, GetWindowString("QueryPrompt_SelectFirstCellForCopula"), "@RISK", SelectorDestinationCell.Text, True)
            SelectorDestinationCell.Text = Core.ExcelUtil.RangeToDialogDisplayString(highlightedRange)
        End If

        Dim validationMessage As String = SelectorDestinationCell.ValidateRange(Root.ExcelApplication, Root.Language, 0, 0, 0, 0, 0, 0, False, False, False)
        If validationMessage <> "" Then
            General.DisplayDialogError(Me, validationMessage, SelectorDestinationCell)
            Return False
        End If

        Dim destinationRange As Excel.Range = Core.ExcelUtil.RangeFromDialogDisplayString(SelectorDestinationCell.Text, Root.ExcelApplication)
        ' Name legality and uniqueness are checked in the destination's workbook. This may differ
        ' from the active workbook used for the default name.
        Dim workbook As Excel.Workbook = CType(destinationRange.Worksheet.Parent, Excel.Workbook)
        ' The name is trimmed here and again in ApplyToSpreadsheet, so both places must see the
        ' same value.
        If Not Core.ExcelUtil.DefinedNameIsLegal(workbook, Trim(TextName.Text)) Then
            General.DisplayDialogError(Me, GetWindowString("ValidationMessage_InvalidExcelDefinedName"), TextName)
            Return False
        End If

        If Core.ExcelUtil.DefinedNameExists(workbook, Trim(TextName.Text), True) Then
            General.DisplayDialogError(Me, GetWindowString("ValidationMessage_NameAlreadyInUse"), TextName)
            Return False
        End If

        If RadioButtonAttachedCopula.Checked Then
            Dim attachmentValidationMessage As String = ""
            m_ValidatedAttachments = DetermineAndValidateAttachmentsFromRange(Core.ExcelUtil.RangeFromDialogDisplayString(SelectorAttachmentCells.Text, Root.ExcelApplication), attachmentValidationMessage)
            If attachmentValidationMessage <> "" Then
                General.DisplayDialogError(Me, attachmentValidationMessage, SelectorAttachmentCells)
                Return False
            End If
            ' A Nothing result with no message comes from a declined confirmation, which has
            ' already been answered, so nothing more is shown.
            If m_ValidatedAttachments Is Nothing Then
                Return False
            End If

            ' Between 2 and NumDimensions inputs are accepted. For example, a 3-dimension copula
            ' takes 2 or 3 inputs.
            If m_ValidatedAttachments.AttachedInputs.Count > m_FittedCopula.NumDimensions Then
                General.DisplayDialogError(Me, GetWindowString("ValidationMessage_SelectNoMoreThanXInputs", m_FittedCopula.NumDimensions), SelectorAttachmentCells)
                Return False
            End If
        Else
            m_ValidatedAttachments = New CorrelationAttachmentInstance("")
        End If

        ' The block size depends on both copula type and dimension count, and the emptiness check
        ' below relies on it.
        Dim requiredSpreadsheetSize As Core.ExcelUtil.RangeSize = Core.CopulaUtil.RequiredSpreadsheetSize(m_FittedCopula.CopulaType, m_FittedCopula.NumDimensions)

        'Does the new range fit on the spreadsheet? If not, just display an error message.
        If Not Core.ExcelUtil.RangeResizeFitsOnSpreadsheet(destinationRange, requiredSpreadsheetSize) Then
            General.DisplayDialogError(Me, GetWindowString("ValidationMessage_CopulaWillNotFitOnSpreadsheet"), SelectorDestinationCell)
            Return False
        End If

        'If range is not empty, make sure it's okay to delete the existing contents.
        destinationRange = Core.ExcelUtil.RangeResize(destinationRange, requiredSpreadsheetSize.NumRows, requiredSpreadsheetSize.NumColumns)
        ' The range was resized to the full copula block first, so this checks every cell that
        ' will be overwritten, not just the chosen top-left cell.
        If Not Core.ExcelUtil.RangeIsEmpty(destinationRange) Then
            If Not General.DisplayDialogYesNoQuery(Me, GetWindowString("ConfirmationMessage_OverwriteRange")) Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Function DetermineAndValidateAttachmentsFromRange(p_Range As Excel.Range, ByRef p_ErrorText As String) As CorrelationAttachmentInstance
        Dim validatedAttachments As New CorrelationAttachmentInstance("")

        Dim overwriteExistingCorrelations As Boolean = False

        If p_Range Is Nothing Then
            p_ErrorText = General.GetCommonString(Core.CommonString.ValidationMessage_SelectRange_ThisString, Nothing, Nothing, Nothing)

            Return Nothing
        End If

        Dim selectionCount As Integer = p_Range.Cells.Count
        ' Cells are capped before the loop because every cell's formula gets parsed.
        If selectionCount > 1000 Then
            p_ErrorText = GetWindowString("ValidationMessage_SelectNoMoreThanXAttachmentCells", 1000)

            Return Nothing
        End If

        For i As Integer = 1 To selectionCount
            Dim cell As Excel.Range = CType(p_Range.Cells(i), Excel.Range)
            Dim formula As String = CStr(cell.Formula)
            Dim parsedFormula As New Core.ParsedExcelFormula(formula, False, Root.DtoolsHVars)
            For Each parsedRiskInput As Core.ParsedRiskInput In parsedFormula.RiskInputFunctions
                ' Only correlatable inputs count toward the limits below.
                If parsedRiskInput.Correlatable Then
                    ' Positions are numbered from 1 in discovery order: by cell, then by function
                    ' within a cell. The external address keeps the workbook and sheet.
                    Dim attachmentInput As New CorrelationAttachmentInput(cell.Address(External:=True), parsedRiskInput.InputIndex, validatedAttachments.AttachedInputs.Count + 1, "", validatedAttachments)
                    validatedAttachments.AttachedInputs.Add(attachmentInput)
                End If
            Next parsedRiskInput
        Next i

        Dim numberOfAttachments As Integer = validatedAttachments.AttachedInputs.Count
        ' Zero inputs gets its own message, separate from the single-input case below.
        If numberOfAttachments = 0 Then
            p_ErrorText = GetWindowString("ValidationMessage_AttachmentRangeCellsNeedRiskFunctions")

            Return Nothing
        End If

        ' One cell can hold several functions, so this can exceed 1000 even though cells are
        ' capped at 1000.
        If numberOfAttachments > 1000 Then
            p_ErrorText = GetWindowString("ValidationMessage_TooManyRiskInputs", 1000)

            Return Nothing
        End If

        If numberOfAttachments < 2 Then
            p_ErrorText = GetWindowString("ValidationMessage_AtLeastTwoFunctionsNeededInAttachmentRange")
            Return Nothing
        End If

        If overwriteExistingCorrelations Then
            If Not General.DisplayDialogOKCancelQuery(Me, GetWindowString("ConfirmationMessage_OverwriteExistingCorrelations")) Then
                Return Nothing
            End If
        End If

        Return validatedAttachments
    End Function
#End Region

#Region " Control event handlers "

    Private Sub ButtonHelp_Click(p_sender As Object, p_e As System.EventArgs) Handles ButtonHelp.Click
        Root.DisplayHelp(HelpContext.CopulaFitResults, Nothing)
    End Sub

    Private Sub SelectorDestinationCell_Click(p_Sender As System.Object, p_e As System.EventArgs) Handles SelectorDestinationCell.Click
        Dim highlightedRange As Excel.Range = Core.ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, GetWindowString("QueryPrompt_SelectFirstCellForCopula"), "@RISK", SelectorDestinationCell.Text, True)
        SelectorDestinationCell.Text = Core.ExcelUtil.RangeToDialogDisplayString(highlightedRange)
    End Sub

    Private Sub SelectorAttachmentCells_Click(sender As Object, e As EventArgs) Handles SelectorAttachmentCells.Click
        Dim highlightedRange As Excel.Range = Core.ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, GetWindowString("QueryPrompt_SelectRangeContainingRiskInputs"), "@RISK", SelectorAttachmentCells.Text, True)
        SelectorAttachmentCells.Text = Core.ExcelUtil.RangeToDialogDisplayString(highlightedRange)
        ' Picking attachment cells switches the mode to attached.
        RadioButtonAttachedCopula.Checked = True
    End Sub

    Private Sub ButtonOK_Click(p_sender As Object, p_e As System.EventArgs) Handles ButtonOK.Click
        If Not ValidateDialog() Then
            ' ButtonOK carries DialogResult.OK, so resetting it to None is what keeps the modal
            ' dialog open after a failed check. Without it the form closes and ApplyToSpreadsheet
            ' runs on unvalidated input.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F1 Then
            e.Handled = True
            Root.DisplayHelp(HelpContext.CopulaFitResults, Nothing)
        End If
    End Sub

#End Region

End Class
