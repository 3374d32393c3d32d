' Collects where and under what defined name a fitted copula is written into a workbook, and
' optionally which cells' risk input functions it attaches to. SetDialogState must run before each
' showing, since it stores the copula that validation and writing both read. Cell picking is
' handed off by raising DisplayExcelRangeSelector with a callback that writes the chosen range
' back into a selector's text. ButtonOK_Click runs ValidateDialog, which fills
' m_ValidatedAttachments. OnFormClosed then uses that state in ApplyToSpreadsheet, so writing
' depends on a validation that has just succeeded.
Option Explicit On
Option Strict On

Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.Risk.Main

Public Class WriteToSpreadsheetDialog
    Inherits System.Windows.Forms.Form
    Implements MainUI.IWriteToSpreadsheetDialog

#Region " Member variables "
    ''' <summary>
    ''' Supplies the Excel application, resource strings, help and every message box this dialog
    ''' shows.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Set by SetDialogState. Its CopulaType and NumDimensions size the written block, and
    ''' NumDimensions caps the number of attached inputs.
    ''' </summary>
    Private m_FittedCopula As Copula
    ''' <summary>
    ''' Written only by ValidateDialog: either the parsed attachments or an empty instance for an
    ''' unattached copula. ApplyToSpreadsheet wraps it in a one-element collection.
    ''' </summary>
    Private m_ValidatedAttachments As CorrelationAttachmentInstance
#End Region

#Region " Initialization "
    Public Sub New(ByVal p_Context As RiskContext)
        m_Context = p_Context
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The dialog never picks ranges itself. The handler receives the context, a callback, the
    ''' current text and a prompt, and the callback fills in the selector.
    ''' </summary>
    Public Event DisplayExcelRangeSelector As MainUI.IWriteToSpreadsheetDialog.DisplayExcelRangeSelectorEventHandler Implements MainUI.IWriteToSpreadsheetDialog.DisplayExcelRangeSelector
#End Region

#Region " Show Window "

    ''' <summary>
    ''' Resets the per-use state: a fresh default name, an empty destination and the unattached
    ''' choice. UpdateDialog then runs last, so the attachment selector's enabled state matches that
    ''' choice.
    ''' </summary>
    Public Sub SetDialogState(p_FittedCopula As Copula) Implements MainUI.IWriteToSpreadsheetDialog.SetDialogState
            m_FittedCopula = p_FittedCopula
            ' The default name is checked against the active workbook, while ValidateDialog later
            ' checks the workbook that holds the destination cell.
            TextName.Text = UnusedDefaultName(m_Context.ExcelApplication.ActiveWorkbook)

            SelectorDestinationCell.Text = ""
            RadioButtonUnattachedCopula.Checked = True

            LocalizeWindow()

            DT.CoreUI.WinFormUtil.ScaleControlsForHighDPI(Me)

            UpdateDialog()
    End Sub

    ' The controller shows the dialog and reads only its result: the copula is written on OK, after ValidateDialog.
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
            If DialogResult = System.Windows.Forms.DialogResult.OK Then
                ApplyToSpreadsheet()
            End If
    End Sub

    ' The one member of the older CorrelationScan (not built) that this dialog calls: the first free default name.
    Private Function UnusedDefaultName(p_Workbook As Excel.Workbook) As String
        ' Indices 1 to 1000 are formatted into the default-name template in turn. For example, if
        ' the names for 1 and 2 already exist, the one built from 3 is returned.
        For i As Integer = 1 To 1000
            Dim NameToUse As String = GetWindowString("MiscText_DefaultName", i)
            If Not XLWorkbook.DefinedNameExists(p_Workbook, NameToUse, True) Then Return NameToUse
        Next
        ' When all 1000 candidates are taken, the name box starts empty and the legality check in
        ' ValidateDialog decides.
        Return ""
    End Function

    ''' <summary>
    ''' The destination text is parsed again here rather than reused from validation, and the name
    ''' is trimmed exactly as it was when validated.
    ''' </summary>
    Private Sub ApplyToSpreadsheet()
        Try
            Dim copulas As New CorrelationAttachmentInstanceCollection()
            copulas.Add(m_ValidatedAttachments)
            Dim newCorrelation As CorrelationDefinition = CorrelationDefinition.CreateNewCopulaFromObject(m_Context,
                m_FittedCopula, Trim(TextName.Text), XLRange.FromDialogDisplayString(SelectorDestinationCell.Text, m_Context.ExcelApplication), copulas)
            ' Any exception from building or writing is shown as a form message, so it does not
            ' escape OnFormClosed.
            newCorrelation.WriteToModel(Nothing)
        Catch ex As System.Exception
            m_Context.DisplayFormMessage(Me, ex.Message)
        End Try
    End Sub

    Private Sub UpdateDialog()
        Dim copulaEnabled As Boolean = RadioButtonUnattachedCopula.Checked
        SelectorAttachmentCells.Enabled = copulaEnabled
    End Sub

