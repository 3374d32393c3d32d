Imports System.ComponentModel
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' The output ranges that define the scenarios of a scenario analysis (one grid row each, as percentiles or as
''' actual values) and how the analysis shows its inputs.
''' </summary>
Public Class ScenarioSettingsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IScenarioSettingsDialog

    ''' <summary>One scenario as the grid shows and edits it; the bounds are text as typed ("75%", "1200", empty for open).</summary>
    Friend Class ScenarioRow
        ''' <summary>
        ''' SetDialogState fills ScenarioName as "Scenario #n", counting from 1. It is never parsed.
        ''' ValidateDialog uses it to name the bad row in its message, and GetDialogState puts it in
        ''' the exception it throws.
        ''' </summary>
        Public Property ScenarioName As String
        ''' <summary>
        ''' ScenarioValueType holds one of the two VALUE_TYPE strings. TryReadScenario treats any
        ''' other text, including Nothing, as a percentile.
        ''' </summary>
        Public Property ScenarioValueType As String
        Public Property ScenarioMin As String
        Public Property ScenarioMax As String
    End Class

    ''' <summary>
    ''' These strings are both the items of the value-type combo and the values TryReadScenario
    ''' compares against. Changing one changes how existing rows are read.
    ''' </summary>
    Friend Const VALUE_TYPE_PERCENTILE As String = "Percentile"
    Friend Const VALUE_TYPE_ACTUAL As String = "Actual Value"

    Private m_Context As RiskContext
    Private ReadOnly m_Configuration As New ScenarioSettingsDialogConfiguration()
    ''' <summary>
    ''' m_Rows becomes the grid's data source in ApplyCustomizationsToGridView. SetDialogState
    ''' clears and refills this same list rather than replacing it, so the binding stays in place.
    ''' </summary>
    Private ReadOnly m_Rows As New BindingList(Of ScenarioRow)()
    ''' <summary>
    ''' The constructor adds one combo item per element in this order, so combo index i stands for
    ''' s_DisplayModes(i) in both SetDialogState and GetDialogState.
    ''' </summary>
    Private Shared ReadOnly s_DisplayModes As ScenarioDisplayMode() = CType([Enum].GetValues(GetType(ScenarioDisplayMode)), ScenarioDisplayMode())

    Public Event SetAsDefaults() Implements IScenarioSettingsDialog.SetAsDefaults
    Public Event ResetToDefaults() Implements IScenarioSettingsDialog.ResetToDefaults

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_DisplayMode As IScenarioSettingsDialog.DisplayMode)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        For Each l_Mode In s_DisplayModes
            DXComboDisplayMode.Properties.Items.Add(p_Context.EnumString(l_Mode))
        Next
        DXRepositoryValueType.Items.AddRange({VALUE_TYPE_PERCENTILE, VALUE_TYPE_ACTUAL})
        Dim l_Menu As New DXPopupMenu()
        ' Set as Defaults is raised only when every row reads as a scenario. Reset to Defaults
        ' needs no check, because it discards the entries.
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.SetAsDefaults), Sub() If ValidateDialog() Then RaiseEvent SetAsDefaults()))
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.ResetToDefaults), Sub() RaiseEvent ResetToDefaults()))
        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, l_Menu)
        ' The preferences dialog edits the defaults themselves.
        DXDropDownButtonDefaults.Visible = (p_DisplayMode <> IScenarioSettingsDialog.DisplayMode.PreferencesDialog)
    End Sub

    Public ReadOnly Property DialogConfiguration As ScenarioSettingsDialogConfiguration Implements IScenarioSettingsDialog.DialogConfiguration
        Get
            Return m_Configuration
        End Get
    End Property

    Public Sub SetDialogState(p_Settings As ScenarioSettings) Implements IScenarioSettingsDialog.SetDialogState
        ' The columns are built lazily and only once: while the grid has none and
        ' DialogConfiguration.Fields is set. Fields must therefore be filled before SetDialogState
        ' is called for the grid to get its columns.
        If DXGridViewScenarios.Columns.Count = 0 AndAlso m_Configuration.Fields IsNot Nothing Then ApplyCustomizationsToGridView()
        ' A display mode missing from s_DisplayModes gives -1, which leaves the combo empty.
        ' GetDialogState then falls back to the first mode.
        DXComboDisplayMode.SelectedIndex = Array.IndexOf(s_DisplayModes, p_Settings.DisplayMode)
        m_Rows.Clear()
        For l_Index = 0 To p_Settings.Scenarios.Count - 1
            Dim l_Scenario = p_Settings.Scenarios(l_Index)
            ' For example, a percentile scenario from 0.25 to 0.75 becomes "25%" and "75%". An
            ' actual-value scenario with an upper bound of plus infinity shows an empty Max.
            m_Rows.Add(New ScenarioRow With {.ScenarioName = String.Format("Scenario #{0}", l_Index + 1),
                                             .ScenarioValueType = If(l_Scenario.IsPercentile, VALUE_TYPE_PERCENTILE, VALUE_TYPE_ACTUAL),
                                             .ScenarioMin = BoundToText(l_Scenario.LowerBound, l_Scenario.IsPercentile),
                                             .ScenarioMax = BoundToText(l_Scenario.UpperBound, l_Scenario.IsPercentile)})
        Next
        DXGridViewScenarios.RefreshData()
    End Sub

    Public Sub GetDialogState(ByRef p_Settings As ScenarioSettings) Implements IScenarioSettingsDialog.GetDialogState
        ' Closing the editor commits the cell being typed into, so its text reaches m_Rows before
        ' the rows are read.
        DXGridViewScenarios.CloseEditor()
        ' Math.Max maps "no selection" (-1) to the first display mode instead of indexing out of
        ' range.
        p_Settings.DisplayMode = s_DisplayModes(Math.Max(0, DXComboDisplayMode.SelectedIndex))
        Dim l_Scenarios As New List(Of ScenarioDefinition)
        For Each l_Row In m_Rows
            Dim l_Scenario As ScenarioDefinition = Nothing
            ' GetDialogState throws on the first row that does not read, so ValidateDialog must
            ' have passed first. DisplayMode has already been written by then, but Scenarios has
            ' not.
            If Not TryReadScenario(l_Row, l_Scenario, Nothing) Then Throw New InvalidOperationException(l_Row.ScenarioName)
            l_Scenarios.Add(l_Scenario)
        Next
        ' Scenarios is replaced as a whole list, in grid row order.
        p_Settings.Scenarios = l_Scenarios
    End Sub

    ''' <summary>Every row must read as a scenario; the first one that does not is named to the user.</summary>
    Friend Function ValidateDialog() As Boolean
        DXGridViewScenarios.CloseEditor()
        For Each l_Row In m_Rows
            Dim l_Message As String = Nothing
            If Not TryReadScenario(l_Row, Nothing, l_Message) Then
                ' The check stops at the first bad row. For example, it shows "Scenario #2: The
                ' minimum must be less than the maximum."
                Context.DisplayFormError(Me, l_Row.ScenarioName & ": " & l_Message)
                Return False
            End If
        Next
        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' Setting DialogResult to None keeps the dialog open when a row fails validation.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>
    ''' Reads a row: percentiles lie from 0% to 100% (an empty bound is 0% or 100%); actual values are numbers
    ''' (an empty bound is open: minus or plus infinity). The minimum must lie below the maximum.
    ''' </summary>
    Private Shared Function TryReadScenario(p_Row As ScenarioRow, ByRef p_Scenario As ScenarioDefinition, ByRef p_Message As String) As Boolean
        ' Only the exact VALUE_TYPE_ACTUAL text makes a row actual-valued; every other value type
        ' counts as a percentile.
        Dim l_IsPercentile = (p_Row.ScenarioValueType <> VALUE_TYPE_ACTUAL)
        Dim l_Min, l_Max As Double
        ' An empty bound takes the default for its kind: a percentile minimum is 0 and its maximum
        ' 1, while an actual minimum is minus infinity and its maximum plus infinity. OrElse skips
        ' reading the maximum when the minimum already failed.
        If Not TryTextToBound(p_Row.ScenarioMin, l_IsPercentile, If(l_IsPercentile, 0.0, Double.NegativeInfinity), l_Min) OrElse
           Not TryTextToBound(p_Row.ScenarioMax, l_IsPercentile, If(l_IsPercentile, 1.0, Double.PositiveInfinity), l_Max) Then
            p_Message = "The minimum and maximum must be numbers."
            Return False
        End If
        ' Percentile bounds are compared here as fractions, so a value outside 0 to 1, such as
        ' "120%" if it reads as 1.2, is refused.
        If l_IsPercentile AndAlso (l_Min < 0 OrElse l_Max > 1) Then
            p_Message = "Percentiles must lie between 0% and 100%."
            Return False
        End If
        ' The minimum must be strictly below the maximum, so equal bounds fail, as do NaN bounds.
        ' Two empty actual bounds (minus infinity < plus infinity) pass, as do two empty
        ' percentile bounds (0 < 1).
        If Not l_Min < l_Max Then
            p_Message = "The minimum must be less than the maximum."
            Return False
        End If
        p_Scenario = New ScenarioDefinition(l_IsPercentile, l_Min, l_Max)
        Return True
    End Function

    Private Shared Function BoundToText(p_Value As Double, p_IsPercentile As Boolean) As String
        ' Infinite bounds show as empty text, which TryTextToBound reads back as infinite, so an
        ' open actual-value bound round-trips. A percentile bound of 0 shows as "0%", not as
        ' empty.
        If Double.IsInfinity(p_Value) Then Return ""
        ' The "G" format follows the current culture. For example, the percentile 0.25 shows as
        ' "25%" and the actual value 1200 as "1200".
        Return If(p_IsPercentile, (p_Value * 100).ToString("G") & "%", p_Value.ToString("G"))
    End Function

    ''' <summary>Percentiles may be typed with "%" (75%) or as fractions (0.75); actual values take no "%".</summary>
    Private Shared Function TryTextToBound(p_Text As String, p_IsPercentile As Boolean, p_Empty As Double, ByRef p_Value As Double) As Boolean
        ' Nothing or whitespace-only text counts as empty and yields the caller's default.
        If If(p_Text, "").Trim() = "" Then
            p_Value = p_Empty
            Return True
        End If
        ' A "%" in an actual value is refused outright. Every other text is left to TryReadNumber,
        ' whose result decides both success and the value.
        Return (p_IsPercentile OrElse Not p_Text.Contains("%")) AndAlso TryReadNumber(p_Text, p_Value)
    End Function

    ''' <summary>One column per configured field, bound to the scenario rows; the value type is picked from a list.</summary>
    Private Sub ApplyCustomizationsToGridView()
        With DXGridViewScenarios
            ' The shared grid defaults are applied before the columns are built, so the per-field
            ' columns added below come after them.
            MainUI.Utilities.ApplyGridViewDefaults(m_Context, DXGridViewScenarios, True)
            .GridControl.ForceInitialize()
            ' Any columns the grid created itself are removed, so the grid shows only the
            ' configured fields.
            .Columns.Clear()
            For Each l_Field As RiskFieldInfo In m_Configuration.Fields
                Dim l_Column = DXGridUtil.AddUnboundGridColumn(DXGridViewScenarios, l_Field, True)
                ' The Bound type makes each column read the ScenarioRow property named by its
                ' FieldName instead of unbound data.
                l_Column.UnboundType = DevExpress.Data.UnboundColumnType.Bound
                ' Only the value-type column gets the two-item combo editor; the other cells are
                ' edited as plain text.
                If l_Column.FieldName = "ScenarioValueType" Then l_Column.ColumnEdit = DXRepositoryValueType
            Next
            ' The data source is set after the columns exist, and it is the same list that
            ' SetDialogState later refills.
            .GridControl.DataSource = m_Rows
        End With
    End Sub

End Class
