Imports System.ComponentModel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Main.AdvSensitivityAnalysisSetup
Imports Galvator.Risk.MainUI
Imports AdvReport = Galvator.Risk.Main.AdvSensitivityAnalysisSetup.ReportType

''' <summary>
''' An advanced sensitivity analysis: the cell whose statistic is tracked, the groups of inputs stepped one at a
''' time (each input can be left out), and the reports made. OK runs the analysis; Save and Exit keeps the setup.
''' </summary>
Public Class AdvancedSensitivityAnalysisDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IAdvancedSensitivityAnalysisDialog

    ''' <summary>One input of one group: a grid row.</summary>
    Friend Class InputRow
        ''' <summary>
        ''' All rows of one group share this reference. FocusedGroup uses it, so Edit and Delete act
        ''' on the whole group.
        ''' </summary>
        Friend ReadOnly Group As InputGroup
        Friend ReadOnly Input As AnalysisInput
        Public Sub New(p_Group As InputGroup, p_Input As AnalysisInput)
            Group = p_Group
            Input = p_Input
        End Sub
        ''' <summary>
        ''' Every row of a group shows the same location, that of its group.
        ''' </summary>
        Public ReadOnly Property Location As String
            Get
                Return Group.LocationDisplayString(True)
            End Get
        End Property
        Public Property Name As String
            Get
                ' A blank or whitespace alternate name shows the resolved default name.
                Return If(String.IsNullOrWhiteSpace(Input.AlternateName), Input.ResolvedDefaultName, Input.AlternateName)
            End Get
            Set(value As String)
                ' Typing the default name clears the alternate name, so the input follows its
                ' default again. For example, with default Price, typing Price stores Nothing,
                ' while typing "" stores "" and the getter still shows Price.
                Input.AlternateName = If(value = Input.ResolvedDefaultName, Nothing, value)
            End Set
        End Property
        ''' <summary>
        ''' Writes straight to the input, which belongs to a group in m_Groups. The grid's edits
        ''' therefore reach the setup through TryReadDialog.
        ''' </summary>
        Public Property Enabled As Boolean
            Get
                Return Input.Enabled
            End Get
            Set(value As Boolean)
                Input.Enabled = value
            End Set
        End Property
        Public ReadOnly Property BaseValue As String
            Get
                ' The group's base value wins unless it is NaN, and the input's resolved value is
                ' used only then. NaN in both gives a blank cell, and a value such as 12.5 shows
                ' as "12.5".
                Dim l_Value = If(Double.IsNaN(Group.BaseValue), Input.ResolvedBaseValue, Group.BaseValue)
                Return If(Double.IsNaN(l_Value), "", l_Value.ToString("G"))
            End Get
        End Property
    End Class

    ' The statistics the setup accepts for the tracked cell.
    Private Shared ReadOnly s_Statistics As DistributionStatistic() = {DistributionStatistic.Mean, DistributionStatistic.Median, DistributionStatistic.Mode,
        DistributionStatistic.Minimum, DistributionStatistic.Maximum, DistributionStatistic.StdDeviation, DistributionStatistic.Variance,
        DistributionStatistic.Skewness, DistributionStatistic.Kurtosis, DistributionStatistic.Percentile}
    ''' <summary>
    ''' Report i goes with checkbox PalTLPCheckReports(i). The values are flags that TryReadDialog
    ''' ORs into IncludedReports.
    ''' </summary>
    Friend Shared ReadOnly Reports As AdvReport() = {AdvReport.SummaryReport, AdvReport.BoxWhiskerPlot, AdvReport.InputGraphs, AdvReport.QuickReport,
        AdvReport.PercentilesGraph, AdvReport.PercentChangeGraph, AdvReport.Tornado, AdvReport.InputsRank}
    ''' <summary>
    ''' The order of the combo items, so combo index i is s_Destinations(i).
    ''' </summary>
    Private Shared ReadOnly s_Destinations As ReportExcelWorkbookType() = {ReportExcelWorkbookType.NewWorkbook, ReportExcelWorkbookType.ActiveWorkbook}

    Private m_Context As RiskContext
    ''' <summary>
    ''' The working list of groups. Edits to the list itself reach the setup only through
    ''' TryReadDialog.
    ''' </summary>
    Private m_Groups As New List(Of InputGroup)
    ''' <summary>
    ''' Bound to the grid and rebuilt from m_Groups by RefreshInputs.
    ''' </summary>
    Private ReadOnly m_Rows As New BindingList(Of InputRow)()
    ''' <summary>
    ''' Set only when CloseFor passes validation, so ActionToPerform tells which button closed the
    ''' dialog with OK.
    ''' </summary>
    Private m_Action As IAdvancedSensitivityAnalysisDialog.Action

    Public Event AddInputGroup(ByRef p_InputGroup As InputGroup) Implements IAdvancedSensitivityAnalysisDialog.AddInputGroup
    Public Event EditInputGroup(ByRef p_InputGroup As InputGroup) Implements IAdvancedSensitivityAnalysisDialog.EditInputGroup
    Public Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Implements IAdvancedSensitivityAnalysisDialog.DisplayExcelRangeSelector
    Public Event UpdateCallout(p_CellToMonitor As Microsoft.Office.Interop.Excel.Range) Implements IAdvancedSensitivityAnalysisDialog.UpdateCallout
    Public Event RequestedBaseValues(p_Groups As IEnumerable(Of InputGroup)) Implements IAdvancedSensitivityAnalysisDialog.RequestedBaseValues

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        ExcelTextCellToMonitor.Manager().ConfigureForExcelRangeSupport(p_Context, PalTLPLabelCellToMonitor, True, False)
        For Each l_Statistic In s_Statistics
            DXComboStatistic.Properties.Items.Add(p_Context.EnumString(l_Statistic))
        Next
        ' Captions are set by index, keeping each checkbox paired with its report.
        For l_Index = 0 To Reports.Length - 1
            PalTLPCheckReports(l_Index).Properties.Caption = p_Context.EnumString(Reports(l_Index))
        Next
        For Each l_Destination In s_Destinations
            DXComboDestination.Properties.Items.Add(p_Context.EnumString(l_Destination))
        Next
        ' The column field names must match InputRow's property names. Only Name and Enabled are
        ' editable, the two properties with setters.
        For Each l_Field In {"Location", "Name", "Enabled", "BaseValue"}
            Dim l_Column = DXGridViewInputs.Columns.AddVisible(l_Field, l_Field)
            l_Column.OptionsColumn.AllowEdit = (l_Field = "Name" OrElse l_Field = "Enabled")
        Next
        DXGridInputs.DataSource = m_Rows
    End Sub

    Public ReadOnly Property ActionToPerform As IAdvancedSensitivityAnalysisDialog.Action Implements IAdvancedSensitivityAnalysisDialog.ActionToPerform
        Get
            Return m_Action
        End Get
    End Property

    ''' <summary>The dialog works on copies of the groups, so the setup changes only through GetDialogState.</summary>
    Public Sub SetDialogState(p_Settings As AdvSensitivityAnalysisSetup) Implements IAdvancedSensitivityAnalysisDialog.SetDialogState
        With p_Settings
            ExcelTextCellToMonitor.Manager().WriteRangeToControl(.CellToMonitor)
            ' A statistic missing from the list shows as the first one, Mean.
            DXComboStatistic.SelectedIndex = Math.Max(0, Array.IndexOf(s_Statistics, .TrackingStatistic))
            ' The setup stores a fraction, and the field shows it as a percentage: 0.95 is shown
            ' as 95%.
            PalTextPercentile.Text = (.TrackingStatisticPercentile * 100).ToString("G") & "%"
            PalTLPCheckSimtables.Checked = .IncludeSimtables
            For l_Index = 0 To Reports.Length - 1
                ' A bitwise test: the box is checked when that report's flag is set.
                PalTLPCheckReports(l_Index).Checked = (.IncludedReports And Reports(l_Index)) <> 0
            Next
            DXComboDestination.SelectedIndex = Math.Max(0, Array.IndexOf(s_Destinations, .ReportDestination))
            ' Only groups with both Ranges and VariationValues are copied. A group missing either
            ' stays the caller's own instance.
            m_Groups = .Inputs.Select(Function(g) If(g.Ranges Is Nothing OrElse g.VariationValues Is Nothing, g, New InputGroup(g))).ToList()
        End With
        RefreshInputs()
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(ByRef p_Settings As AdvSensitivityAnalysisSetup) Implements IAdvancedSensitivityAnalysisDialog.GetDialogState
        ' Commits a grid cell still being edited, so a typed name or a toggled box reaches its row
        ' before reading.
        DXGridViewInputs.CloseEditor()
        Dim l_Message As String = Nothing
        ' Reading fails only on a non-numeric percentile, and it fails with an exception.
        ' ValidateDialog runs the same read first.
        If Not TryReadDialog(p_Settings, l_Message) Then Throw New InvalidOperationException(l_Message)
    End Sub

    ''' <summary>
    ''' The entries must make a setup the analysis accepts (the setup's own checks); running it also needs an
    ''' enabled input.
    ''' </summary>
    Friend Function ValidateDialog(p_Action As IAdvancedSensitivityAnalysisDialog.Action) As Boolean
        DXGridViewInputs.CloseEditor()
        ' Reads into a throwaway setup, so checking never changes the caller's setup.
        Dim l_Setup As New AdvSensitivityAnalysisSetup(m_Context)
        Dim l_Message As String = Nothing
        If TryReadDialog(l_Setup, l_Message) Then
            Try
                ' Validate reports a problem by throwing, and its message is shown below.
                l_Setup.Validate()
                ' Save and Exit accepts a setup with every input disabled; running the analysis
                ' does not.
                If p_Action = IAdvancedSensitivityAnalysisDialog.Action.PerformAnalysis AndAlso l_Setup.NumInputsEnabled() = 0 Then
                    l_Message = "Enable at least one input to analyze."
                Else
                    Return True
                End If
            Catch ex As Exception
                l_Message = ex.Message
            End Try
        End If
        ' Any failure from reading, validation or the enabled-input check is shown here, and the
        ' dialog stays open.
        m_Context.DisplayFormError(Me, l_Message)
        Return False
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        CloseFor(IAdvancedSensitivityAnalysisDialog.Action.PerformAnalysis)
    End Sub

    Private Sub DXButtonSaveAndExit_Click(sender As Object, e As EventArgs) Handles DXButtonSaveAndExit.Click
        CloseFor(IAdvancedSensitivityAnalysisDialog.Action.SaveAndExit)
    End Sub

    ''' <summary>
    ''' OK and Save and Exit both close with DialogResult.OK. m_Action tells them apart, and
    ''' DialogResult None keeps the dialog open.
    ''' </summary>
    Private Sub CloseFor(p_Action As IAdvancedSensitivityAnalysisDialog.Action)
        If ValidateDialog(p_Action) Then
            m_Action = p_Action
            DialogResult = DialogResult.OK
        Else
            DialogResult = DialogResult.None
        End If
    End Sub

    Private Function TryReadDialog(p_Settings As AdvSensitivityAnalysisSetup, ByRef p_Message As String) As Boolean
        Dim l_Statistic = s_Statistics(Math.Max(0, DXComboStatistic.SelectedIndex))
        ' When the statistic is not Percentile, the field's text is ignored and 0.5 is stored.
        Dim l_Percentile As Double = 0.5
        If l_Statistic = DistributionStatistic.Percentile AndAlso Not TryReadNumber(PalTextPercentile.Text, l_Percentile) Then
            p_Message = "The percentile must be a number."
            Return False
        End If
        With p_Settings
            .CellToMonitor = ExcelTextCellToMonitor.Manager().ReadRangeFromControl()
            .TrackingStatistic = l_Statistic
            .TrackingStatisticPercentile = l_Percentile
            .IncludeSimtables = PalTLPCheckSimtables.Checked
            ' Starts from NoReports and ORs in the flag of each checked box.
            .IncludedReports = AdvReport.NoReports
            For l_Index = 0 To Reports.Length - 1
                If PalTLPCheckReports(l_Index).Checked Then .IncludedReports = .IncludedReports Or Reports(l_Index)
            Next
            .ReportDestination = s_Destinations(Math.Max(0, DXComboDestination.SelectedIndex))
            ' ToList gives the setup a list of its own, holding the same group objects.
            .Inputs = m_Groups.ToList()
        End With
        Return True
    End Function

    ''' <summary>Lists the inputs of every group, after asking the controller for the base values still unknown.</summary>
    Private Sub RefreshInputs()
        ' The handler fills in base values before the rows are built. InputRow.BaseValue treats
        ' NaN as unknown.
        RaiseEvent RequestedBaseValues(m_Groups)
        m_Rows.Clear()
        For Each l_Group In m_Groups
            For Each l_Input In l_Group.SingleInputs
                m_Rows.Add(New InputRow(l_Group, l_Input))
            Next
        Next
        DXGridViewInputs.RefreshData()
    End Sub

    Private Function FocusedGroup() As InputGroup
        ' Nothing when no row is focused, which makes Edit and Delete do nothing.
        Return TryCast(DXGridViewInputs.GetFocusedRow(), InputRow)?.Group
    End Function

    Private Sub DXButtonAdd_Click(sender As Object, e As EventArgs) Handles DXButtonAdd.Click
        Dim l_Group As InputGroup = Nothing
        ' The handler returns the new group through the ByRef argument. Nothing means the add was
        ' cancelled.
        RaiseEvent AddInputGroup(l_Group)
        If l_Group Is Nothing Then Return
        m_Groups.Add(l_Group)
        RefreshInputs()
        UpdateDialog()
    End Sub

    ''' <summary>The group is edited on a copy: a cancelled edit (the copy comes back as Nothing) keeps the group.</summary>
    Private Sub DXButtonEdit_Click(sender As Object, e As EventArgs) Handles DXButtonEdit.Click
        Dim l_Group = FocusedGroup()
        If l_Group Is Nothing Then Return
        Dim l_Copy As New InputGroup(l_Group)
        RaiseEvent EditInputGroup(l_Copy)
        If l_Copy Is Nothing Then Return
        ' The copy takes the original's place, keeping the order of the groups. The count is
        ' unchanged, so UpdateDialog is not needed.
        m_Groups(m_Groups.IndexOf(l_Group)) = l_Copy
        RefreshInputs()
    End Sub

    Private Sub DXButtonDelete_Click(sender As Object, e As EventArgs) Handles DXButtonDelete.Click
        Dim l_Group = FocusedGroup()
        If l_Group Is Nothing Then Return
        ' Deletes every input of the focused group, not just the focused row.
        m_Groups.Remove(l_Group)
        RefreshInputs()
        UpdateDialog()
    End Sub

    Private Sub ExcelTextCellToMonitor_Click(sender As Object, e As EventArgs) Handles ExcelTextCellToMonitor.Click
        ' The dialog's own title is used as the selector's title.
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, ExcelTextCellToMonitor.Manager(), Text))
    End Sub

    ''' <summary>The callout follows the cell to monitor as it is typed or picked.</summary>
    Private Sub ExcelTextCellToMonitor_TextChanged(sender As Object, e As EventArgs) Handles ExcelTextCellToMonitor.TextChanged
        Dim l_Cell As Microsoft.Office.Interop.Excel.Range = Nothing
        Try
            ' Text that is not a range yet leaves l_Cell as Nothing, and the callout is updated
            ' with that.
            l_Cell = ExcelTextCellToMonitor.Manager().ReadRangeFromControl()
        Catch ex As Exception
        End Try
        RaiseEvent UpdateCallout(l_Cell)
    End Sub

    Private Sub UpdateDialog()
        ' The percentile field is enabled only for the Percentile statistic. Edit and Delete need
        ' at least one group.
        PalTextPercentile.Enabled = (s_Statistics(Math.Max(0, DXComboStatistic.SelectedIndex)) = DistributionStatistic.Percentile)
        DXButtonEdit.Enabled = m_Groups.Count > 0
        DXButtonDelete.Enabled = m_Groups.Count > 0
    End Sub

    Private Sub DXComboStatistic_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboStatistic.SelectedIndexChanged
        UpdateDialog()
    End Sub

End Class
