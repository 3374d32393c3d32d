' Lets the user choose how risk functions are swapped out: which static value replaces them (with
' a percentile when Percentile is picked), and whether thumbnails, colored cells, a summary report
' and saved simulation data are included. The caller loads a FunctionSwapOutSettings through
' SetDialogState before showing the dialog and reads it back through GetDialogState afterwards.
' Both methods copy the nested sub-settings through three private objects held by the dialog. The
' options buttons and the defaults menu do no work here; they only raise argument-less events for
' a listener. Validate gates both OK and Set as Defaults on the percentile entry.
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Controls

Public Class FunctionSwapOutDialog
    Inherits GalvatorDialog
    Implements IFunctionSwapOutDialog
    ''' <summary>
    ''' Dialog-owned sub-settings objects, built in the constructor and overwritten member by member
    ''' in SetDialogState, then read member by member in GetDialogState.
    ''' </summary>
    Private m_CellFormattingPreferences As CellFormattingPreferences
    Private m_ThumbnailSettings As FunctionSwapThumbnailSettings
    Private m_SummaryReportSettings As FunctionSwapSummaryReportSettings

    ''' <summary>
    ''' These events carry no arguments, so a handler must work through the dialog's interface (for
    ''' example GetDialogState and SetDialogState) to read or change its values.
    ''' </summary>
    Public Event SetAsDefaults() Implements IFunctionSwapOutDialog.SetAsDefaults
    Public Event ResetToDefaults() Implements IFunctionSwapOutDialog.ResetToDefaults

    Public Event DisplayThumbnailSettingsDialog() Implements IFunctionSwapOutDialog.DisplayThumbnailSettingsDialog
    Public Event DisplayColorCellsPreferencesDialog() Implements IFunctionSwapOutDialog.DisplayColorCellsPreferencesDialog
    Public Event DisplayExcelReportDestinationQueryDialog() Implements IFunctionSwapOutDialog.DisplayExcelReportDestinationQueryDialog

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        InitializeComponent()
        ' Context must be set here, before the combo and menu setup below, because that code reads
        ' Context for localized enum text and common strings.
        _Context = p_Context
        m_CellFormattingPreferences = New CellFormattingPreferences(p_Context.Preferences, False)
        m_ThumbnailSettings = New FunctionSwapThumbnailSettings(p_Context, False)
        m_SummaryReportSettings = New FunctionSwapSummaryReportSettings(p_Context, False)

        DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical

        ' GetDialogState casts SelectedIndex straight to StaticValueType, and the percentile
        ' handler compares it to StaticValueType.Percentile, so each item's position must equal
        ' its enum value; reordering these adds breaks that mapping.
        With DXComboSwapWithoutRiskStatic
            .Properties.TextEditStyle = TextEditStyles.DisableTextEditor
            .Properties.Items.Clear()
            .Properties.Items.Add(Galvator.Risk.Main.EnumText.StaticValueType(Context, StaticValueType.CorrectedExpectedValue))
            .Properties.Items.Add(Galvator.Risk.Main.EnumText.StaticValueType(Context, StaticValueType.TrueExpectedValue))
            .Properties.Items.Add(Galvator.Risk.Main.EnumText.StaticValueType(Context, StaticValueType.Mode))
            .Properties.Items.Add(Galvator.Risk.Main.EnumText.StaticValueType(Context, StaticValueType.Percentile))
        End With

        With DXComboSwapWithoutRiskStaticPercentile
            .Properties.Items.Clear()
            .Manager.ConfigureDoubleField(Context, DXLabelRiskStaticPercentile, TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1)
            .Manager.AllowNegativeInfinity = False
            .Manager.AllowPositiveInfinity = False
            ' Fills the percentile drop-down with the standard percentile values, so the user can
            ' pick one or type another that the Manager parses.
            .Manager.AddNumbersToList(True, 0, Utilities.GetDefaultPercentiles())
        End With

        ' The Defaults drop-down button offers Set as Defaults and Reset to Defaults, each wired
        ' to a private handler that raises the matching event.
        Dim DropDownMenu As New DXPopupMenu()

        With DirectCast(DropDownMenu, DXSubMenuItem)
            .Items.Clear()
            .Items.Add(New DXMenuItem(Context.CommonString(Galvator.DT.Core.CommonString.SetAsDefaults), New EventHandler(AddressOf DXMenuItemSetDefaults_Click)))
            .Items.Add(New DXMenuItem(Context.CommonString(Galvator.DT.Core.CommonString.ResetToDefaults), New EventHandler(AddressOf DXMenuItemResetDefaults_Click)))
        End With

        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, DropDownMenu)

        ApplySVGButtonImage(DXButtonSwapColorCellOptions.ImageOptions, SVGButtonImage.GearWheel)
        ApplySVGButtonImage(DXButtonSwapThumbnailOptions.ImageOptions, SVGButtonImage.GearWheel)
        ApplySVGButtonImage(DXButtonSwapSummaryReportOptions.ImageOptions, SVGButtonImage.GearWheel)

        ' Caption, labels, group titles, check boxes and button tooltips all get their text from
        ' the Localizer rather than from the designer.
        Text = Localizer.WindowCaption()

        Localizer.SetControlText(DXLabelPrompt)
        Localizer.SetControlText(PalGroupRiskStaticReplacement)
        Localizer.SetControlText(DXLabelRiskStaticPercentile)
        Localizer.SetControlText(PalGroupOptions)
        Localizer.SetControlText(DXLabelRiskStaticReplacement)
        Localizer.SetControlText(DXCheckSwapIncludesThumbnailGraphs)
        Localizer.SetControlText(DXCheckSwapIncludesColorCells)
        Localizer.SetControlText(DXCheckSwapIncludesSummaryReport)
        Localizer.SetControlText(DXCheckSwapSaveSimulationData)

        Localizer.SetControlTooltip(DXButtonSwapColorCellOptions)
        Localizer.SetControlTooltip(DXButtonSwapThumbnailOptions)
        Localizer.SetControlTooltip(DXButtonSwapSummaryReportOptions)
    End Sub
    ''' <summary>
    ''' Shadows the base Context with the RiskContext type so members such as SimulationResults and
    ''' Preferences can be reached; it is backed by _Context, assigned in the constructor.
    ''' </summary>
    Public Shadows ReadOnly Property Context As RiskContext

    Public Sub SetDialogState(ByVal p_Settings As FunctionSwapOutSettings) Implements IFunctionSwapOutDialog.SetDialogState
        ' Saving simulation data is offered only when results exist and are not from a what-if
        ' analysis.
        Dim HasSimulationResults As Boolean = Context.SimulationResults IsNot Nothing AndAlso Not Context.SimulationResults.IsWhatIfAnalysis

        With p_Settings
            ' Setting SelectedIndex raises SelectedIndexChanged when the index changes, which
            ' enables or disables the percentile label and combo.
            DXComboSwapWithoutRiskStatic.SelectedIndex = .RiskStaticReplacement
            DXComboSwapWithoutRiskStaticPercentile.Manager.WriteDoubleToControl(.RiskStaticReplacementPercentile)

            DXCheckSwapIncludesThumbnailGraphs.Checked = .IncludeThumbnails
            ' The options button state is set here as well as in CheckedChanged, because that
            ' event does not fire when the check value is already equal to the setting.
            DXButtonSwapThumbnailOptions.Enabled = .IncludeThumbnails

            DXCheckSwapIncludesColorCells.Checked = .IncludeColorCells
            DXButtonSwapColorCellOptions.Enabled = .IncludeColorCells

            DXCheckSwapIncludesSummaryReport.Checked = .IncludeSummaryReport
            DXButtonSwapSummaryReportOptions.Enabled = .IncludeSummaryReport

            ' Example: SaveSimulationData True with no usable results gives an unchecked, disabled
            ' box, and GetDialogState then leaves the setting True.
            DXCheckSwapSaveSimulationData.Checked = .SaveSimulationData And HasSimulationResults
            DXCheckSwapSaveSimulationData.Enabled = HasSimulationResults

            ' Dialog-type stuff
            With .CellFormattingPreferences
                ' Enabled is copied in here, but GetDialogState does not copy it back, and
                ' likewise for thumbnail Visible and summary report Enabled.
                m_CellFormattingPreferences.Enabled = .Enabled
                m_CellFormattingPreferences.MaxCount = .MaxCount
                m_CellFormattingPreferences.InputColor = .InputColor
                m_CellFormattingPreferences.OutputColor = .OutputColor
                m_CellFormattingPreferences.StatisticColor = .StatisticColor
                m_CellFormattingPreferences.OptimizerVariableColor = .OptimizerVariableColor
                m_CellFormattingPreferences.Style = .Style
            End With

            ' Thumbnail Settings
            With .ThumbnailSettings
                m_ThumbnailSettings.Visible = .Visible
                m_ThumbnailSettings.FunctionType = .FunctionType
                m_ThumbnailSettings.GraphSize = .GraphSize
                m_ThumbnailSettings.IncludeStatisticsLegend = .IncludeStatisticsLegend
            End With

            ' Summary Report Settings
            With .SummaryReportSettings
                m_SummaryReportSettings.Enabled = .Enabled
                m_SummaryReportSettings.ColorScheme = .ColorScheme
                m_SummaryReportSettings.ReportWhichExcelWorkbook = .ReportWhichExcelWorkbook
            End With
        End With
    End Sub


    ''' <summary>
    ''' Writes the control values into the members of the caller's settings object rather than
    ''' building a new one.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_Settings As FunctionSwapOutSettings) Implements IFunctionSwapOutDialog.GetDialogState
        Dim HasSimulationResults As Boolean = Context.SimulationResults IsNot Nothing AndAlso Not Context.SimulationResults.IsWhatIfAnalysis

        With p_Settings
            .IncludeColorCells = DXCheckSwapIncludesColorCells.Checked
            .IncludeThumbnails = DXCheckSwapIncludesThumbnailGraphs.Checked
            .IncludeSummaryReport = DXCheckSwapIncludesSummaryReport.Checked
            .RiskStaticReplacement = CType(DXComboSwapWithoutRiskStatic.SelectedIndex, StaticValueType)
            ' The percentile is read only when Percentile is chosen; otherwise the settings keep
            ' whatever percentile they already held.
            If .RiskStaticReplacement = StaticValueType.Percentile Then
                .RiskStaticReplacementPercentile = DXComboSwapWithoutRiskStaticPercentile.Manager.ReadDoubleFromControl()
            End If
            If HasSimulationResults Then
                ' If there are no simulation results, leave this alone
                ' (It was forced to be False, so reading it would turn SaveSimulationData off forever when we really should
                ' keep it turned on.)
                .SaveSimulationData = DXCheckSwapSaveSimulationData.Checked
            End If

            ' Dialog-type stuff
            With .CellFormattingPreferences
                .MaxCount = m_CellFormattingPreferences.MaxCount
                .InputColor = m_CellFormattingPreferences.InputColor
                .OutputColor = m_CellFormattingPreferences.OutputColor
                .StatisticColor = m_CellFormattingPreferences.StatisticColor
                .OptimizerVariableColor = m_CellFormattingPreferences.OptimizerVariableColor
                .Style = m_CellFormattingPreferences.Style
            End With

            ' Thumbnail Settings
            With .ThumbnailSettings
                .FunctionType = m_ThumbnailSettings.FunctionType
                .GraphSize = m_ThumbnailSettings.GraphSize
                .IncludeStatisticsLegend = m_ThumbnailSettings.IncludeStatisticsLegend
            End With

            ' Summary Report Settings
            With .SummaryReportSettings
                .ColorScheme = m_SummaryReportSettings.ColorScheme
                .ReportWhichExcelWorkbook = m_SummaryReportSettings.ReportWhichExcelWorkbook
            End With
        End With
    End Sub

    ''' <summary>
    ''' The check is skipped while the percentile combo is hidden, so any other choice, or a hidden
    ''' combo, always returns True.
    ''' </summary>
    Private Function Validate() As Boolean
        Dim Result As Boolean

        ' Returns False when Percentile is chosen and the percentile text fails the Manager's
        ' interactive check. OK and Set as Defaults both depend on this.
        If DXComboSwapWithoutRiskStaticPercentile.Visible AndAlso DXComboSwapWithoutRiskStatic.SelectedIndex = StaticValueType.Percentile AndAlso Not DXComboSwapWithoutRiskStaticPercentile.Manager.ValidateInteractive("") Then
            Result = False
        Else
            Result = True
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Runs the base help handling first, then opens this dialog's own help topic.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.FunctionSwapOutDialog)
    End Sub

    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' A result of None keeps the dialog open after a failed validation, so the user can
        ' correct the percentile.
        DialogResult = If(Validate(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>
    ''' Defaults are stored only from valid entries; Reset below raises its event without calling
    ''' Validate.
    ''' </summary>
    Private Sub DXMenuItemSetDefaults_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Validate() Then
            RaiseEvent SetAsDefaults()
        End If
    End Sub
    Private Sub DXMenuItemResetDefaults_Click(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ResetToDefaults()
    End Sub

    ''' <summary>
    ''' The percentile label and combo are enabled only while the selected static value is
    ''' Percentile; any other index disables both.
    ''' </summary>
    Private Sub DXComboSwapWithoutRiskStatic_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXComboSwapWithoutRiskStatic.SelectedIndexChanged
        Dim Enable As Boolean = DirectCast(sender, DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = StaticValueType.Percentile

        With DXLabelRiskStaticPercentile
            .Enabled = Enable
        End With

        With DXComboSwapWithoutRiskStaticPercentile
            .Enabled = Enable
        End With
    End Sub

    ''' <summary>
    ''' Each options button is enabled only while its matching include check box is checked, so its
    ''' settings dialog cannot be opened for an excluded item.
    ''' </summary>
    Private Sub DXCheckSwapIncludesColorCells_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXCheckSwapIncludesColorCells.CheckedChanged
        Dim DXCheckSwapIncludeColorCells As DevExpress.XtraEditors.CheckEdit = DirectCast(sender, DevExpress.XtraEditors.CheckEdit)
        DXButtonSwapColorCellOptions.Enabled = DXCheckSwapIncludeColorCells.Checked
    End Sub

    Private Sub DXCheckSwapIncludesThumbnailGraphs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXCheckSwapIncludesThumbnailGraphs.CheckedChanged
        Dim DXCheckSwapIncludeThumbnailGraphs As DevExpress.XtraEditors.CheckEdit = DirectCast(sender, DevExpress.XtraEditors.CheckEdit)
        DXButtonSwapThumbnailOptions.Enabled = DXCheckSwapIncludeThumbnailGraphs.Checked
    End Sub

    Private Sub DXCheckSwapIncludesSummaryReport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXCheckSwapIncludesSummaryReport.CheckedChanged
        Dim DXCheckSwapIncludesSummaryReport As DevExpress.XtraEditors.CheckEdit = DirectCast(sender, DevExpress.XtraEditors.CheckEdit)
        DXButtonSwapSummaryReportOptions.Enabled = DXCheckSwapIncludesSummaryReport.Checked
    End Sub

    ''' <summary>
    ''' Each options button only raises an event; the listener opens the related settings dialog.
    ''' </summary>
    Private Sub DXButtonSwapThumbnailOptions_Click(sender As Object, e As EventArgs) Handles DXButtonSwapThumbnailOptions.Click
        RaiseEvent DisplayThumbnailSettingsDialog()
    End Sub

    Private Sub DXButtonSwapColorCellOptions_Click(sender As Object, e As EventArgs) Handles DXButtonSwapColorCellOptions.Click
        RaiseEvent DisplayColorCellsPreferencesDialog()
    End Sub

    Private Sub DXButtonSwapSummaryReportOptions_Click(sender As Object, e As EventArgs) Handles DXButtonSwapSummaryReportOptions.Click
        RaiseEvent DisplayExcelReportDestinationQueryDialog()
    End Sub

    ''' <summary>
    ''' Resizes once after showing, when the layout, including the vertically auto-sized prompt
    ''' label, can be measured.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        ' Example: preferred panel height 420 with an actual height of 380 grows the form by 40; a
        ' negative difference shrinks it.
        Dim HeightAdjust As Integer = DXPanelMain.PreferredSize.Height - DXPanelMain.Height
        Height += HeightAdjust
    End Sub
End Class
