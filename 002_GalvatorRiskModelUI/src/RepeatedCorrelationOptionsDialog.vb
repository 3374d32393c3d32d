Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' Splits a range of inputs into repeated instances of one correlation: each row (or column) of the range
''' becomes an instance, named 1, 2, 3 ... or by the cells of a names range.
''' </summary>
Public Class RepeatedCorrelationOptionsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IRepeatedCorrelationOptionsDialog

    Private m_Context As RiskContext
    Private m_MaxInputsPerInstance As Integer
    Private m_CorrelationMethod As CorrelationMethod
    ''' <summary>
    ''' Names already taken by other instances. A Nothing argument becomes an empty list, so the
    ''' name check needs no null test.
    ''' </summary>
    Private m_InstanceNamesInUse As List(Of String)
    ''' <summary>
    ''' This field and m_InstanceNames are set only when ValidateDialog passes; before that they are
    ''' Nothing.
    ''' </summary>
    Private m_AttachmentLists As List(Of List(Of CorrelationAttachmentInput))
    Private m_InstanceNames As List(Of String)

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_MaxInputsPerInstance As Integer, ByVal p_DialogCorrelationMethod As CorrelationMethod, ByVal p_InstanceNamesInUse As List(Of String))
        MyBase.New(p_Context)
        m_Context = p_Context
        m_MaxInputsPerInstance = p_MaxInputsPerInstance
        m_CorrelationMethod = p_DialogCorrelationMethod
        m_InstanceNamesInUse = If(p_InstanceNamesInUse, New List(Of String))
        InitializeComponent()
        ExcelTextInputs.Manager.ConfigureForExcelRangeSupport(p_Context, PalTLPLabelInputs, True, False, True, False, 1, Integer.MaxValue)
        ExcelTextNames.Manager.ConfigureForExcelRangeSupport(p_Context, PalTLPLabelNames, True, False, True, False, 1, Integer.MaxValue)
        ' Index 0 is the integer names 1, 2, 3, and index 1 takes names from a range, as
        ' NamesFromRange reads it.
        PalRadioGroupNames.SelectedIndex = 0
    End Sub

    Public Sub SetDialogState(ByVal p_Range As XL.Range, ByVal p_InRowsOrColumns As RepeatedCorrelationLayout) Implements IRepeatedCorrelationOptionsDialog.SetDialogState
        ExcelTextInputs.Manager.WriteRangeToControl(p_Range)
        ' Index 1 means columns; every other layout shows as rows. UpdateDialog then enables the
        ' names range to match the names option.
        PalRadioGroupLayout.SelectedIndex = If(p_InRowsOrColumns = RepeatedCorrelationLayout.InstancesInColumns, 1, 0)
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(ByRef p_InRowsOrColumns As RepeatedCorrelationLayout, ByRef p_InstanceNameOption As RepeatedCorrelationInstanceNames, ByRef p_CustomInstanceNames As List(Of String)) Implements IRepeatedCorrelationOptionsDialog.GetDialogState
        p_InRowsOrColumns = If(PalRadioGroupLayout.SelectedIndex = 1, RepeatedCorrelationLayout.InstancesInColumns, RepeatedCorrelationLayout.InstancesInRows)
        p_InstanceNameOption = If(NamesFromRange, RepeatedCorrelationInstanceNames.FromRange, RepeatedCorrelationInstanceNames.Integers)
        ' These are the names kept at the last successful validation, or Nothing when integers are
        ' chosen.
        p_CustomInstanceNames = If(NamesFromRange, m_InstanceNames, Nothing)
    End Sub

    ''' <summary>One list of attachments per instance, built from the range when the entries were accepted.</summary>
    Public ReadOnly Property NewAttachmentLists As List(Of List(Of CorrelationAttachmentInput)) Implements IRepeatedCorrelationOptionsDialog.NewAttachmentLists
        Get
            Return m_AttachmentLists
        End Get
    End Property

    Private ReadOnly Property NamesFromRange As Boolean
        Get
            Return PalRadioGroupNames.SelectedIndex = 1
        End Get
    End Property

    ''' <summary>
    ''' Each row (or column) of the range must hold correlatable inputs, no more than an instance takes; names from a
    ''' range need one distinct name per instance, none of them already in use.
    ''' </summary>
    Friend Function ValidateDialog() As Boolean
        ' The names range is checked only when it is in use, so a bad entry there is ignored while
        ' integer names are chosen.
        If Not ExcelTextInputs.Manager.ValidateInteractive() Then Return False
        If NamesFromRange AndAlso Not ExcelTextNames.Manager.ValidateInteractive() Then Return False
        Dim l_Range As XL.Range = ExcelTextInputs.Manager.ReadRangeFromControl()
        Dim l_Lists As New List(Of List(Of CorrelationAttachmentInput))
        ' Each row, or each column, becomes one instance. A 2-row by 3-column range gives 2
        ' instances of 3 cells in rows, or 3 instances of 2 cells in columns.
        For Each l_Line As XL.Range In If(PalRadioGroupLayout.SelectedIndex = 1, l_Range.Columns, l_Range.Rows)
            Dim l_Existing As CorrelationDefinition = Nothing
            Dim l_NotCorrelatable As String = Nothing
            Dim l_List = m_Context.ModelScan.ConstructNewCorrelationAttachments(m_CorrelationMethod, TypeOfCorrelatedFunctions.RegularDistribution, l_Line, 1, m_MaxInputsPerInstance + 1, False, l_Existing, l_NotCorrelatable)
            ' The first line that fails stops the check. The tests run in this order: an input
            ' that cannot be correlated, a line with no inputs, then a line with more inputs than
            ' an instance takes.
            If l_NotCorrelatable IsNot Nothing Then Return Refuse(Localizer.Message("FunctionCannotBeCorrelated", l_NotCorrelatable), ExcelTextInputs)
            If l_List.Count = 0 Then Return Refuse(Localizer.Message("NoInputsInInstance", XLRange.ToDialogDisplayString(l_Line)), ExcelTextInputs)
            If l_List.Count > m_MaxInputsPerInstance Then Return Refuse(Localizer.Message("TooManyInputsInInstance", m_MaxInputsPerInstance), ExcelTextInputs)
            l_Lists.Add(l_List)
        Next
        Dim l_Names As List(Of String) = Nothing
        If NamesFromRange Then
            ' Each cell's value is trimmed, with an empty cell giving "". The cells are read in
            ' the order Excel enumerates them, and that order is matched to the instances.
            l_Names = (From l_Cell As XL.Range In ExcelTextNames.Manager.ReadRangeFromControl().Cells Select Trim(CStr(If(l_Cell.Value, "")))).ToList()
            If l_Names.Count <> l_Lists.Count Then Return Refuse(Localizer.Message("NameCountMismatch", l_Lists.Count), ExcelTextNames)
            ' A name is refused when it is blank, already in use, or appears more than once in the
            ' range, all compared ignoring case. With "A" and "a" in the range, "A" is reported.
            Dim l_Bad = l_Names.FirstOrDefault(Function(n) n = "" OrElse m_InstanceNamesInUse.Contains(n, StringComparer.OrdinalIgnoreCase) OrElse
                                                   l_Names.Where(Function(o) String.Equals(o, n, StringComparison.OrdinalIgnoreCase)).Count() > 1)
            If l_Bad IsNot Nothing Then Return Refuse(Localizer.Message("InstanceNameNotUsable", l_Bad), ExcelTextNames)
        End If
        ' Results are stored only after every check passes, so a refused OK leaves the earlier
        ' results in place.
        m_AttachmentLists = l_Lists
        m_InstanceNames = l_Names
        Return True
    End Function

    ''' <summary>
    ''' Shows the message against the given control and returns False, so a check can end with
    ''' "Return Refuse(...)".
    ''' </summary>
    Private Function Refuse(p_Message As String, p_Control As Control) As Boolean
        m_Context.DisplayFormError(Me, p_Message, p_Control)
        Return False
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult None keeps the dialog open so the entries can be corrected.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub UpdateDialog()
        ExcelTextNames.Enabled = NamesFromRange
        PalTLPLabelNames.Enabled = NamesFromRange
    End Sub

    Private Sub PalRadioGroupNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalRadioGroupNames.SelectedIndexChanged
        UpdateDialog()
    End Sub

    ''' <summary>The interface has no range-selector event: the range is asked of Excel from here.</summary>
    Private Sub ExcelText_Click(sender As Object, e As EventArgs) Handles ExcelTextInputs.Click, ExcelTextNames.Click
        Dim l_Edit = DirectCast(sender, ExcelTextEdit)
        ' Opens a range selector for the clicked editor's manager, so each editor receives the
        ' range picked for it.
        Call New ExcelRangeSelectorEventArgs(m_Context, l_Edit.Manager, m_Context.CommonString(CommonString.RangeSelectorDialogTitle)).Invoke()
    End Sub

End Class
