' Shows a read-only summary of a what-if analysis setup, with counts from the model and options
' from the analysis settings. The constructor localizes every caption and builds a single-item
' Settings drop-down. Choosing that item only raises DisplaySettingsDialog, so opening settings is
' left to whoever handles the event. SetDialogState fills the value labels and enables or disables
' related captions. It resets the reports info label on each call, so it can be called again after
' settings change.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class WhatIfAnalysisStatusDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IWhatIfAnalysisStatusDialog

#Region "Member Variables"
    ''' <summary>
    ''' Kept for the help lookup in OnHelpClick; shared strings such as Yes/No come from the
    ''' inherited Context instead.
    ''' </summary>
    Private m_Context As Main.RiskContext

#End Region

#Region "Interface"

    Public Event DisplaySettingsDialog(sender As Object, e As EventArgs) Implements MainUI.IWhatIfAnalysisStatusDialog.DisplaySettingsDialog

#End Region

    Public Sub New(p_Context As Main.RiskContext)
        MyBase.New(p_Context)

        m_Context = p_Context

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Set Windows Caption
        Localizer.SetWindowCaption()

        'Set label text

        Localizer.SetControlText(PalTLPLabelHeader)
        Localizer.SetControlText(PalGroupControlAnalysisSetup)

        Localizer.SetControlText(PalTLPLabelRuns)
        Localizer.SetControlText(PalTLPLabelOutputs)
        Localizer.SetControlText(PalTLPLabelIdentifyInputs)
        Localizer.SetControlText(PalTLPLabelChangeAppliedToInputs)
        Localizer.SetControlText(PalTLPLabelInputsToVary)
        Localizer.SetControlText(PalTLPLabelMultiRecalcs)
        Localizer.SetControlText(PalTLPLabelRecalcs)

        Localizer.SetControlText(PalGroupControlOptions)

        Localizer.SetControlText(PalTLPLabelOutputsToReport)
        Localizer.SetControlText(PalTLPLabelInputsChangeThreshold)
        Localizer.SetControlText(PalTLPLabelMaxInputsPerGraph)
        Localizer.SetControlText(PalTLPLabelGenerateReports)


        'Setup Button menu
        Dim l_Menu As New DevExpress.Utils.Menu.DXPopupMenu
        ' The popup menu is cast to its submenu base to reach Items, which is cleared so the menu
        ' holds exactly one Settings entry.
        With DirectCast(l_Menu, DevExpress.Utils.Menu.DXSubMenuItem)
            .Items.Clear()
            .Items.Add(New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText(DXDropDownButtonSettings, "Settings"),
                                                            AddressOf DXMenuItemDisplaySettingsDialog_Click))
        End With
        InitializeStandardDropDownButton(DXDropDownButtonSettings, DT.CoreUI.StandardDropDownButton.Settings, l_Menu)
    End Sub

