' Lets the user pick a worksheet range, collects the correlatable @RISK input functions found in
' its cells, and attaches them to a copula definition in one of three ways: appending to an
' existing instance, replacing inputs from a start position, or creating a new named instance.
' ShowWindow stores the caller's objects, optionally prompts for a range first, sets up the
' controls with events suppressed, and shows the form modally. On OK, ValidateDialog builds the
' attachment list into m_NewAttachments, and only after the dialog closes with OK does
' ApplyChanges write that list to the caller's objects. The form is disposed when ShowWindow
' returns, so each instance is used once.
Option Explicit On
Option Strict On

Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms

Imports Galvator.DecisionTools.Core

Friend Class AttachMoreInputsDialog
    Inherits System.Windows.Forms.Form

#Region "Definitions"

    ''' <summary>
    ''' Mirrors the three option buttons; the current value is always read from the buttons through
    ''' OptionAttachmentMode_SelectedItem rather than stored.
    ''' </summary>
    Private Enum AttachmentMode
        Append
        Replace
        NewInstance
    End Enum

#End Region

#Region "Constructors, Destructors and Initalization"

#End Region


#Region "Private Member Variables"

    ''' <summary>
    ''' Set while ShowWindow assigns control values so the option-button handler skips UpdateDialog
    ''' until setup is complete.
    ''' </summary>
    Private m_PreventEvents As Boolean

    Private m_OwnerWindow As DefineCopulaWindow
    Private m_CopulaType As CopulaType
    Private m_NumDimensions As Integer
    Private m_AttachmentInstances As CorrelationAttachmentInstanceCollection
    ''' <summary>
    ''' Used only in Replace mode; together with m_ReplacementStartPosition it decides which
    ''' instance is merged into and at which position the new inputs begin.
    ''' </summary>
    Private m_ReplacementInstance As CorrelationAttachmentInstance
    Private m_ReplacementStartPosition As Integer

    Private m_AttachementMode As AttachmentMode
    ''' <summary>
    ''' Filled by ValidateDialog when OK is pressed and consumed by ApplyChanges after the dialog
    ''' closes; it stays Nothing if validation never succeeds.
    ''' </summary>
    Private m_NewAttachments As List(Of CorrelationAttachmentInput)

#End Region