#End Region

#Region " LocalizeWindow "

    Private Function GetWindowString(p_RelativeIDString As String, Optional p_Arg0 As Object = Nothing, Optional p_Arg1 As Object = Nothing, Optional p_Arg2 As Object = Nothing) As String
        ' Keys are the dialog prefix plus the relative ID, and up to three arguments are converted
        ' with CStr before formatting.
        Return m_Context.ResourceString(LocalizedStringCategory.UIText, "Risk.ModelUI.WriteToSpreadsheetDialog_" + p_RelativeIDString, CStr(p_Arg0), CStr(p_Arg1), CStr(p_Arg2))
    End Function

    Private Sub AssignControlText(p_Control As System.Windows.Forms.Control)
        ' The key comes from the control's Name, for example "ControlCaption_LabelRange", so
        ' renaming a control also needs a matching resource key.
        p_Control.Text = GetWindowString("ControlCaption_" + p_Control.Name)
    End Sub

    Private Sub LocalizeWindow()
        Me.Text = GetWindowString("WindowCaption")

        AssignControlText(LabelRange)
        AssignControlText(LabelName)
        AssignControlText(RadioButtonUnattachedCopula)
        AssignControlText(RadioButtonAttachedCopula)

        ' The help tooltip and the OK and Cancel captions use shared common strings instead of
        ' dialog-specific keys.
        ToolTips.SetToolTip(ButtonHelp, m_Context.CommonString(CommonString.Help, Nothing, Nothing, Nothing))

        ButtonOK.Text = m_Context.CommonString(CommonString.OK, Nothing, Nothing, Nothing)
        ButtonCancel.Text = m_Context.CommonString(CommonString.Cancel, Nothing, Nothing, Nothing)
    End Sub

#End Region

