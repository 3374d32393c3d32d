Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Main.AdvSensitivityAnalysisSetup
Imports Galvator.Risk.MainUI
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' One group of inputs of an advanced sensitivity analysis: the cells (or the distributions in them) that are
''' varied, and how their values step (around a base value, between two values, through percentiles or a list).
''' </summary>
Public Class AdvancedSensitivityInputDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IAdvancedSensitivityInputDialog

    ''' <summary>
    ''' The order of this array is the order of the radio items added in the constructor, so a radio
    ''' index and an index here mean the same input type.
    ''' </summary>
    Private Shared ReadOnly s_InputTypes As InputTypeEnum() = {InputTypeEnum.CellBasedInput, InputTypeEnum.DistributionBasedInput}
    ' NoVariation marks a group that is not varied; the dialog offers only the methods that vary it.
    Private Shared ReadOnly s_Methods As VariationMethodEnum() = {VariationMethodEnum.PercentChangeFromBaseValue, VariationMethodEnum.ActualChangeFromBaseValue,
        VariationMethodEnum.MinMaxRange, VariationMethodEnum.DistributionPercentiles, VariationMethodEnum.ValuesFromTable, VariationMethodEnum.ValuesFromExcelRange}

    ''' <summary>
    ''' Kept for the Excel localization, the form errors and the setup that relists inputs, all used
    ''' after construction.
    ''' </summary>
    Private m_Context As RiskContext

    ''' <summary>
    ''' Raised when either range box is clicked, so that whoever owns the dialog shows the range
    ''' selector for that box.
    ''' </summary>
    Public Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Implements IAdvancedSensitivityInputDialog.DisplayExcelRangeSelector

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        ' Items are added in array order, so SelectedIndex maps straight back through s_InputTypes
        ' and s_Methods.
        For Each l_Type In s_InputTypes
            PalRadioGroupInputType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, p_Context.EnumString(l_Type)))
        Next
        For Each l_Method In s_Methods
            DXComboMethod.Properties.Items.Add(p_Context.EnumString(l_Method))
        Next
        ExcelTextRanges.Manager().ConfigureForExcelRangeSupport(p_Context, PalTLPLabelRanges, True, True)
        ExcelTextValuesRange.Manager().ConfigureForExcelRangeSupport(p_Context, PalTLPLabelValuesRange, False, False)
    End Sub

    Public Sub SetDialogState(p_Settings As InputGroup) Implements IAdvancedSensitivityInputDialog.SetDialogState
        With p_Settings
            ' A type not in the array gives -1, which leaves no radio item selected; later reads
            ' treat that as the first type, cell-based input.
            PalRadioGroupInputType.SelectedIndex = Array.IndexOf(s_InputTypes, .InputType)
            ' Each range is turned into display text and joined with Excel's list separator for
            ' the current localization, so the box reads like a multi-area range entry.
            ExcelTextRanges.Text = If(.Ranges Is Nothing, "", String.Join(m_Context.ExcelLocalization.ListSeparator, .Ranges.Select(Function(r) ExcelTextRanges.Manager().RangeToDisplayText(r))))
            ' An empty box stands for NaN, that is, no common base value; TryReadDialog turns an
            ' empty box back into NaN.
            PalTextBaseValue.Text = If(Double.IsNaN(.BaseValue), "", .BaseValue.ToString("G"))
            ' NoVariation is not offered, so a group that is not varied gives -1 here, and
            ' Math.Max turns it into 0, showing PercentChangeFromBaseValue.
            DXComboMethod.SelectedIndex = Math.Max(0, Array.IndexOf(s_Methods, .VariationMethod))
            ' For percent change the bounds show as percentages, for example a minimum of -0.1
            ' shows as "-10%"; every other method shows plain numbers.
            PalTextMinimum.Text = NumberText(.VariationMinimum, .VariationMethod = VariationMethodEnum.PercentChangeFromBaseValue)
            PalTextMaximum.Text = NumberText(.VariationMaximum, .VariationMethod = VariationMethodEnum.PercentChangeFromBaseValue)
            ' A step count of zero or less shows as an empty box.
            PalTextSteps.Text = If(.NumSteps > 0, .NumSteps.ToString(), "")
            ' Values are joined with "; ", the separator the read-back message asks for;
            ' percentiles show as percentages, so 0.05 shows as "5%".
            PalTextValues.Text = If(.VariationValues Is Nothing, "", String.Join("; ", .VariationValues.Select(Function(v) NumberText(v, .VariationMethod = VariationMethodEnum.DistributionPercentiles))))
            ExcelTextValuesRange.Manager().WriteRangeToControl(.VariationTableRange)
            PalTLPCheckFixDistributions.Checked = .FixDistributionsWhenNotStepping
        End With
        ' Runs after every control is filled, so the enabled entries match the loaded method and
        ' input type.
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Writes the entries into the group and lists its inputs again from the cells of its ranges: inputs still
    ''' found keep their choice and name, inputs new to the group start enabled.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_Settings As InputGroup) Implements IAdvancedSensitivityInputDialog.GetDialogState
        Dim l_Message As String = Nothing
        ' Callers are expected to have passed ValidateDialog first; entries that do not read stop
        ' here before the group's input list is touched.
        If Not TryReadDialog(p_Settings, l_Message) Then Throw New InvalidOperationException(l_Message)
        ' Keys are taken before the relisting, since that call replaces the group's SingleInputs.
        Dim l_OldKeys = New HashSet(Of String)(p_Settings.SingleInputs.Select(AddressOf InputKey))
        ' A setup holding only this group, so the relisting touches no other group.
        Dim l_Setup As New AdvSensitivityAnalysisSetup(m_Context) With {.Inputs = New List(Of InputGroup) From {p_Settings}}
        l_Setup.UpdateListOfInputsInCells(False)
        ' An input counts as known only when both its external cell address and its distribution
        ' position match, so a new distribution position in an old cell starts enabled.
        For Each l_Input In p_Settings.SingleInputs.Where(Function(i) Not l_OldKeys.Contains(InputKey(i)))
            l_Input.Enabled = True
        Next
    End Sub

    ''' <summary>The entries must read and make a group the analysis accepts (the group's own checks).</summary>
    Friend Function ValidateDialog() As Boolean
        Dim l_Message As String = Nothing
        ' Reads into a throwaway group, so the settings passed to SetDialogState stay unchanged
        ' until GetDialogState.
        Dim l_Group As New InputGroup(m_Context)
        If TryReadDialog(l_Group, l_Message) Then
            Try
                ' The group's own checks report a failure by throwing; the exception text becomes
                ' the message shown below.
                l_Group.Validate()
                Return True
            Catch ex As Exception
                l_Message = ex.Message
            End Try
        End If
        ' One error display serves both a failed read and a failed check.
        m_Context.DisplayFormError(Me, l_Message)
        Return False
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult.None keeps the form open so the entries can be corrected.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>Reads the entries the chosen method uses into p_Group; False with a message when one does not read.</summary>
    Private Function TryReadDialog(p_Group As InputGroup, ByRef p_Message As String) As Boolean
        ' As elsewhere, no selection falls back to the first method in s_Methods.
        Dim l_Method = s_Methods(Math.Max(0, DXComboMethod.SelectedIndex))
        Dim l_Range = ExcelTextRanges.Manager().ReadRangeFromControl()
        If l_Range Is Nothing Then
            p_Message = "Enter the cells of the inputs."
            Return False
        End If
        ' NaN stays when the box is empty, meaning each input keeps its own value.
        Dim l_Base As Double = Double.NaN
        If PalTextBaseValue.Text.Trim() <> "" AndAlso Not TryReadNumber(PalTextBaseValue.Text, l_Base) Then
            p_Message = "The base value must be a number, or empty for each input's own value."
            Return False
        End If
        With p_Group
            .InputType = s_InputTypes(Math.Max(0, PalRadioGroupInputType.SelectedIndex))
            ' The group keeps an array of ranges; SetDialogState shows them joined again.
            .Ranges = XLRange.ArrayOfRangesFromRange(m_Context, l_Range)
            .BaseValue = l_Base
            .VariationMethod = l_Method
            .FixDistributionsWhenNotStepping = PalTLPCheckFixDistributions.Checked
            ' Only the fields of the chosen method are written; the others keep whatever the group
            ' already held.
            Select Case l_Method
                Case VariationMethodEnum.PercentChangeFromBaseValue, VariationMethodEnum.ActualChangeFromBaseValue, VariationMethodEnum.MinMaxRange
                    ' OrElse stops at the first entry that fails; the step count must be a whole
                    ' number, so "2.5" is refused.
                    If Not TryReadNumber(PalTextMinimum.Text, .VariationMinimum) OrElse Not TryReadNumber(PalTextMaximum.Text, .VariationMaximum) OrElse
                       Not Integer.TryParse(PalTextSteps.Text.Trim(), .NumSteps) Then
                        p_Message = "The minimum, the maximum and the number of steps must be numbers."
                        Return False
                    End If
                Case VariationMethodEnum.DistributionPercentiles, VariationMethodEnum.ValuesFromTable
                    ' A Nothing result marks text that did not read as numbers.
                    .VariationValues = TryReadNumbers(PalTextValues.Text)
                    If .VariationValues Is Nothing Then
                        p_Message = "The values must be numbers separated by semicolons."
                        Return False
                    End If
                Case VariationMethodEnum.ValuesFromExcelRange
                    .VariationTableRange = ExcelTextValuesRange.Manager().ReadRangeFromControl()
            End Select
        End With
        Return True
    End Function

    Private Shared Function InputKey(p_Input As AnalysisInput) As String
        ' A Nothing cell leaves the address part empty, so the key is "|" followed by the
        ' position.
        Return p_Input.Cell?.Address(External:=True) & "|" & p_Input.DistributionPosition
    End Function

    Private Shared Function NumberText(p_Value As Double, p_AsPercent As Boolean) As String
        If Double.IsNaN(p_Value) Then Return ""
        ' "G" gives the shortest round-trip form in the current culture; as a percentage 0.25
        ' becomes "25%".
        Return If(p_AsPercent, (p_Value * 100).ToString("G") & "%", p_Value.ToString("G"))
    End Function

    ''' <summary>Only the entries of the chosen method are enabled; percentiles apply to distributions only.</summary>
    Private Sub UpdateDialog()
        Dim l_Method = s_Methods(Math.Max(0, DXComboMethod.SelectedIndex))
        ' These three methods step between a minimum and a maximum in a set number of steps.
        Dim l_Stepped = (l_Method = VariationMethodEnum.PercentChangeFromBaseValue OrElse l_Method = VariationMethodEnum.ActualChangeFromBaseValue OrElse l_Method = VariationMethodEnum.MinMaxRange)
        PalTextMinimum.Enabled = l_Stepped
        PalTextMaximum.Enabled = l_Stepped
        PalTextSteps.Enabled = l_Stepped
        ' MinMaxRange steps between absolute bounds, so only the two change-from-base methods use
        ' a base value.
        PalTextBaseValue.Enabled = (l_Method = VariationMethodEnum.PercentChangeFromBaseValue OrElse l_Method = VariationMethodEnum.ActualChangeFromBaseValue)
        PalTextValues.Enabled = (l_Method = VariationMethodEnum.DistributionPercentiles OrElse l_Method = VariationMethodEnum.ValuesFromTable)
        ExcelTextValuesRange.Enabled = (l_Method = VariationMethodEnum.ValuesFromExcelRange)
        ' Fixing distributions is offered only when the inputs are distributions.
        PalTLPCheckFixDistributions.Enabled = (s_InputTypes(Math.Max(0, PalRadioGroupInputType.SelectedIndex)) = InputTypeEnum.DistributionBasedInput)
    End Sub

    Private Sub Choice_Changed(sender As Object, e As EventArgs) Handles DXComboMethod.SelectedIndexChanged, PalRadioGroupInputType.SelectedIndexChanged
        ' Handles both the method combo and the input-type radio group, since each one changes
        ' which entries apply.
        UpdateDialog()
    End Sub

    Private Sub ExcelTextRange_Click(sender As Object, e As EventArgs) Handles ExcelTextRanges.Click, ExcelTextValuesRange.Click
        ' Both range boxes share this handler; the sender decides whose manager receives the
        ' selected range.
        Dim l_Edit = DirectCast(sender, ExcelTextEdit)
        ' The dialog's own caption is passed as the selector's text.
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, l_Edit.Manager(), Text))
    End Sub

End Class
