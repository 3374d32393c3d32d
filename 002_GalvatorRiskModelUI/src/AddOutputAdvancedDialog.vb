Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' All the properties of a simulation output: name, units, date formatting and data type, convergence testing and
''' capability (six sigma) metrics. Each value may be typed, a cell reference or a formula.
''' </summary>
Public Class AddOutputAdvancedDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IAddOutputAdvancedDialog

    ''' <summary>
    ''' Holds the context passed to the constructor, which each configuration, enum text, error
    ''' display and new definition in the dialog uses.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' The automatic name shown in the name field while the output has no name of its own. It is
    ''' cleared once the user empties the field, and from then on Read returns whatever the field
    ''' holds.
    ''' </summary>
    Private m_AutomaticName As String
    ''' <summary>
    ''' Whether the output already had a name when loaded. If it did, Read returns the field's value
    ''' even when the text equals the automatic name.
    ''' </summary>
    Private m_HadName As Boolean
    ''' <summary>
    ''' True only while SetDialogState writes into the fields, so those writes do not count as the
    ''' user erasing the automatic name.
    ''' </summary>
    Private m_Loading As Boolean
    ''' <summary>
    ''' Every value of the enum, in declaration order. Combo item i stands for s_DateFormats(i) in
    ''' both directions, so the constructor must add the combo items in this same order.
    ''' </summary>
    Private Shared ReadOnly s_DateFormats As DateFormatting() = CType([Enum].GetValues(GetType(DateFormatting)), DateFormatting())
    Private Shared ReadOnly s_DataTypes As RandomVariableDataType() = CType([Enum].GetValues(GetType(RandomVariableDataType)), RandomVariableDataType())

    Public Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Implements IAddOutputAdvancedDialog.DisplayExcelRangeSelector
    Public Event RemoveOutput() Implements IAddOutputAdvancedDialog.RemoveOutput
    Public Event ShowSimpleDialog() Implements IAddOutputAdvancedDialog.ShowSimpleDialog
    Public Event AutomaticNameRemoved() Implements IAddOutputAdvancedDialog.AutomaticNameRemoved

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_OutputExistsAlready As Boolean)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        ' The items are added in array order so that SelectedIndex and the array index match, as
        ' SetDialogState and GetDialogState expect.
        For Each l_Format In s_DateFormats
            DXComboDateFormatting.Properties.Items.Add(p_Context.EnumString(l_Format))
        Next
        For Each l_Type In s_DataTypes
            DXComboDataType.Properties.Items.Add(p_Context.EnumString(l_Type))
        Next
        ' Remove is offered only for an output that already exists.
        DXButtonRemove.Visible = p_OutputExistsAlready
        ExcelTextName.Manager.ConfigureTextField(p_Context, PalTLPLabelName, True)
        ExcelTextUnits.Manager.ConfigureTextField(p_Context, PalTLPLabelUnits, True)
        ' The numeric fields take numbers (tolerance and confidence as percentages) besides references and formulas.
        ExcelTextTolerance.Manager.ConfigureDoubleField(p_Context, PalTLPLabelTolerance, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, Nothing, True)
        ExcelTextConfidence.Manager.ConfigureDoubleField(p_Context, PalTLPLabelConfidence, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, True, True)
        ' Skip(3) passes over Units, Tolerance and Confidence, which are configured above. That
        ' leaves LSL, USL and Target as plain numeric fields, so the order of ValueFields matters
        ' here.
        For Each l_Field In ValueFields.Skip(3)
            l_Field.Manager.ConfigureDoubleField(p_Context, LabelOf(l_Field))
        Next
    End Sub

    ''' <summary>
    ''' The six fields after the name, in a fixed order that LabelOf and the Skip(3) in the
    ''' constructor rely on. A new array is built on each read, but it holds the same controls, so
    ''' Array.IndexOf still matches by reference.
    ''' </summary>
    Private ReadOnly Property ValueFields As ExcelTextEdit()
        Get
            Return {ExcelTextUnits, ExcelTextTolerance, ExcelTextConfidence, ExcelTextLSL, ExcelTextUSL, ExcelTextTarget}
        End Get
    End Property

    Private Function LabelOf(p_Field As ExcelTextEdit) As Control
        ' This is a parallel array: a field's position in ValueFields picks its label, so
        ' ExcelTextLSL at index 3 gives PalTLPLabelLSL. Only members of ValueFields may be passed
        ' in, because any other control gives index -1 and the lookup throws.
        Return {PalTLPLabelUnits, PalTLPLabelTolerance, PalTLPLabelConfidence, PalTLPLabelLSL, PalTLPLabelUSL, PalTLPLabelTarget}(Array.IndexOf(ValueFields, p_Field))
    End Function

    Public Sub SetDialogState(p_Settings As RiskOutputDefinition, p_AutomaticName As String) Implements IAddOutputAdvancedDialog.SetDialogState
        m_Loading = True
        ' Address(False, False) gives a relative address, so the label shows B5 rather than $B$5.
        PalTLPLabelCell.Text = Localizer.Message("OutputCell", p_Settings.Cell.Address(False, False))
        ' Each field is set up to accept references and formulas relative to the output's cell.
        OutputNameText.Configure(m_Context, ExcelTextName, PalTLPLabelName, p_Settings.Cell)
        For Each l_Field In ValueFields
            OutputNameText.Configure(m_Context, l_Field, LabelOf(l_Field), p_Settings.Cell)
        Next
        m_AutomaticName = p_AutomaticName
        ' This must be captured before Write, because Write may fill the field with the automatic
        ' name.
        m_HadName = p_Settings.Name IsNot Nothing
        OutputNameText.Write(ExcelTextName, p_Settings.Name, p_AutomaticName)
        With p_Settings
            ExcelTextUnits.Manager.WriteFlexibleValueToControl(.UnitsLabel)
            ' A value missing from the array gives -1, which leaves no item selected.
            ' GetDialogState then falls back to the first value.
            DXComboDateFormatting.SelectedIndex = Array.IndexOf(s_DateFormats, .DateFormatting)
            DXComboDataType.SelectedIndex = Array.IndexOf(s_DataTypes, .DataType)
            ' An output without convergence settings shows the values of a fresh default
            ' definition. That definition is not stored on p_Settings here.
            Dim l_Convergence = If(.ConvergenceSettings, New RiskConvergenceDefinition(m_Context))
            PalTLPCheckConvergence.Checked = l_Convergence.UseConvergenceSettings
            ExcelTextTolerance.Manager.WriteFlexibleValueToControl(l_Convergence.TolerancePercentage)
            ExcelTextConfidence.Manager.WriteFlexibleValueToControl(l_Convergence.ConfidenceLevel)
            Dim l_SixSigma = If(.SixSigmaSettings, New RiskSixSigmaDefinition(m_Context))
            PalTLPCheckSixSigma.Checked = l_SixSigma.CalculateCapabilityMetrics
            ExcelTextLSL.Manager.WriteFlexibleValueToControl(l_SixSigma.LSL)
            ExcelTextUSL.Manager.WriteFlexibleValueToControl(l_SixSigma.USL)
            ExcelTextTarget.Manager.WriteFlexibleValueToControl(l_SixSigma.Target)
        End With
        m_Loading = False
        ' Setting Checked raises CheckedChanged only when the value changes, so the enabled states
        ' are applied here as well.
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Writes into the caller's definition. Missing convergence and six sigma definitions are
    ''' created so that both checkbox states are always stored.
    ''' </summary>
    Public Sub GetDialogState(p_Settings As RiskOutputDefinition) Implements IAddOutputAdvancedDialog.GetDialogState
        With p_Settings
            .Name = OutputNameText.Read(ExcelTextName, m_HadName, m_AutomaticName)
            .UnitsLabel = ExcelTextUnits.Manager.ReadFlexibleValueFromControl()
            ' Math.Max turns "no selection" (-1) into the first enum value.
            .DateFormatting = s_DateFormats(Math.Max(0, DXComboDateFormatting.SelectedIndex))
            .DataType = s_DataTypes(Math.Max(0, DXComboDataType.SelectedIndex))
            If .ConvergenceSettings Is Nothing Then .ConvergenceSettings = New RiskConvergenceDefinition(m_Context)
            .ConvergenceSettings.UseConvergenceSettings = PalTLPCheckConvergence.Checked
            ' While convergence is unchecked, only the flag is written, and the definition keeps
            ' its earlier tolerance and confidence. The six sigma section below works the same
            ' way.
            If PalTLPCheckConvergence.Checked Then
                ' The dialog edits only a percentage tolerance, so the tolerance type is set to
                ' match.
                .ConvergenceSettings.ToleranceType = ConvergenceToleranceType.Percentage
                .ConvergenceSettings.TolerancePercentage = ExcelTextTolerance.Manager.ReadFlexibleValueFromControl()
                .ConvergenceSettings.ConfidenceLevel = ExcelTextConfidence.Manager.ReadFlexibleValueFromControl()
            End If
            If .SixSigmaSettings Is Nothing Then .SixSigmaSettings = New RiskSixSigmaDefinition(m_Context)
            .SixSigmaSettings.CalculateCapabilityMetrics = PalTLPCheckSixSigma.Checked
            If PalTLPCheckSixSigma.Checked Then
                .SixSigmaSettings.LSL = ExcelTextLSL.Manager.ReadFlexibleValueFromControl()
                .SixSigmaSettings.USL = ExcelTextUSL.Manager.ReadFlexibleValueFromControl()
                .SixSigmaSettings.Target = ExcelTextTarget.Manager.ReadFlexibleValueFromControl()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Every enabled field that is filled in must hold a usable value (a blank one means no value); capability
    ''' metrics need at least one specification limit.
    ''' </summary>
    Friend Function ValidateDialog() As Boolean
        ' Disabled fields and blank fields are skipped. For example, with convergence unchecked,
        ' an unusable tolerance text does not block OK.
        For Each l_Field In {ExcelTextName}.Concat(ValueFields)
            If l_Field.Enabled AndAlso l_Field.Text.Trim() <> "" AndAlso Not l_Field.Manager.ValidateInteractive() Then Return False
        Next
        ' Either limit on its own is enough. When both are blank and capability metrics are on,
        ' the error points at the LSL field.
        If PalTLPCheckSixSigma.Checked AndAlso ExcelTextLSL.Text.Trim() = "" AndAlso ExcelTextUSL.Text.Trim() = "" Then
            m_Context.DisplayFormError(Me, Localizer.Message("SpecificationLimitRequired"), ExcelTextLSL)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult None keeps the dialog open after a failed check. The base handler runs
        ' first.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub UpdateDialog()
        ' Tolerance and confidence, with their labels, follow the convergence checkbox. The
        ' specification fields below follow the six sigma checkbox.
        For Each l_Control As Control In {PalTLPLabelTolerance, ExcelTextTolerance, PalTLPLabelConfidence, ExcelTextConfidence}
            l_Control.Enabled = PalTLPCheckConvergence.Checked
        Next
        For Each l_Control As Control In {PalTLPLabelLSL, ExcelTextLSL, PalTLPLabelUSL, ExcelTextUSL, PalTLPLabelTarget, ExcelTextTarget}
            l_Control.Enabled = PalTLPCheckSixSigma.Checked
        Next
    End Sub

    Private Sub Check_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckConvergence.CheckedChanged, PalTLPCheckSixSigma.CheckedChanged
        UpdateDialog()
    End Sub

    Private Sub ExcelTextName_TextChanged(sender As Object, e As EventArgs) Handles ExcelTextName.TextChanged
        ' m_Loading keeps programmatic writes out of this check. Once the automatic name is
        ' forgotten, Read no longer treats matching text as "no name", and the owner is told
        ' through AutomaticNameRemoved.
        If Not m_Loading AndAlso OutputNameText.AutomaticNameErased(ExcelTextName, m_AutomaticName) Then
            m_AutomaticName = Nothing
            RaiseEvent AutomaticNameRemoved()
        End If
    End Sub

    Private Sub ExcelText_Click(sender As Object, e As EventArgs) Handles ExcelTextName.Click, ExcelTextUnits.Click, ExcelTextTolerance.Click,
                                                                          ExcelTextConfidence.Click, ExcelTextLSL.Click, ExcelTextUSL.Click, ExcelTextTarget.Click
        ' Every field click opens the range selector on that field's own manager.
        Dim l_Edit = DirectCast(sender, ExcelTextEdit)
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, l_Edit.Manager, m_Context.CommonString(CommonString.RangeSelectorDialogTitle)))
    End Sub

    Private Sub DXButtonRemove_Click(sender As Object, e As EventArgs) Handles DXButtonRemove.Click
        RaiseEvent RemoveOutput()
    End Sub

    Private Sub DXButtonSimple_Click(sender As Object, e As EventArgs) Handles DXButtonSimple.Click
        ' Switching to the simple dialog happens only when the entries pass ValidateDialog.
        If ValidateDialog() Then RaiseEvent ShowSimpleDialog()
    End Sub

End Class