#Region " Validation "

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure reports on the offending control and
    ''' returns False. On success m_ValidatedAttachments is set as a side effect.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        ' An empty destination opens the range selector instead of showing an error, so the user
        ' is led straight to picking the cell.
        If Trim(SelectorDestinationCell.Text) = "" Then
            RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, AddressOf SelectorDestinationCell_Callback, SelectorDestinationCell.Text, GetWindowString("QueryPrompt_SelectFirstCellForCopula")))
            Return False
        End If

        ' A non-empty message means the destination text was rejected.
        Dim validationMessage As String = XLRange.ValidateSelection(m_Context, SelectorDestinationCell.Text, 0, 0, 0, 0, 0, 0, False, False, False)
        If validationMessage <> "" Then
            m_Context.DisplayFormError(Me, validationMessage, SelectorDestinationCell)
            Return False
        End If

        Dim destinationRange As Excel.Range = XLRange.FromDialogDisplayString(SelectorDestinationCell.Text, m_Context.ExcelApplication)
        ' The name checks use the workbook that owns the destination sheet, which need not be the
        ' active one.
        Dim workbook As Excel.Workbook = CType(destinationRange.Worksheet.Parent, Excel.Workbook)
        If Not XLWorkbook.DefinedNameIsLegal(workbook, Trim(TextName.Text)) Then
            m_Context.DisplayFormError(Me, GetWindowString("ValidationMessage_InvalidExcelDefinedName"), TextName)
            Return False
        End If

        If XLWorkbook.DefinedNameExists(workbook, Trim(TextName.Text), True) Then
            m_Context.DisplayFormError(Me, GetWindowString("ValidationMessage_NameAlreadyInUse"), TextName)
            Return False
        End If

        If RadioButtonAttachedCopula.Checked Then
            Dim attachmentValidationMessage As String = ""
            ' The helper handles a text that resolves to no range by returning Nothing with an
            ' error message.
            m_ValidatedAttachments = DetermineAndValidateAttachmentsFromRange(XLRange.FromDialogDisplayString(SelectorAttachmentCells.Text, m_Context.ExcelApplication), attachmentValidationMessage)
            If attachmentValidationMessage <> "" Then
                m_Context.DisplayFormError(Me, attachmentValidationMessage, SelectorAttachmentCells)
                Return False
            End If
            ' Guards a Nothing result that comes back without any message text.
            If m_ValidatedAttachments Is Nothing Then
                Return False
            End If

            ' For example, a 3-dimensional copula with 4 correlatable inputs fails here, while 2
            ' or 3 inputs pass.
            If m_ValidatedAttachments.AttachedInputs.Count > m_FittedCopula.NumDimensions Then
                m_Context.DisplayFormError(Me, GetWindowString("ValidationMessage_SelectNoMoreThanXInputs", m_FittedCopula.NumDimensions), SelectorAttachmentCells)
                Return False
            End If
        Else
            ' The unattached case still needs an instance, so ApplyToSpreadsheet always has one to
            ' put in its collection.
            m_ValidatedAttachments = New CorrelationAttachmentInstance(m_Context, "")
        End If

        ' The block size depends only on the copula's type and dimension count.
        Dim requiredSpreadsheetSize As RangeSize = CopulaUtil.RequiredSpreadsheetSize(CorrelationMethod.Copula, False, m_FittedCopula.CopulaType, m_FittedCopula.NumDimensions)

        'Does the new range fit on the spreadsheet? If not, just display an error message.
        If Not XLRange.ResizeFitsOnSpreadsheet(destinationRange, requiredSpreadsheetSize) Then
            m_Context.DisplayFormError(Me, GetWindowString("ValidationMessage_CopulaWillNotFitOnSpreadsheet"), SelectorDestinationCell)
            Return False
        End If

        'If range is not empty, make sure it's okay to delete the existing contents.
        destinationRange = XLRange.Resize(destinationRange, requiredSpreadsheetSize.NumRows, requiredSpreadsheetSize.NumColumns)
        ' The emptiness test runs after the resize, so it covers the whole block to be written,
        ' not just the chosen first cell.
        If Not XLRange.IsEmpty(destinationRange) Then
            If Not m_Context.DisplayFormYesNoQuery(Me, GetWindowString("ConfirmationMessage_OverwriteRange")) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' On failure this returns Nothing with p_ErrorText set. On success it returns at least two
    ''' correlatable inputs in cell order.
    ''' </summary>
    Private Function DetermineAndValidateAttachmentsFromRange(p_Range As Excel.Range, ByRef p_ErrorText As String) As CorrelationAttachmentInstance
        Dim validatedAttachments As New CorrelationAttachmentInstance(m_Context, "")

        Dim overwriteExistingCorrelations As Boolean = False

        If p_Range Is Nothing Then
            p_ErrorText = m_Context.CommonString(CommonString.InvalidSpecificReference, Nothing, Nothing, Nothing)

            Return Nothing
        End If

        Dim selectionCount As Integer = p_Range.Cells.Count
        ' Capping the cell count before parsing keeps large selections from parsing every formula.
        If selectionCount > 1000 Then
            p_ErrorText = GetWindowString("ValidationMessage_SelectNoMoreThanXAttachmentCells", 1000)

            Return Nothing
        End If

        ' Each cell's formula is parsed, and each correlatable risk function becomes one input. A
        ' cell holding two such functions adds two inputs, numbered n+1 and n+2 after the n
        ' already found.
        For i As Integer = 1 To selectionCount
            Dim cell As Excel.Range = CType(p_Range.Cells(i), Excel.Range)
            Dim formula As String = CStr(cell.Formula)
            Dim parsedFormula As New ParsedExcelFormula(m_Context.NativeContext, False, formula)
            For Each parsedRiskInput As ParsedExcelFormula.RiskDistributionFunction In parsedFormula.RiskDistributionFunctions
                If ParsedExcelFormulaHelper.InputCorrelatable(parsedRiskInput) Then
                    ' The second argument is the function's position within its own formula's
                    ' function array. The external address keeps the workbook and sheet with the
                    ' cell.
                    Dim attachmentInput As New CorrelationAttachmentInput(cell.Address(External:=True), Array.IndexOf(parsedFormula.RiskDistributionFunctions, parsedRiskInput), validatedAttachments.AttachedInputs.Count + 1, "", validatedAttachments, TypeOfCorrelatedFunctions.RegularDistribution)
                    validatedAttachments.AttachedInputs.Add(attachmentInput)
                End If
            Next parsedRiskInput
        Next i

        Dim numberOfAttachments As Integer = validatedAttachments.AttachedInputs.Count
        ' Zero is tested first so that cells with no risk functions get their own message instead
        ' of the at-least-two message.
        If numberOfAttachments = 0 Then
            p_ErrorText = GetWindowString("ValidationMessage_AttachmentRangeCellsNeedRiskFunctions")

            Return Nothing
        End If

        If numberOfAttachments > 1000 Then
            p_ErrorText = GetWindowString("ValidationMessage_TooManyRiskInputs", 1000)

            Return Nothing
        End If

        ' By this point only a count of exactly one reaches this check.
        If numberOfAttachments < 2 Then
            p_ErrorText = GetWindowString("ValidationMessage_AtLeastTwoFunctionsNeededInAttachmentRange")
            Return Nothing
        End If

        If overwriteExistingCorrelations Then
            If Not m_Context.DisplayFormOKCancelQuery(Me, GetWindowString("ConfirmationMessage_OverwriteExistingCorrelations")) Then
                Return Nothing
            End If
        End If

        Return validatedAttachments
    End Function
#End Region

#Region " Control event handlers "

    Private Sub ButtonHelp_Click(p_sender As Object, p_e As System.EventArgs) Handles ButtonHelp.Click
        m_Context.DisplayHelp(HelpContext.FitCopulaResultsWriteToSpreadsheetDialog)
    End Sub

    Private Sub SelectorDestinationCell_Click(p_Sender As System.Object, p_e As System.EventArgs) Handles SelectorDestinationCell.Click
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, AddressOf SelectorDestinationCell_Callback, SelectorDestinationCell.Text, GetWindowString("QueryPrompt_SelectFirstCellForCopula")))
    End Sub

    Private Sub SelectorDestinationCell_Callback(highlightedRange As Excel.Range)
        ' Shared by the click handler and by ValidateDialog's prompt for a missing destination.
        SelectorDestinationCell.Text = XLRange.ToDialogDisplayString(highlightedRange)
    End Sub

    Private Sub SelectorAttachmentCells_Click(sender As Object, e As EventArgs) Handles SelectorAttachmentCells.Click
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, AddressOf SelectorAttachmentCells_Callback, SelectorAttachmentCells.Text, GetWindowString("QueryPrompt_SelectRangeContainingRiskInputs")))
    End Sub

    Private Sub SelectorAttachmentCells_Callback(highlightedRange As Excel.Range)
        SelectorAttachmentCells.Text = XLRange.ToDialogDisplayString(highlightedRange)
        ' Picking attachment cells implies the attached option, so it is selected automatically.
        RadioButtonAttachedCopula.Checked = True
    End Sub

    ''' <summary>
    ''' On success nothing is changed, so the button's OK result closes the form and OnFormClosed
    ''' writes the copula.
    ''' </summary>
    Private Sub ButtonOK_Click(p_sender As Object, p_e As System.EventArgs) Handles ButtonOK.Click
        If Not ValidateDialog() Then
            ' ButtonOK carries DialogResult.OK, so resetting it to None is what keeps the modal
            ' dialog open after a failed check. Without it the form closes and ApplyToSpreadsheet
            ' runs on unvalidated input.
            ' A Retry result is the range selector closing the dialog for a moment: it stays.
            If Me.DialogResult <> Windows.Forms.DialogResult.Retry Then Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens the same help topic as the help button, and the key is marked handled.
        If e.KeyCode = Windows.Forms.Keys.F1 Then
            e.Handled = True
            m_Context.DisplayHelp(HelpContext.FitCopulaResultsWriteToSpreadsheetDialog)
        End If
    End Sub

#End Region

End Class