#Region "Public Interface"


    ''' <summary>
    ''' Returns True only when the user confirms with OK and the changes have been applied; returns
    ''' False on Cancel or when the initial range prompt is cancelled. The Finally block disposes
    ''' the form on every path, including early returns.
    ''' </summary>
    Public Function ShowWindow( _
                    ByVal p_PromptForRangeBeforeInitialDisplay As Boolean, _
                    ByVal p_OwnerWindow As DefineCopulaWindow, _
                    ByVal p_NumDimensions As Integer, _
                    ByVal p_CopulaType As CopulaType, _
                    ByVal p_AttachmentInstances As CorrelationAttachmentInstanceCollection, _
                    ByVal p_ReplacementInstance As CorrelationAttachmentInstance, _
                    ByVal p_ReplacementStartPosition As Integer, _
                    ByVal p_ParentForm As Form) As Boolean

        Try

            m_OwnerWindow = p_OwnerWindow
            m_CopulaType = p_CopulaType
            m_NumDimensions = p_NumDimensions
            m_AttachmentInstances = p_AttachmentInstances
            m_ReplacementInstance = p_ReplacementInstance
            m_ReplacementStartPosition = p_ReplacementStartPosition

            Dim l_OK As Boolean
            Dim l_InputRange As Excel.Range = Nothing

            ' Cancelling this first prompt ends the call before the form is ever shown.
            If p_PromptForRangeBeforeInitialDisplay Then
                l_InputRange = ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, _
                    GetWindowString("QueryPrompt_SelectOneOrMoreInputs"), "@RISK", "", True)
                If l_InputRange Is Nothing Then
                    Return False
                End If
            End If

            m_PreventEvents = True
            ExcelSelector.Text = ExcelUtil.RangeToDialogDisplayString(l_InputRange)
            CheckBoxOneInputPerCell.Checked = False

            ComboAppendInstance_PopulateControl(m_AttachmentInstances)
            ' Preselects the first instance, so the collection must hold at least one item when
            ' ShowWindow is called.
            ComboAppendInstance_SelectedItem = m_AttachmentInstances.Item(0)

            ' The new-instance name controls sit on the same spot as the append-instance controls;
            ' UpdateDialog shows only the pair that belongs to the checked option.
            LabelNewInstanceName.Location = LabelAppendInstance.Location
            TextNewInstanceName.Location = ComboAppendInstance.Location

            ' Append grows the dimension count (see ApplyChanges), so it is offered only for
            ' copula types that are not limited to 2D and are not the dependent copula; otherwise
            ' Replace becomes the default.
            l_OK = Not (CopulaUtil.CopulaTypeOnlySupports2D(m_CopulaType) Or m_CopulaType = CopulaType.DependentCopula)
            OptionAppend.Enabled = l_OK
            LabelAppendDescription.Enabled = l_OK

            If l_OK Then
                OptionAppend.Checked = True
            Else
                OptionReplace.Checked = True
            End If

            m_PreventEvents = False

            'form stuff
            LocalizeForm()
            Galvator.DecisionTools.Core.WinFormUtil.ScaleControlsForHighDPI(Me)
            UpdateDialog()

            Me.ShowDialog(New Galvator.DecisionTools.Core.WinWrapperX(p_ParentForm.Handle))

            ' The list applied here was built by the ValidateDialog call that allowed the dialog
            ' to close.
            If (Me.DialogResult = Windows.Forms.DialogResult.OK) Then
                ApplyChanges(m_NewAttachments)
                Return True
            End If

            Return False

        Finally
            Me.Dispose()
        End Try

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The instance combo appears only in Append mode and only when there is more than one
    ''' instance; with a single instance, Append silently targets the item preselected in
    ''' ShowWindow.
    ''' </summary>
    Private Sub UpdateDialog()

        Dim l_ChooseInstance As Boolean

        l_ChooseInstance = OptionAppend.Checked And m_AttachmentInstances.Count > 1
        LabelAppendInstance.Visible = l_ChooseInstance
        ComboAppendInstance.Visible = l_ChooseInstance

        l_ChooseInstance = OptionNewInstance.Checked
        LabelNewInstanceName.Visible = l_ChooseInstance
        TextNewInstanceName.Visible = l_ChooseInstance

    End Sub

    ''' <summary>
    ''' Returns False after showing an error next to the offending control, which keeps the dialog
    ''' open; on success m_NewAttachments holds at least one attachment.
    ''' </summary>
    Private Function ValidateDialog() As Boolean

        Dim l_AttachmentMode As AttachmentMode = OptionAttachmentMode_SelectedItem
        Dim l_ErrorMessage As String = ""

        ' An empty message means the range text passed validation.
        l_ErrorMessage = ExcelSelector.ValidateRange(Root.ExcelApplication, Root.Language, 0, 0, 0, 0, 1, 1000, False, False, True)

        If l_ErrorMessage <> "" Then
            DisplayDialogError(Me, l_ErrorMessage, ExcelSelector)
            Return False
        End If

        Dim l_Range As Excel.Range = ExcelUtil.RangeFromDialogDisplayString(ExcelSelector.Text, Root.ExcelApplication)

        If l_AttachmentMode = AttachmentMode.NewInstance Then
            Dim l_NewInstanceName As String = Trim(TextNewInstanceName.Text)
            If l_NewInstanceName = "" Then
                DisplayDialogError(Me, GetWindowString("QueryPrompt_SpecifyNewInstanceName"), TextNewInstanceName)
                Return False
            End If
            ' Instance names are stored wrapped in double quotes, so the duplicate check compares
            ' the quoted form; typing  Base  with surrounding spaces checks for "Base" with
            ' quotes. ApplyChanges builds the name the same way.
            l_NewInstanceName = """" + l_NewInstanceName + """"
            If m_AttachmentInstances.HasItem(l_NewInstanceName) Then
                DisplayDialogError(Me, GetWindowString("ValidationMessage_InstanceAlreadyExists"), TextNewInstanceName)
                Return False
            End If
        End If

        ' Positions differ by mode: Append starts after the last dimension, capped at 1000;
        ' Replace starts at the given position, capped at the current dimension count; a new
        ' instance fills 1 to the dimension count. For example, with 4 dimensions, a start
        ' position of 3 and a range holding 5 inputs, Replace keeps only 2 attachments, at
        ' positions 3 and 4.
        Select Case l_AttachmentMode
            Case AttachmentMode.Append
                m_NewAttachments = ConstructNewAttachments(l_Range, m_NumDimensions + 1, 1000, CBool(CheckBoxOneInputPerCell.Checked))
            Case AttachmentMode.Replace
                m_NewAttachments = ConstructNewAttachments(l_Range, m_ReplacementStartPosition, m_NumDimensions, CheckBoxOneInputPerCell.Checked)
            Case AttachmentMode.NewInstance
                m_NewAttachments = ConstructNewAttachments(l_Range, 1, m_NumDimensions, CheckBoxOneInputPerCell.Checked)
        End Select

        ' An empty list means no cell in the range held a correlatable input function.
        If m_NewAttachments.Count = 0 Then
            DisplayDialogError(Me, GetWindowString("ValidationMessage_SelectionHasNoRiskInputs"), ExcelSelector)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Walks the cells in range order, parses each formula, and turns each correlatable input
    ''' function into an attachment with consecutive positions. When only the first input per cell
    ''' is wanted, only index 0 is examined, so a cell whose first input is not correlatable
    ''' contributes nothing even if later ones are.
    ''' </summary>
    Private Function ConstructNewAttachments( _
                     ByVal p_Range As Excel.Range, _
                     ByVal p_StartPosition As Integer, _
                     ByVal p_MaximumAllowedPosition As Integer, _
                     ByVal p_UseOnlyFirstRiskInputInEachCell As Boolean) As List(Of CorrelationAttachmentInput)

        Dim l_List As New List(Of CorrelationAttachmentInput)

        For Each l_Cell As Excel.Range In p_Range.Cells
            Dim l_ParsedFormula As ParsedExcelFormula = New ParsedExcelFormula(CType(l_Cell.Formula, String), False, Root.DtoolsHVars)
            If l_ParsedFormula.RiskInputFunctions.Count > 0 Then
                Dim l_UpperEnd As Integer = l_ParsedFormula.RiskInputFunctions.Count - 1
                If p_UseOnlyFirstRiskInputInEachCell Then
                    l_UpperEnd = 0
                End If
                For l_InputCounter As Integer = 0 To l_UpperEnd
                    If l_ParsedFormula.RiskInputFunctions.Item(l_InputCounter).Correlatable Then
                        'resolve the formula since there may be some nested stuff
                        'like @RISKMean(@RISKData) which we don't want in the
                        'create new, new stuff
                        Dim l_FormulaText As String = Dtools.ResolveFormula( _
                                                       l_Cell, _
                                                       l_ParsedFormula.RiskInputFunctions.Item(l_InputCounter).Text, _
                                                       True, False)
                        ' The address uses the external A1 form, which includes workbook and
                        ' sheet. l_InputCounter is the index among all input functions in the
                        ' cell, so non-correlatable ones still count toward it.
                        Dim l_Attachment As New CorrelationAttachmentInput( _
                                            l_Cell.Address(Type.Missing, Type.Missing, Excel.XlReferenceStyle.xlA1, True, Type.Missing), _
                                            l_InputCounter, p_StartPosition, l_FormulaText, Nothing)
                        l_List.Add(l_Attachment)
                        p_StartPosition += 1
                        ' The check runs after the add, so the input at the maximum position is
                        ' kept: with start 3 and maximum 4, positions 3 and 4 are added and the
                        ' method returns when the counter reaches 5.
                        If p_StartPosition > p_MaximumAllowedPosition Then
                            Return l_List
                        End If
                    End If
                Next
            End If
        Next

        Return l_List

    End Function

    ''' <summary>
    ''' Runs after the dialog has closed but before it is disposed, so the option buttons and the
    ''' text box still hold the values that passed validation.
    ''' </summary>
    Private Sub ApplyChanges(ByVal p_NewAttachments As List(Of CorrelationAttachmentInput))

        Dim l_AppendInstance As CorrelationAttachmentInstance = Nothing

        Select Case OptionAttachmentMode_SelectedItem
            Case AttachmentMode.Append
                ComboAppendInstance_SelectedItem.MergeNewAttachments(p_NewAttachments)
                ' The new dimension count is the count captured in ShowWindow plus the number of
                ' attachments just merged, e.g. 3 + 2 gives 5.
                m_OwnerWindow.ChangeDimensionality(m_NumDimensions + p_NewAttachments.Count)
            Case AttachmentMode.Replace
                m_ReplacementInstance.MergeNewAttachments(p_NewAttachments)
            Case AttachmentMode.NewInstance
                m_AttachmentInstances.Add( _
                    New CorrelationAttachmentInstance("""" + Trim(TextNewInstanceName.Text) + """", p_NewAttachments))
        End Select

    End Sub


#Region "Localization functions"

    ''' <summary>
    ''' Resource IDs are prefixed with the dialog name and take up to three format arguments.
    ''' </summary>
    Private Function GetWindowString(ByVal p_RelativeIDString As String, _
                                     Optional ByVal p_Arg0 As Object = Nothing, _
                                     Optional ByVal p_Arg1 As Object = Nothing, _
                                     Optional ByVal p_Arg2 As Object = Nothing) _
                            As String

        GetWindowString = General.GetResourceString("AttachMoreInputsDialog_" & p_RelativeIDString, p_Arg0, p_Arg1, p_Arg2)

    End Function

    Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)

        ' The resource key is built from the control's Name, so renaming a control also requires
        ' renaming its resource entry.
        p_Control.Text = GetWindowString("ControlCaption_" & p_Control.Name)

    End Sub

    Private Sub LocalizeForm()

        'localize form - should be synchronized with designer so that all controls are accounted for
        Me.Text = GetWindowString("WindowCaption")
        AssignControlText(Me.LabelRange)
        AssignControlText(Me.CheckBoxOneInputPerCell)
        AssignControlText(Me.OptionAppend)
        AssignControlText(Me.LabelAppendDescription)
        AssignControlText(Me.OptionReplace)
        AssignControlText(Me.LabelReplaceDescription)
        AssignControlText(Me.OptionNewInstance)
        AssignControlText(Me.LabelNewInstanceDescription)
        AssignControlText(Me.LabelAppendInstance)
        AssignControlText(Me.LabelNewInstanceName)
        Me.ToolTips.SetToolTip(Me.ButtonHelp, GetCommonString(CommonString.Help_Tooltip))
        Me.ButtonOK.Text = GetCommonString(CommonString.Button_OK)
        Me.ButtonCancel.Text = GetCommonString(CommonString.Button_Cancel)

        Root.AppContext.ApplyRecommendedFontToFormControls(Me)

    End Sub

    ''' <summary>
    ''' The getter throws if no option button is checked; the setter leaves the buttons unchanged
    ''' for a value outside the three modes.
    ''' </summary>
    Private Property OptionAttachmentMode_SelectedItem() As AttachmentMode

        Get

            If OptionAppend.Checked Then Return AttachmentMode.Append
            If OptionReplace.Checked Then Return AttachmentMode.Replace
            If OptionNewInstance.Checked Then Return AttachmentMode.NewInstance
            Throw New EnumerationException("OptionAttachmentMode")

        End Get
        Set(ByVal value As AttachmentMode)

            If value = AttachmentMode.Append Then
                OptionAppend.Checked = True
            ElseIf value = AttachmentMode.Replace Then
                OptionReplace.Checked = True
            ElseIf value = AttachmentMode.NewInstance Then
                OptionNewInstance.Checked = True
            End If

        End Set

    End Property

    ''' <summary>
    ''' Items are taken from m_AttachmentInstances, and the instance objects themselves are added,
    ''' which lets the SelectedItem property cast the selection straight back.
    ''' </summary>
    Private Sub ComboAppendInstance_PopulateControl(ByVal p_AttchementInstances As CorrelationAttachmentInstanceCollection)

        With Me.ComboAppendInstance
            .Items.Clear()

            For Each l_AttachementInstancesItem As Object In m_AttachmentInstances
                .Items.Add(l_AttachementInstancesItem)
            Next

        End With

    End Sub

    Private Property ComboAppendInstance_SelectedItem() As CorrelationAttachmentInstance

        Get
            Return CType(Me.ComboAppendInstance.SelectedItem, CorrelationAttachmentInstance)
        End Get
        Set(ByVal value As CorrelationAttachmentInstance)
            Me.ComboAppendInstance.SelectedItem = value
        End Set

    End Property


#End Region


#End Region

#Region "Form Events and RangeSelector Helper Requests"

    ''' <summary>
    ''' Cancelling the range query keeps the previous range text.
    ''' </summary>
    Private Sub ExcelSelector_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExcelSelector.Click

        Dim l_InputRange As Excel.Range

        l_InputRange = ExcelUtil.RangeQueryUser(Root.ExcelApplication, Me, _
            GetWindowString("QueryPrompt_SelectOneOrMoreInputs"), "@RISK", "", True)

        If l_InputRange Is Nothing Then
            Return
        End If

        ExcelSelector.Text = ExcelUtil.RangeToDialogDisplayString(l_InputRange)
        UpdateDialog()

    End Sub

    ''' <summary>
    ''' Wired to the Click events of all three option buttons rather than CheckedChanged.
    ''' </summary>
    Private Sub AttachementOption_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionReplace.Click, OptionNewInstance.Click, OptionAppend.Click
        If m_PreventEvents = False Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Resetting DialogResult to None cancels the close after a failed validation, so the user can
    ''' correct the input.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If Not ValidateDialog() Then
            Me.DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click

        Root.DisplayHelp(HelpContext.CopulaDefinitionWindow_AttachementEditor, Me)

    End Sub

    ''' <summary>
    ''' F1 opens the same help topic as the Help button; marking the key handled stops further
    ''' processing of it.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 Then
            e.Handled = True
            Root.DisplayHelp(HelpContext.CopulaDefinitionWindow_AttachementEditor, Me)
        End If
    End Sub

#End Region

End Class
