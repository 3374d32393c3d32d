/*
 * Edits a GanttOptions object through four groups: colors, critical path, statistics and display.
 * Each group has an "Automatic" check button in its header. The caller loads the options with
 * SetDialogState and reads them back with GetDialogState. GetDialogState copies a group's values
 * into the options only when that group's Automatic button is unchecked; otherwise it leaves those
 * option fields as they were. UpdateDialog enables or disables each group's editors to match its
 * Automatic button, pushes the semi-transparent setting into the color pickers, and repaints the
 * critical-path pattern previews. The shared m_PreventEvents flag stops the event handlers from
 * re-entering UpdateDialog while controls are being changed in code.
 */
using DevExpress.XtraEditors;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.Risk.Main;
using Galvator.Risk.PNA;
using System.Drawing;
using System.Windows.Forms;

namespace Galvator.Risk.SRA.Forms
{
	internal partial class GanttChartOptionsDialog : SRABaseDialog, IGanttChartOptionsDialog
	{
		/// <summary>
		/// True while SetDialogState or UpdateDialog is changing controls, so the checked-changed
		/// and color-changed handlers return at once instead of calling UpdateDialog again.
		/// </summary>
		private bool m_PreventEvents;

        /// <summary>
        /// The contructor
        /// </summary>
        /// <param name="p_Context"></param>
		public GanttChartOptionsDialog(RiskContext p_Context)
			: base(p_Context)
		{
			// Must run first, because every following line reads or changes controls that
			// InitializeComponent creates.
			InitializeComponent();

			Localizer.SetWindowCaption(null, null, null, null);

			Localizer.SetControlText(DXGroupColors, null, null, null, null, null);
			// Index 0 is the single "Automatic" check button the designer adds to each group's
			// header; the whole class relies on that index.
			DXGroupColors.CustomHeaderButtons[0].Properties.Caption = Context.CommonString(CommonString.Automatic, null, null, null);
			Localizer.SetControlText(DXLabelModeStandard, null, null, null, null, null);
			Localizer.SetControlText(DXLabelModeStandardOriginal, null, null, null, null, null);
			Localizer.SetControlText(DXLabelModeStandardIteration, null, null, null, null, null);
			Localizer.SetControlText(DXLabelSummaryTaskStandardColor, null, null, null, null, null);
			Localizer.SetControlText(DXLabelTaskStandardColor, null, null, null, null, null);
			Localizer.SetControlText(DXLabelBaselineStandardColor, null, null, null, null, null);
			Localizer.SetControlText(DXLabelModeProbabilistic, null, null, null, null, null);
			Localizer.SetControlText(DXLabelModeProbabilisticOriginal, null, null, null, null, null);
			Localizer.SetControlText(DXLabelModeProbabilisticIteration, null, null, null, null, null);
			Localizer.SetControlText(DXLabelSummaryTaskProbabilisticColor, null, null, null, null, null);
			Localizer.SetControlText(DXLabelTaskProbabilisticColor, null, null, null, null, null);
			Localizer.SetControlText(DXLabelProbabilisticBarColor, null, null, null, null, null);
			Localizer.SetControlText(DXLabelTaskProbabilisticTailsColor, null, null, null, null, null);
			Localizer.SetControlText(DXLabelTaskProbabilisticMarkersColor, null, null, null, null, null);


			Localizer.SetControlText(DXGroupCriticalPath, null, null, null, null, null);
			Localizer.SetControlText(DXLabelCriticalPathOriginalTasks, null, null, null, null, null);
			Localizer.SetControlText(DXLabelCriticalPathIterationTasks, null, null, null, null, null);
			Localizer.SetControlText(DXLabelCriticalPathPattern, null, null, null, null, null);
			Localizer.SetControlText(DXLabelCriticalPathColor, null, null, null, null, null);
			DXGroupCriticalPath.CustomHeaderButtons[0].Properties.Caption = Context.CommonString(CommonString.Automatic, null, null, null);
			// Both critical-path pickers feed the fill-style combos' FillColor in UpdateDialog, so
			// a color change has to refresh the pattern previews.
			PalColorCriticalPathOriginalTasks.ColorChanged += CriticalPath_ColorChanged;
			PalColorCriticalPathIterationTasks.ColorChanged += CriticalPath_ColorChanged;

			Localizer.SetControlText(DXGroupStatistics, null, null, null, null, null);
			DXGroupStatistics.CustomHeaderButtons[0].Properties.Caption = Context.CommonString(CommonString.Automatic, null, null, null);
			Localizer.SetControlText(DXLabelMiddlePoint, null, null, null, null, null);
			// Limits the middle-point choices to Mean and Median and starts on Mean, which
			// SetDialogState later replaces with the options' value.
			PalEnumComboMiddlePoint.ConfigureLocalizedEnumItems(Context, DistributionStatistic.Mean, DistributionStatistic.Median);
			PalEnumComboMiddlePoint.SelectedEnum = (int)DistributionStatistic.Mean;
			Localizer.SetControlText(DXLabelPTails, null, null, null, null, null);
			// These entries are only suggestions; the text is still parsed and checked by the
			// manager configured on the next line.
			PalComboStartPTail.Properties.Items.AddRange(new object[] { "1%", "5%", "10%", "25%", "50%" });
			// The field is set up as a double that requires a percent sign. The percentile text is
			// later read with ReadDoubleFromControl and checked with ValidateInteractive.
			PalComboStartPTail.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboStartPTail, null, null, null, null), TextManagerPercentSupport.RequirePercent, 0, 1, false, false, double.NaN, double.NaN);
			PalComboFinishPTail.Properties.Items.AddRange(new object[] { "50%", "75%", "90%", "95%", "99%" });
			// The finish tail is configured the same way as the start tail, but with its own list
			// of upper percentiles.
			PalComboFinishPTail.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboFinishPTail, null, null, null, null), TextManagerPercentSupport.RequirePercent, 0, 1, false, false, double.NaN, double.NaN);

			Localizer.SetControlText(DXGroupDisplay, null, null, null, null, null);
			DXGroupDisplay.CustomHeaderButtons[0].Properties.Caption = Context.CommonString(CommonString.Automatic, null, null, null);
			Localizer.SetControlText(DXCheckDisplaySemiTransparentColors, null, null, null, null, null);
			Localizer.SetControlText(DXCheckDisplayTaskNames, null, null, null, null, null);
			Localizer.SetControlText(DXCheckDisplayCriticalPath, null, null, null, null, null);
		}

        /// <summary>
        /// Set the state of the dialog
        /// </summary>
        /// <param name="p_GanttOptions"></param>
		public void SetDialogState(GanttOptions p_GanttOptions)
		{
			try
			{
				// Set before any control changes, so that setting check buttons and colors below
				// does not fire UpdateDialog once per change.
				m_PreventEvents = true;

				// automatic controls for colors
				DXGroupColors.CustomHeaderButtons[0].Properties.Checked = p_GanttOptions.ColorsAreAutomatic;
				// standard mode colors
				AutomaticColorElement(PalColorSummaryTaskStandardOriginal, AutomaticGraphColor.GanttSummaryTaskStandardOriginal, p_GanttOptions);
				// Each call takes its default from the graphing preferences and its current value
				// from the options, and applies both to the picker paired with that color key.
				AutomaticColorElement(PalColorSummaryTaskProbabilisticOriginal, AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal, p_GanttOptions);
				AutomaticColorElement(PalColorSummaryTaskStandardIteration, AutomaticGraphColor.GanttSummaryTaskStandardIteration, p_GanttOptions);
				AutomaticColorElement(PalColorSummaryTaskProbabilisticIteration, AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration, p_GanttOptions);
				AutomaticColorElement(PalColorTaskStandardOriginal, AutomaticGraphColor.GanttTaskStandardOriginal, p_GanttOptions);
				AutomaticColorElement(PalColorTaskProbabilisticOriginal, AutomaticGraphColor.GanttTaskProbabilisticOriginal, p_GanttOptions);
				AutomaticColorElement(PalColorTaskStandardIteration, AutomaticGraphColor.GanttTaskStandardIteration, p_GanttOptions);
				AutomaticColorElement(PalColorTaskProbabilisticIteration, AutomaticGraphColor.GanttTaskProbabilisticIteration, p_GanttOptions);
				AutomaticColorElement(PalColorTaskBaselineOriginal, AutomaticGraphColor.GanttTaskBaselineOriginal, p_GanttOptions);
				AutomaticColorElement(PalColorTaskProbabilisticBar, AutomaticGraphColor.GanttTaskProbabilisticBar, p_GanttOptions);
				AutomaticColorElement(PalColorTaskProbabilisticTails, AutomaticGraphColor.GanttTaskProbabilisticTails, p_GanttOptions);
				AutomaticColorElement(PalColorTaskProbabilisticMarkers, AutomaticGraphColor.GanttTaskProbabilisticMarkers, p_GanttOptions);

				//Critical Path
				DXGroupCriticalPath.CustomHeaderButtons[0].Properties.Checked = p_GanttOptions.CriticalPathOptionsAreAutomatic;
				//standard mode colors
				PalColorCriticalPathOriginalTasks.DefaultColor = Color.FromArgb(GanttOptions.OPAQUE_ALPHA, p_GanttOptions.CriticalPathOriginalTasksColor);
				// DefaultColor is forced opaque, while Color keeps whatever alpha the options
				// store.
				PalColorCriticalPathOriginalTasks.Color = p_GanttOptions.CriticalPathOriginalTasksColor;
				PalColorCriticalPathIterationTasks.DefaultColor = Color.FromArgb(GanttOptions.OPAQUE_ALPHA, p_GanttOptions.CriticalPathIterationTasksColor);
				PalColorCriticalPathIterationTasks.Color = p_GanttOptions.CriticalPathIterationTasksColor;

				// The combos hold pattern values, and GetDialogState casts SelectedItem back to
				// FillPattern, so both sides must keep using the same type.
				DXFillStyleComboOriginalTasks.SelectedItem = p_GanttOptions.CriticalPathOriginalTasksPattern;
				DXFillStyleComboIterationTasks.SelectedItem = p_GanttOptions.CriticalPathIterationTasksPattern;

                //Statistics
                DXGroupStatistics.CustomHeaderButtons[0].Properties.Checked = p_GanttOptions.StatisticsAreAutomatic;
				// The enum combo works in ints, so the statistic is cast here and cast back in
				// GetDialogState.
				PalEnumComboMiddlePoint.SelectedEnum = (int)p_GanttOptions.MiddlePointMarker;
				PalComboStartPTail.Manager().WriteDoubleToControl(p_GanttOptions.LowerPTail);
				PalComboFinishPTail.Manager().WriteDoubleToControl(p_GanttOptions.UpperPTail);

                //Display
				DXGroupDisplay.CustomHeaderButtons[0].Properties.Checked = p_GanttOptions.DisplayOptionsAreAutomatic;
				DXCheckDisplaySemiTransparentColors.Checked = p_GanttOptions.SemiTransparentColors;
				DXCheckDisplayTaskNames.Checked = p_GanttOptions.DisplayTaskNames;
				DXCheckDisplayCriticalPath.Checked = p_GanttOptions.DisplayCriticalPath;

				// Runs last so the enable states reflect every Automatic button set above. Its own
				// finally clears m_PreventEvents, so any step added after this call would run with
				// the handlers active.
				UpdateDialog();
			}
			finally
			{
				// Clears the flag even if a step above throws, so the handlers are not left
				// permanently muted.
				m_PreventEvents = false;
			}
		}

        /// <summary>
        /// Set a color picker's automatic color and its current color from the options
        /// </summary>
        /// <param name="p_ColorPicker"></param>
        /// <param name="p_Color"></param>
        /// <param name="p_GanttOptions"></param>
		private void AutomaticColorElement(PalColorPicker p_ColorPicker, AutomaticGraphColor p_Color, GanttOptions p_GanttOptions)
		{
			// The preference color is made fully opaque so the picker's default shows the full
			// color, whatever alpha the preference holds.
			p_ColorPicker.DefaultColor = Color.FromArgb(GanttOptions.OPAQUE_ALPHA, Context.Preferences.Graphing[p_Color, false]);
			// The current color comes from the options, not the preferences, so a user's saved
			// choice wins over the default shown.
			p_ColorPicker.Color = p_GanttOptions.GetColor(p_Color);
		}

        /// <summary>
        /// Get the state of the dialog
        /// </summary>
        /// <param name="p_GanttOptions"></param>
		public void GetDialogState(GanttOptions p_GanttOptions)
		{
            //Colors
			p_GanttOptions.ColorsAreAutomatic = DXGroupColors.CustomHeaderButtons[0].Properties.Checked;
			// When colors are automatic, all twelve SetColor calls are skipped, and the options
			// keep the colors they already had.
			if (!p_GanttOptions.ColorsAreAutomatic)
			{
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttSummaryTaskStandardOriginal, PalColorSummaryTaskStandardOriginal.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttSummaryTaskProbabilisticOriginal, PalColorSummaryTaskProbabilisticOriginal.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttSummaryTaskStandardIteration, PalColorSummaryTaskStandardIteration.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttSummaryTaskProbabilisticIteration, PalColorSummaryTaskProbabilisticIteration.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskStandardOriginal, PalColorTaskStandardOriginal.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskProbabilisticOriginal, PalColorTaskProbabilisticOriginal.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskStandardIteration, PalColorTaskStandardIteration.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskProbabilisticIteration, PalColorTaskProbabilisticIteration.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskBaselineOriginal, PalColorTaskBaselineOriginal.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskProbabilisticBar, PalColorTaskProbabilisticBar.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskProbabilisticTails, PalColorTaskProbabilisticTails.Color);
				p_GanttOptions.SetColor(AutomaticGraphColor.GanttTaskProbabilisticMarkers, PalColorTaskProbabilisticMarkers.Color);
			}

            //Critical Path
            p_GanttOptions.CriticalPathOptionsAreAutomatic = DXGroupCriticalPath.CustomHeaderButtons[0].Properties.Checked;
            // The same pattern applies to the critical path: manual values are written only when
            // the group's Automatic button is off.
            if (!p_GanttOptions.CriticalPathOptionsAreAutomatic)
            {
                p_GanttOptions.CriticalPathOriginalTasksColor = PalColorCriticalPathOriginalTasks.Color;
                // The cast expects SelectedItem to hold a FillPattern, as SetDialogState stored
                // it.
                p_GanttOptions.CriticalPathOriginalTasksPattern = (FillPattern)DXFillStyleComboOriginalTasks.SelectedItem;
                p_GanttOptions.CriticalPathIterationTasksColor = PalColorCriticalPathIterationTasks.Color;
                p_GanttOptions.CriticalPathIterationTasksPattern = (FillPattern)DXFillStyleComboIterationTasks.SelectedItem;
            }

            //Statistics
            p_GanttOptions.StatisticsAreAutomatic = DXGroupStatistics.CustomHeaderButtons[0].Properties.Checked;
			if (!p_GanttOptions.StatisticsAreAutomatic)
			{
				// The int from the enum combo is cast back to DistributionStatistic; it can only
				// be Mean or Median, as set up in the constructor.
				p_GanttOptions.MiddlePointMarker = (DistributionStatistic)PalEnumComboMiddlePoint.SelectedEnum;
				// Reads the parsed percentile from the text field through the same manager that
				// WriteDoubleToControl used in SetDialogState.
				p_GanttOptions.LowerPTail = PalComboStartPTail.Manager().ReadDoubleFromControl();
				p_GanttOptions.UpperPTail = PalComboFinishPTail.Manager().ReadDoubleFromControl();
			}

			//Display
            p_GanttOptions.DisplayOptionsAreAutomatic = DXGroupDisplay.CustomHeaderButtons[0].Properties.Checked;
			if (!p_GanttOptions.DisplayOptionsAreAutomatic)
			{
				// All three display flags are taken together only when Display is not automatic,
				// including the semi-transparent flag that UpdateDialog also reads.
				p_GanttOptions.SemiTransparentColors = DXCheckDisplaySemiTransparentColors.Checked;
				p_GanttOptions.DisplayTaskNames = DXCheckDisplayTaskNames.Checked;
				p_GanttOptions.DisplayCriticalPath = DXCheckDisplayCriticalPath.Checked;
			}
		}

        /// <summary>
        /// Update the dialog
        /// </summary>
		public void UpdateDialog()
		{
			try
			{
				m_PreventEvents = true;
				// Captured once so the same value is applied to all twelve pickers below.
				bool semiTransparent = DXCheckDisplaySemiTransparentColors.Checked;
				// The critical-path group is included here even though it sits second on screen;
				// the order does not matter, because each group is handled on its own.
				foreach (GroupControl groupControl in new GroupControl[] { DXGroupColors, DXGroupStatistics, DXGroupDisplay, DXGroupCriticalPath })
				{
					// Editors are enabled only when Automatic is unchecked. For example, checking
					// Statistics' Automatic greys out the middle-point combo and both tail fields.
					bool enabled = groupControl.CustomHeaderButtons[0].Properties.Checked == false;
					// Controls[0] is the TableLayoutPanel each group holds as its only child in
					// the designer, so the loop changes the labels and editors inside it but not
					// the group itself.
					foreach (Control control in groupControl.Controls[0].Controls)
					{
						control.Enabled = enabled;
					}
				}

				// Only the twelve color-group pickers follow the semi-transparent flag; the two
				// critical-path pickers keep the false they were given in the designer.
				PalColorSummaryTaskStandardOriginal.SemitransparentDisplay = semiTransparent;
				PalColorSummaryTaskProbabilisticOriginal.SemitransparentDisplay = semiTransparent;
				PalColorSummaryTaskStandardIteration.SemitransparentDisplay = semiTransparent;
				PalColorSummaryTaskProbabilisticIteration.SemitransparentDisplay = semiTransparent;
				PalColorTaskStandardOriginal.SemitransparentDisplay = semiTransparent;
				PalColorTaskProbabilisticOriginal.SemitransparentDisplay = semiTransparent;
				PalColorTaskStandardIteration.SemitransparentDisplay = semiTransparent;
				PalColorTaskProbabilisticIteration.SemitransparentDisplay = semiTransparent;
				PalColorTaskBaselineOriginal.SemitransparentDisplay = semiTransparent;
				PalColorTaskProbabilisticBar.SemitransparentDisplay = semiTransparent;
				PalColorTaskProbabilisticTails.SemitransparentDisplay = semiTransparent;
				PalColorTaskProbabilisticMarkers.SemitransparentDisplay = semiTransparent;

				// The pattern preview is drawn in the critical-path color, so each combo copies
				// its row's picker color and is repainted with Update.
				DXFillStyleComboOriginalTasks.FillColor = PalColorCriticalPathOriginalTasks.Color;
				DXFillStyleComboOriginalTasks.Update();
				DXFillStyleComboIterationTasks.FillColor = PalColorCriticalPathIterationTasks.Color;
				DXFillStyleComboIterationTasks.Update();
			}
			finally
			{
				// Restored in finally so that an exception while updating does not leave later
				// user changes ignored.
				m_PreventEvents = false;
			}
		}
		
		private bool ValidateDialogInteractive()
		{
			// The start tail is checked first; if it fails, the method returns at once and the
			// finish tail is not checked.
			if(!PalComboStartPTail.Manager().ValidateInteractive("", null, TextManagerComparisonCriteria.None, null, null, false))
			{
				return false;
			}

			if(!PalComboFinishPTail.Manager().ValidateInteractive("", null, TextManagerComparisonCriteria.None, null, null, false))
			{
				return false;
			}

			return true;
		}

		protected override void OnOKClick(object sender, System.EventArgs e)
		{
			// The base handler always runs first; DialogResult becomes OK only when both
			// percentile fields pass validation.
			base.OnOKClick(sender, e);
			if(ValidateDialogInteractive())
			{
				DialogResult = DialogResult.OK;
			}
		}

		private void CustomButtonCheckedChanged(object sender, DevExpress.XtraBars.Docking2010.BaseButtonEventArgs e)
		{
			// Skips the refresh while SetDialogState or UpdateDialog is setting the header buttons
			// itself.
			if(m_PreventEvents)
			{
				return;
			}
			// A header button toggle changes which editors should be enabled, so the whole dialog
			// state is recomputed.
			UpdateDialog();
		}

        /// <summary>
        /// Display Semi-Transparent Colors Checked Changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
		private void DXCheckDisplaySemiTransparentColors_CheckedChanged(object sender, System.EventArgs e)
		{
			if(m_PreventEvents)
			{
				return;
			}
			// Toggling semi-transparency must reach every color picker's SemitransparentDisplay,
			// which UpdateDialog sets.
			UpdateDialog();
		}

		/// <summary>
		/// Provide the help context ID for this dialog.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected override void OnHelpClick(object sender, System.EventArgs e)
		{
            // Opens the help page registered for this dialog through the shared context.
            Context.DisplayHelp(HelpContext.SRA_GanttChartOptionsDialog);
        }

        /// <summary>
        /// Critical Path Color Changed event Handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CriticalPath_ColorChanged(object sender, System.EventArgs e)
        {
            if (m_PreventEvents)
            {
                return;
            }
            // Refreshes the pattern previews so they show the newly picked critical-path color.
            UpdateDialog();
        }
    }
}
