Imports DevExpress.Utils.Menu
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' How input sensitivities are calculated and drawn (tornado and spider graphs, sensitivity reports
''' and the graph preferences). The display mode hides the options that do not concern the caller.
''' </summary>
Public Class SensitivitySettingsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements ISensitivitySettingsDialog

    Private m_Context As RiskContext
    Private m_DisplayMode As ISensitivitySettingsDialog.DisplayMode
    ''' <summary>
    ''' m_ShowTornadoBars and m_ShowSpiderLines are fixed by the display mode in the constructor.
    ''' GetDialogState and ValidateDialog touch the matching limit only while it is shown.
    ''' </summary>
    Private m_ShowTornadoBars, m_ShowSpiderLines As Boolean
    ''' <summary>
    ''' Combo item i stands for s_Methods(i), since the constructor adds items in this array order.
    ''' </summary>
    Private Shared ReadOnly s_Methods As SensitivityTornadoFormat() = CType([Enum].GetValues(GetType(SensitivityTornadoFormat)), SensitivityTornadoFormat())
    ''' <summary>
    ''' Only these three statistics are offered. SetDialogState shows any other statistic as the
    ''' first one, Mean, through Math.Max.
    ''' </summary>
    Private Shared ReadOnly s_Statistics As DistributionStatistic() = {DistributionStatistic.Mean, DistributionStatistic.Mode, DistributionStatistic.SelectedPercentile}

    ''' <summary>
    ''' These events are raised only from the Set as Defaults and Reset to Defaults menu items built
    ''' in the constructor.
    ''' </summary>
    Private Event SetAsDefaults As ISensitivitySettingsDialog.SetAsDefaultsEventHandler Implements ISensitivitySettingsDialog.SetAsDefaults
    Private Event ResetToDefaults As ISensitivitySettingsDialog.ResetToDefaultsEventHandler Implements ISensitivitySettingsDialog.ResetToDefaults

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_DisplayMode As ISensitivitySettingsDialog.DisplayMode)
        MyBase.New(p_Context)
        m_Context = p_Context
        m_DisplayMode = p_DisplayMode
        InitializeComponent()
        For Each l_Method In s_Methods
            DXComboMethod.Properties.Items.Add(p_Context.EnumString(l_Method))
        Next
        For Each l_Statistic In s_Statistics
            DXComboStatistic.Properties.Items.Add(p_Context.EnumString(l_Statistic))
        Next
        ' The number of divisions is limited to the range the settings class itself defines.
        PalTextNumDivisions.Manager.ConfigureIntegerField(p_Context, PalTLPLabelNumDivisions, SensitivitySettings.MIN_NUM_DIVISIONS, SensitivitySettings.MAX_NUM_DIVISIONS)
        ' The percentile accepts percent or plain input, with percent as the default reading, and
        ' must lie between 0 and 1.
        PalTextPercentile.Manager.ConfigureDoubleField(p_Context, PalTLPLabelPercentile, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, True, True)
        PalTextMaxTornadoBars.Manager.ConfigureIntegerField(p_Context, PalTLPLabelMaxTornadoBars, 1, SensitivitySettings.MAX_MAXIMUM_NUM_TORNADO_BARS)
        PalTextMaxSpiderLines.Manager.ConfigureIntegerField(p_Context, PalTLPLabelMaxSpiderLines, 1, SensitivitySettings.MAX_MAXIMUM_NUM_SPIDER_LINES)
        ' The threshold has a lower limit of 0 and no upper limit, and it may be typed with or
        ' without "%".
        PalTextThreshold.Manager.ConfigureDoubleField(p_Context, PalTLPCheckThreshold, TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, Nothing)
        Dim l_Menu As New DXPopupMenu()
        ' Set as Defaults is raised only after ValidateDialog passes, so invalid entries never
        ' become defaults.
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.SetAsDefaults), Sub() If ValidateDialog() Then RaiseEvent SetAsDefaults()))
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.ResetToDefaults), Sub() RaiseEvent ResetToDefaults()))
        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, l_Menu)
        ' Graph limits matter only where a graph is drawn; the spider count only for spider graphs.
        Dim l_Graphs As Boolean = (p_DisplayMode <> ISensitivitySettingsDialog.DisplayMode.NoGraph)
        ' For example, SpiderGraph hides the tornado limit, TornadoGraph hides the spider limit,
        ' NoGraph hides both, and any other mode shows both.
        m_ShowTornadoBars = l_Graphs And p_DisplayMode <> ISensitivitySettingsDialog.DisplayMode.SpiderGraph
        m_ShowSpiderLines = l_Graphs And p_DisplayMode <> ISensitivitySettingsDialog.DisplayMode.TornadoGraph
        PalTLPLabelMaxTornadoBars.Visible = m_ShowTornadoBars
        PalTextMaxTornadoBars.Visible = m_ShowTornadoBars
        PalTLPLabelMaxSpiderLines.Visible = m_ShowSpiderLines
        PalTextMaxSpiderLines.Visible = m_ShowSpiderLines
    End Sub

    Public Sub SetDialogState(p_Settings As SensitivitySettings) Implements ISensitivitySettingsDialog.SetDialogState
        With p_Settings
            ' A method missing from s_Methods gives -1, an empty combo. GetDialogState and
            ' ChangeInStatistic then treat it as the first method.
            DXComboMethod.SelectedIndex = Array.IndexOf(s_Methods, .CalculationMethod)
            PalTextNumDivisions.Manager.WriteIntegerToControl(.NumDivisions)
            DXComboStatistic.SelectedIndex = Math.Max(0, Array.IndexOf(s_Statistics, .Statistic))
            PalTextPercentile.Manager.WriteDoubleToControl(.Percentile)
            PalTextMaxTornadoBars.Manager.WriteIntegerToControl(.GraphMaxTornadoBars)
            PalTextMaxSpiderLines.Manager.WriteIntegerToControl(.GraphMaxSpiderLines)
            PalTLPCheckThreshold.Checked = .GraphStatChangeThresholdEnabled
            PalTextThreshold.Manager.WriteDoubleToControl(.GraphStatChangeThreshold)
            PalTLPCheckThresholdIsPercentage.Checked = .GraphStatChangeThresholdIsPercentage
            PalTLPCheckSplitBars.Checked = .GraphStatChangeSplitBars
            PalTLPCheckUseDirection.Checked = .GraphContToVarianceUseDirection
        End With
        ' UpdateDialog runs after all the values are written, so the enabled states follow the
        ' loaded method, statistic and threshold box.
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(ByRef p_Settings As SensitivitySettings) Implements ISensitivitySettingsDialog.GetDialogState
        With p_Settings
            .CalculationMethod = s_Methods(Math.Max(0, DXComboMethod.SelectedIndex))
            .NumDivisions = PalTextNumDivisions.Manager.ReadIntegerFromControl()
            .Statistic = s_Statistics(Math.Max(0, DXComboStatistic.SelectedIndex))
            ' The percentile is read only when it applies; otherwise the value already held by
            ' p_Settings is kept. The graph limits and the threshold below follow the same rule.
            If .Statistic = DistributionStatistic.SelectedPercentile Then .Percentile = PalTextPercentile.Manager.ReadDoubleFromControl()
            If m_ShowTornadoBars Then .GraphMaxTornadoBars = PalTextMaxTornadoBars.Manager.ReadIntegerFromControl()
            If m_ShowSpiderLines Then .GraphMaxSpiderLines = PalTextMaxSpiderLines.Manager.ReadIntegerFromControl()
            .GraphStatChangeThresholdEnabled = PalTLPCheckThreshold.Checked
            If .GraphStatChangeThresholdEnabled Then .GraphStatChangeThreshold = PalTextThreshold.Manager.ReadDoubleFromControl()
            .GraphStatChangeThresholdIsPercentage = PalTLPCheckThresholdIsPercentage.Checked
            .GraphStatChangeSplitBars = PalTLPCheckSplitBars.Checked
            .GraphContToVarianceUseDirection = PalTLPCheckUseDirection.Checked
        End With
    End Sub

    ''' <summary>The fields read by GetDialogState must hold values the settings accept.</summary>
    Friend Function ValidateDialog() As Boolean
        ' Divisions and the percentile are checked only while the method enables them, so a
        ' disabled field with bad text does not block OK.
        If ChangeInStatistic() Then
            If Not PalTextNumDivisions.Manager.ValidateInteractive() Then Return False
            If s_Statistics(Math.Max(0, DXComboStatistic.SelectedIndex)) = DistributionStatistic.SelectedPercentile AndAlso
               Not PalTextPercentile.Manager.ValidateInteractive() Then Return False
        End If
        ' Each limit is validated only when its controls are shown; ValidateInteractive reports
        ' its own error.
        If m_ShowTornadoBars AndAlso Not PalTextMaxTornadoBars.Manager.ValidateInteractive() Then Return False
        If m_ShowSpiderLines AndAlso Not PalTextMaxSpiderLines.Manager.ValidateInteractive() Then Return False
        ' The threshold is checked only while its box is ticked, which is also when GetDialogState
        ' reads it.
        If PalTLPCheckThreshold.Checked AndAlso Not PalTextThreshold.Manager.ValidateInteractive() Then Return False
        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult None keeps the dialog open after a failed validation.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>Divisions and the statistic apply to the change-in-output method (and Automatic, which may pick it).</summary>
    Private Function ChangeInStatistic() As Boolean
        Dim l_Method = s_Methods(Math.Max(0, DXComboMethod.SelectedIndex))
        ' Automatic counts as the change-in-statistic method here, so its divisions and statistic
        ' stay editable.
        Return l_Method = SensitivityTornadoFormat.ChangeInOutputStatistic OrElse l_Method = SensitivityTornadoFormat.Automatic
    End Function

    Private Sub UpdateDialog()
        Dim l_Change As Boolean = ChangeInStatistic()
        PalTextNumDivisions.Enabled = l_Change
        DXComboStatistic.Enabled = l_Change
        ' The percentile box needs both the change-in-statistic method and the Selected Percentile
        ' statistic.
        PalTextPercentile.Enabled = l_Change AndAlso s_Statistics(Math.Max(0, DXComboStatistic.SelectedIndex)) = DistributionStatistic.SelectedPercentile
        PalTextThreshold.Enabled = PalTLPCheckThreshold.Checked
        PalTLPCheckThresholdIsPercentage.Enabled = PalTLPCheckThreshold.Checked
    End Sub

    Private Sub Choice_Changed(sender As Object, e As EventArgs) Handles DXComboMethod.SelectedIndexChanged, DXComboStatistic.SelectedIndexChanged, PalTLPCheckThreshold.CheckedChanged
        ' A change to the method, the statistic or the threshold box each re-applies the enabled
        ' states.
        UpdateDialog()
    End Sub

End Class