#Region "Public Methods"

    ''' <summary>
    ''' Labels ending in X hold values; their partner captions without X are the ones enabled or
    ''' disabled alongside them.
    ''' </summary>
    Public Sub SetDialogState(p_Settings As Global.Galvator.Risk.Main.WhatIfAnalysisSettings,
                              p_ModelData As MainUI.WhatIfAnalysisModelData) Implements IWhatIfAnalysisStatusDialog.SetDialogState

        'Populate the fixed text fields
        PalTLPLabelOutputsX.Text = p_ModelData.TotalOutputs.ToString()
        PalTLPLabelInputsToVaryX.Text = p_ModelData.TotalInputsToVary.ToString()

        PalTLPLabelRecalcsX.Text = p_ModelData.TotalRecalcs.ToString()
        PalTLPLabelMultiRecalcsX.Text = p_ModelData.TotalMultiRecalcs.ToString()

        'Get needed values - pulled out of loops to reduce execution time
        With p_Settings
            ' This one flag sets both the Yes/No identify-inputs text and whether the
            ' change-applied row is enabled.
            Dim l_ChangeApplied As Boolean = .PerformPrecedentScanAtStart()
            Dim l_MinChange As Double = p_Settings.MinChange().Resolve(False).ValueAsDouble
            Dim l_MaxChange As Double = p_Settings.MaxChange().Resolve(False).ValueAsDouble
            ' A RelativeDifference range is formatted as a percentage, and any other range type as
            ' a plain number.
            Dim l_ChangeCategory As DT.Core.NumberFormatCategory = If(.RangeType = RiskVaryRangeType.RelativeDifference, DT.Core.NumberFormatCategory.Percentage, DT.Core.NumberFormatCategory.Number)

            Dim l_MinChangeString As String = DT.Core.FormatUtil.FormatDistributedValue(l_MinChange, 0, l_ChangeCategory, DT.Core.Language.English, True, "$", False)
            Dim l_MaxChangeString As String = DT.Core.FormatUtil.FormatDistributedValue(l_MaxChange, 0, l_ChangeCategory, DT.Core.Language.English, True, "$", False)

            PalTLPLabelRunsX.Text = p_Settings.NumRuns.ToString
            PalTLPLabelIdentifyInputsX.Text = If(l_ChangeApplied, Context.CommonString(DT.Core.CommonString.Yes), Context.CommonString(DT.Core.CommonString.No))
            ' If the minimum formats as "-10%" and the maximum as "10%", the label reads "-10%,
            ' +10%"; the plus sign is added here, not by the formatter.
            PalTLPLabelChangeAppliedToInputsX.Text = String.Format("{0}, +{1}", l_MinChangeString, l_MaxChangeString)

            PalTLPLabelChangeAppliedToInputsX.Enabled = l_ChangeApplied
            PalTLPLabelChangeAppliedToInputs.Enabled = l_ChangeApplied

            With .ReportSettings
                ' With all outputs selected, this is the model's total; otherwise it is the count
                ' of outputs picked in the report settings.
                Dim l_NumNumberOutputsToReport As Integer = If(.SelectAllOutputs = True, p_ModelData.TotalOutputs, .GetSelectedModelOutputs().Count())
                ' The count is capped by the graph limit only when top-ranking inputs are
                ' selected: a limit of 10 with 25 inputs shows 10, and with 4 inputs shows 4.
                Dim l_InputsToGraph As Integer = If(.SelectOnlyTopRankingInputs = True, Math.Min(.MaxInputsPerGraph, p_ModelData.TotalInputsToVary), p_ModelData.TotalInputsToVary)
                Dim l_ReportingOptionSelected As Boolean = .AnyReportSelected
                PalTLPLabelOutputsToReportX.Text = l_NumNumberOutputsToReport.ToString

                ' When the threshold option is off, 0 is shown rather than the stored threshold.
                Dim l_ChangeThreshold As Double = If(.SelectOnlyInputsOverThreshold = True, .InputsChangeThreshold, 0)
                PalTLPLabelInputsChangeThresholdX.Text = DT.Core.FormatUtil.FormatDistributedValue(l_ChangeThreshold, 0, DT.Core.NumberFormatCategory.Percentage, DT.Core.Language.English, True, "$", False)
                PalTLPLabelMaxInputsPerGraphX.Text = l_InputsToGraph.ToString
                PalTLPLabelGenerateReportsX.Text = If(l_ReportingOptionSelected = True, Context.CommonString(DT.Core.CommonString.Yes), Context.CommonString(DT.Core.CommonString.No))

                ' With no report selected, these rows stay visible but are greyed out, because
                ' their values do not apply.
                PalTLPLabelOutputsToReport.Enabled = l_ReportingOptionSelected
                PalTLPLabelOutputsToReportX.Enabled = l_ReportingOptionSelected
                PalTLPLabelInputsChangeThreshold.Enabled = l_ReportingOptionSelected
                PalTLPLabelInputsChangeThresholdX.Enabled = l_ReportingOptionSelected
                PalTLPLabelMaxInputsPerGraph.Enabled = l_ReportingOptionSelected
                PalTLPLabelMaxInputsPerGraphX.Enabled = l_ReportingOptionSelected

                ' The label is reset first so that a repeat call with no reports does not keep the
                ' earlier icon and tooltip.
                ClearInfoLabel(PalTLPLabelReportsInfo)
                If l_ReportingOptionSelected = True Then
                    ' The report names go into the tooltip, one per line, while the label itself
                    ' shows only the info icon.
                    SetInfoLabel(PalTLPLabelReportsInfo, .GetReportNames(Environment.NewLine))
                End If
            End With
        End With

    End Sub


#End Region

#Region "Code Support"
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' If validation fails, setting DialogResult to None keeps the dialog open instead of
        ' closing it.
        Me.DialogResult = If(Me.Validate, DialogResult.OK, DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)

        m_Context.DisplayHelp(Main.HelpContext.WhatIfAnalysisStatus)
    End Sub

    Private Sub DXMenuItemDisplaySettingsDialog_Click(sender As Object, e As EventArgs)
        ' The click is forwarded with the menu item as sender.
        RaiseEvent DisplaySettingsDialog(sender, e)
    End Sub

    Private Sub ClearInfoLabel(p_Control As DT.CoreUI.PalTLPLabel)
        ' Text is cleared here but never set by SetInfoLabel, so an info label carries only an
        ' image and tooltip.
        p_Control.Text = Nothing
        With p_Control
            .ImageOptions.SvgImage = Nothing
            .ToolTipTitle = Nothing
            .ToolTip = Nothing
        End With
    End Sub

    Private Sub SetInfoLabel(p_Control As DT.CoreUI.PalTLPLabel, p_ToolTip As String)
        With p_Control
            ' Applies the info icon at size 16; the alignment setting on the next line decides how
            ' it sits relative to the empty text.
            DT.CoreUI.SVGImages.ApplySVGLabelImage(.ImageOptions, DT.CoreUI.SVGButtonImage.Info, 16)
            .ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.None
            .ToolTipTitle = Localizer.ControlToolTipTitle(p_Control)
            .ToolTip = p_ToolTip
        End With
    End Sub
#End Region

End Class
