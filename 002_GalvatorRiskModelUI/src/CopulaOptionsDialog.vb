Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' Picks the inputs of a new correlation (or of a new instance of one): the inputs in a range, an existing
''' correlation found in that range, or no inputs for now.
''' </summary>
Public Class CopulaOptionsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements ICopulaOptionsDialog

    Private m_Context As RiskContext
    ''' <summary>
    ''' NewInstance only changes the prompt text and skips the search for an existing correlation
    ''' done in NewCopula mode.
    ''' </summary>
    Private m_Mode As CopulaOptionsDialogMode
    Private m_MaxInputs As Integer
    Private m_CorrelationMethod As CorrelationMethod
    Private m_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions
    Private m_InputsAlreadyInDialog As CorrelationAttachmentInstanceCollection
    ''' <summary>
    ''' Set only by ValidateDialog, so GetDialogOutput reports the outcome of the last successful
    ''' OK.
    ''' </summary>
    Private m_Result As CopulaOptionsDialogResult
    Private m_AttachmentList As List(Of CorrelationAttachmentInput)
    Private m_CorrelationDefinition As CorrelationDefinition

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Mode As CopulaOptionsDialogMode, ByVal p_MaxInputs As Integer,
                   ByVal p_DialogCorrelationMethod As CorrelationMethod, ByVal p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions)
        MyBase.New(p_Context)
        m_Context = p_Context
        m_Mode = p_Mode
        m_MaxInputs = p_MaxInputs
        m_CorrelationMethod = p_DialogCorrelationMethod
        m_TypeOfCorrelatedFunctions = p_TypeOfCorrelatedFunctions
        InitializeComponent()
        ' Any other mode keeps the designer's prompt text.
        If p_Mode = CopulaOptionsDialogMode.NewInstance Then PalTLPLabelPrompt.Text = Localizer.Message("ChooseInputsOfNewInstance")
        ExcelTextRange.Manager.ConfigureForExcelRangeSupport(p_Context, PalTLPLabelRange, True, True, True, False, 1, Integer.MaxValue)
        ' The dialog opens with inputs taken from a range.
        PalRadioGroupSource.SelectedIndex = 0
    End Sub

    Public Sub SetDialogState(ByVal p_Range As XL.Range, Optional ByVal p_InputsAlreadyInDialog As CorrelationAttachmentInstanceCollection = Nothing) Implements ICopulaOptionsDialog.SetDialogState
        ' Nothing skips the check against inputs already in the calling dialog.
        m_InputsAlreadyInDialog = p_InputsAlreadyInDialog
        ExcelTextRange.Manager.WriteRangeToControl(p_Range)
        UpdateDialog()
    End Sub

    Public Function GetDialogOutput(ByRef p_NewAttachmentList As List(Of CorrelationAttachmentInput), ByRef p_ExistingCorrelationDefinition As CorrelationDefinition) As CopulaOptionsDialogResult Implements ICopulaOptionsDialog.GetDialogOutput
        ' Only the ByRef argument that matches the result is assigned; the other keeps the value
        ' the caller passed.
        Select Case m_Result
            ' For the no-inputs result the list is the empty one made at the start of
            ' ValidateDialog.
            Case CopulaOptionsDialogResult.NewInputsSelected, CopulaOptionsDialogResult.NewDefitionWithoutInputsRequested
                p_NewAttachmentList = m_AttachmentList
            Case CopulaOptionsDialogResult.CorrelationDefinitionChosen
                p_ExistingCorrelationDefinition = m_CorrelationDefinition
        End Select
        Return m_Result
    End Function

    Private ReadOnly Property InputsFromRange As Boolean
        Get
            ' Index 0 of the source choice is the range option.
            Return PalRadioGroupSource.SelectedIndex = 0
        End Get
    End Property

    ''' <summary>
    ''' Decides the result. Inputs from a range must be correlatable, not yet in the dialog and no more than it takes;
    ''' a new correlation picks up an existing one found in the range.
    ''' </summary>
    Friend Function ValidateDialog() As Boolean
        ' Results are reset on every attempt, so a refused OK leaves nothing from an earlier
        ' attempt.
        m_AttachmentList = New List(Of CorrelationAttachmentInput)
        m_CorrelationDefinition = Nothing
        If Not InputsFromRange Then
            ' Choosing no inputs needs no range and always succeeds.
            m_Result = CopulaOptionsDialogResult.NewDefitionWithoutInputsRequested
            Return True
        End If
        ' Returns False without calling Refuse.
        If Not ExcelTextRange.Manager.ValidateInteractive() Then Return False
        Dim l_Range As XL.Range = ExcelTextRange.Manager.ReadRangeFromControl()
        ' Any overlap with inputs the calling dialog already holds is refused.
        If m_InputsAlreadyInDialog IsNot Nothing AndAlso m_InputsAlreadyInDialog.HasAttachmentInRange(l_Range) Then Return Refuse(Localizer.Message("InputsAlreadyInCorrelation"))
        If m_Mode = CopulaOptionsDialogMode.NewCopula Then
            ' In NewCopula mode this call fills either the attachment list or an existing
            ' definition found in the range; a False result returns without calling Refuse.
            If Not CorrelationDefinition.TestCompatibilityOfSelectedRangeWithTypeOfRequestedCorrelationDialog_ShowMessages(m_Context, l_Range, m_CorrelationMethod, m_TypeOfCorrelatedFunctions, False,
                                                                                                                          m_AttachmentList, m_CorrelationDefinition) Then Return False
            ' An existing correlation in the range wins over building new inputs.
            If m_CorrelationDefinition IsNot Nothing Then
                m_Result = CopulaOptionsDialogResult.CorrelationDefinitionChosen
                Return True
            End If
        Else
            Dim l_NotCorrelatable As String = Nothing
            m_AttachmentList = m_Context.ModelScan.ConstructNewCorrelationAttachments(m_CorrelationMethod, m_TypeOfCorrelatedFunctions, l_Range, 1, m_MaxInputs + 1, False, m_CorrelationDefinition, l_NotCorrelatable)
            ' The message names the function that cannot be correlated.
            If l_NotCorrelatable IsNot Nothing Then Return Refuse(Localizer.Message("FunctionCannotBeCorrelated", l_NotCorrelatable))
        End If
        ' An empty range, or one holding no correlatable inputs, is refused.
        If m_AttachmentList Is Nothing OrElse m_AttachmentList.Count = 0 Then Return Refuse(Localizer.Message("NoInputsInRange"))
        ' For example, with m_MaxInputs = 3, a list of 4 inputs is refused with TooManyInputs.
        If m_AttachmentList.Count > m_MaxInputs Then Return Refuse(Localizer.Message("TooManyInputs", m_MaxInputs))
        m_Result = CopulaOptionsDialogResult.NewInputsSelected
        Return True
    End Function

    Private Function Refuse(p_Message As String) As Boolean
        ' The error is shown against the range box so it can be corrected there.
        m_Context.DisplayFormError(Me, p_Message, ExcelTextRange)
        Return False
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub UpdateDialog()
        ' The range box and its label apply only when inputs come from a range.
        ExcelTextRange.Enabled = InputsFromRange
        PalTLPLabelRange.Enabled = InputsFromRange
    End Sub

    Private Sub PalRadioGroupSource_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalRadioGroupSource.SelectedIndexChanged
        UpdateDialog()
    End Sub

    ''' <summary>The interface has no range-selector event: the range is asked of Excel from here.</summary>
    Private Sub ExcelTextRange_Click(sender As Object, e As EventArgs) Handles ExcelTextRange.Click
        ' The selector gets the shared range-selector title and writes its result through the
        ' range box's manager.
        Call New ExcelRangeSelectorEventArgs(m_Context, ExcelTextRange.Manager, m_Context.CommonString(CommonString.RangeSelectorDialogTitle)).Invoke()
    End Sub

End Class
