/*
 * Builds and drives a dialog that edits one task template settings object: its template type,
 * distribution type, three-point estimates, percentile, alpha or standard deviation parameters,
 * and which task kinds and columns get outputs. The display mode sets the dialog's shape once, in
 * the constructor. In the new-model and new-tasks modes every needed field is edited directly. In
 * modify mode each field sits behind a checkbox, and the user opts in to change it. SetDialogState
 * must run first: it loads the controls from a settings object, keeps that object, and then runs
 * UpdateDialog. UpdateDialog recomputes visibility, enablement and validation bounds after every
 * combo or checkbox change. GetDialogState then writes values back, using each control's Enabled
 * state to decide which fields count as changed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA.Forms
{
   /// <summary>
   /// Shared dialog for creating a model, adding tasks, or modifying a model; the mode is fixed at
   /// construction and exposed through DialogConfiguration.
   /// </summary>
   internal class SRAModelDefinitionDialog : SRABaseDialog, ISRAModelDefinitionDialog
   {
      //  M Data
      // ----------------------------------------------------------------------------------------------->
      private bool m_PreventEvents;
      /// <summary>
      /// True for the NewModel and NewTasks modes. It selects labels over opt-in checkboxes, drops
      /// Manual or Nondefault from the distribution list, and shifts the combo index mapping in
      /// GetSelectedDistribution.
      /// </summary>
      private readonly bool m_HasNewTasks;

      /// <summary>
      /// Settings last passed to SetDialogState. UpdateDialog, Validate and GetDialogState read it,
      /// so it must be set before any of them touch alphas, percentiles, template values or the
      /// ShowParamInfo baseline.
      /// </summary>
      private TaskTemplateSettings m_Settings;
      /// <summary>
      /// Distribution in effect at the end of the previous UpdateDialog. Comparing it with the new
      /// selection lets the shared bottom and top combos be refilled only when switching into or
      /// out of BetaGeneral.
      /// </summary>
      private TaskTemplateDistributionType m_DistributionType;

      /// <summary>
      /// Designer component container, released in Dispose.
      /// </summary>
      private IContainer components;
      internal TableLayoutPanel TableLayoutOuter;
      private PalGroupControl PalGroupAddInputs;
      private TableLayoutPanel TLPAddInputs;
      internal PalTextEdit PalTextPessimistic;
      internal PalTLPLabel PalTLPLabelPessimistic;
      internal PalTextEdit PalTextMostLikely;
      internal PalTLPLabel PalTLPLabelMostLikely;
      internal PalTextEdit PalTextOptimistic;
      internal PalComboEdit PalComboTemplateType;
      internal PalTLPLabel PalTLPLabelTaskTemplateType;
      internal PalTLPLabel PalTLPLabelDistributionType;
      internal PalTLPLabel PalTLPLabelOptimistic;
      internal PalComboEdit PalComboDistributionType;
      internal PalComboEdit PalComboTopPercentile;
      internal PalComboEdit PalComboBottomPercentile;
      internal PalTLPLabel PalTLPLabelTopPercentile;
      internal PalTLPLabel PalTLPLabelBottomPercentile;
      internal PalTLPLabel PalTLPLabelStdDev;
      private PalTLPCheckEdit PalCheckSkipManualDistributions;
      internal PalComboEdit PalComboStdDev;
      internal PalGroupControl PalGroupAddOutputs;
      internal TableLayoutPanel TLPanelSelection;
      private PalTLPCheckEdit PalCheckOutputMilestoneTasks;
      private PalTLPCheckEdit PalCheckOutputSubTasks;
      private PalTLPCheckEdit PalCheckOutputSummaryTasks;
      private PalCheckedComboBoxEdit PalComboCheckOutputMilestoneTaskColumns;
      private PalCheckedComboBoxEdit PalComboCheckOutputSubTaskColumns;
      private PalCheckedComboBoxEdit PalComboCheckOutputSummaryTaskColumns;
      internal DropDownButton DXDropDownButtonDefaults;
      internal PanelControl DXPanelSeparator3;
      private PalTLPCheckEdit PalCheckPessimistic;
      private PalTLPCheckEdit PalCheckMostLikely;
      private PalTLPCheckEdit PalCheckOptimistic;
      private PalTLPCheckEdit PalCheckDistributionType;
      internal PalTLPLabel PalTLPLabelForColumns3;
      internal PalTLPLabel PalTLPLabelForColumns2;
      internal PalTLPLabel PalTLPLabelForColumns;
      private PalTLPCheckEdit PalCheckTopPercentile;
      private PalTLPCheckEdit PalCheckStdDev;
      private PalTLPCheckEdit PalCheckBottomPercentile;
      internal CheckEdit DXCheckShowParamInfo;

      // M Propagate these events to the dialog consumer
      // ------------------------------------------------------------------------------------------------>
      public event EventHandler SetAsDefaults;
      /// <summary>
      /// Raised from the defaults drop-down menu without validation, unlike SetAsDefaults, which
      /// runs Validate first.
      /// </summary>
      public event EventHandler ResetToDefaults;
      
      // M Construction
      // ------------------------------------------------------------------------------------------------>
      internal SRAModelDefinitionDialog(RiskContext p_Context, SRAModelDefinitionDialogDisplayMode p_DisplayMode) : base(p_Context)
      {
         // Controls must exist before the localisation and combo setup below touch them.
         InitializeComponent();

         // The configuration is read again in UpdateDialog and OnHelpClick to choose visibility
         // and the help topic.
         DialogConfiguration = new SRAModelDefinitionDialogConfiguration(p_DisplayMode);
         m_HasNewTasks = p_DisplayMode == SRAModelDefinitionDialogDisplayMode.NewModel || p_DisplayMode == SRAModelDefinitionDialogDisplayMode.NewTasks;

         //  localize
         var LB_Key = p_DisplayMode.ToString();
         // The display mode name is the localisation key, so the caption and both group titles
         // differ per mode.
         Localizer.SetWindowCaption(LB_Key);
         Localizer.SetControlText(PalGroupAddInputs, LB_Key);
         Localizer.SetControlText(PalGroupAddOutputs, LB_Key);
         Localizer.SetControlText(PalTLPLabelTaskTemplateType);
         Localizer.SetControlText(PalTLPLabelDistributionType);
         Localizer.SetControlText(PalTLPLabelOptimistic);
         Localizer.SetControlText(PalTLPLabelMostLikely);
         Localizer.SetControlText(PalTLPLabelPessimistic);
         Localizer.SetControlText(PalCheckSkipManualDistributions);
         Localizer.SetControlText(DXCheckShowParamInfo);
         Localizer.SetControlTooltip(DXCheckShowParamInfo);
         Localizer.SetControlText(PalCheckOutputSummaryTasks);
         Localizer.SetControlText(PalCheckOutputSubTasks);
         Localizer.SetControlText(PalCheckOutputMilestoneTasks);
         Localizer.SetControlText(PalTLPLabelForColumns);
         // The modify-mode checkboxes reuse the already localised label texts, so both variants of
         // each row read the same.
         PalCheckDistributionType.Text = PalTLPLabelDistributionType.Text;
         PalCheckOptimistic.Text = PalTLPLabelOptimistic.Text;
         PalCheckMostLikely.Text = PalTLPLabelMostLikely.Text;
         PalCheckPessimistic.Text = PalTLPLabelPessimistic.Text;
         PalTLPLabelForColumns2.Text = PalTLPLabelForColumns3.Text = PalTLPLabelForColumns.Text; //  N.B.: They don't all share the same Localizer key, but should use the same text

         // The combo is filled in enum order with nothing skipped, so its SelectedIndex can be
         // cast straight back to TaskTemplateType elsewhere.
         foreach (TaskTemplateType eValue in Enum.GetValues(typeof(TaskTemplateType)))
         {
            var LB_Text = Utility.LocalizeEnumType(Context, eValue);
            PalComboTemplateType.Properties.Items.Add(LB_Text);
         }

         // One enum value is left out per mode. This is why GetSelectedDistribution adds 1 to the
         // index when m_HasNewTasks is false, and why SetDialogState subtracts it again.
         foreach (TaskTemplateDistributionType eValue in Enum.GetValues(typeof(TaskTemplateDistributionType)))
         {
            // New tasks cannot use Manual, and modify mode does not offer Nondefault.
            if ((m_HasNewTasks && eValue == TaskTemplateDistributionType.Manual) || (!m_HasNewTasks && eValue == TaskTemplateDistributionType.Nondefault)) continue;

            var LB_Text = Utility.LocalizeTaskTemplateDistributionType(Context, eValue);
            PalComboDistributionType.Properties.Items.Add(LB_Text);
         }

         // M Justify percent fields for consistency
         // ---------------------------------------------------------------------------------------------------->
         PalTextOptimistic.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;
         PalTextMostLikely.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;
         PalTextPessimistic.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;

         PalComboBottomPercentile.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;
         PalComboStdDev.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;
         PalComboTopPercentile.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;

         // Bottom percentile is bounded below by 0 and above by the top percentile field's
         // manager, so the two fields constrain each other. UpdateDialog restores this pairing
         // when leaving BetaGeneral.
         PalComboBottomPercentile.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboBottomPercentile), TextManagerPercentSupport.AllowPercentDefaultPercent, 0, PalComboTopPercentile.Manager());
         // Preset choices offered in the drop-down, given as fractions from 0.01 to 0.2.
         PalComboBottomPercentile.Manager().AddNumbersToList(true, 0, new double[5] { 0.01, 0.05, 0.1, 0.15, 0.2 });

         // Top percentile mirrors the bottom one: its lower bound is the bottom field, and its
         // upper bound is 1.
         PalComboTopPercentile.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboTopPercentile), TextManagerPercentSupport.AllowPercentDefaultPercent, PalComboBottomPercentile.Manager(), 1);
         PalComboTopPercentile.Manager().AddNumbersToList(true, 0, new double[5] { 0.8, 0.85, 0.9, 0.95, 0.99 });

         // Standard deviation has a lower bound of 0 and no linked upper bound.
         PalComboStdDev.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboStdDev), TextManagerPercentSupport.AllowPercentDefaultPercent, 0, null, false, false);
         PalComboStdDev.Manager().AddNumbersToList(true, 0, new double[5] { 0.01, 0.05, 0.1, 0.15, 0.2 });

         // M Output Columns combos configure
         // ---------------------------------------------------------------------------------------------------->
         PalComboCheckOutputSummaryTaskColumns.MinItemsChecked = 1;
         // Raises the designer's 0 to 1, so each output column list must keep at least one column
         // checked.
         PalComboCheckOutputSubTaskColumns.MinItemsChecked = 1;
         PalComboCheckOutputMilestoneTaskColumns.MinItemsChecked = 1;

         // M Display a menu when standard button is clicked
         // ------------------------------------------------------------------------------------------------------->
         DXPopupMenu DxPopupMenu = new DXPopupMenu();
         DxPopupMenu.Items.Clear();
         // Both menu items route to handlers below, which re-raise them as the public
         // SetAsDefaults and ResetToDefaults events.
         DxPopupMenu.Items.Add(new DXMenuItem(Context.CommonString(CommonString.SetAsDefaults), DXMenuItemSetDefaults_Click));
         DxPopupMenu.Items.Add(new DXMenuItem(Context.CommonString(CommonString.ResetToDefaults), DXMenuItemResetDefaults_Click));
         // The base class attaches the popup menu to the drop-down button with its standard
         // settings look.
         InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, DxPopupMenu);
         // Defaults can only be saved or restored when creating a model or tasks.
         DXDropDownButtonDefaults.Visible = m_HasNewTasks;
      }

      // M Public implementation of ISRAModelDefinitionDialog
      // ------------------------------------------------------------------------------------------------------->
      public SRAModelDefinitionDialogConfiguration DialogConfiguration { get; }

      // M Interface related updates after state change
      // ----------------------------------------------------------------------------------------------------->
      public void UpdateDialog(bool p_SetTemplateValues = false)
      {
         // Setting controls below fires their change events, which call back into this method. The
         // flag turns those nested calls into no-ops, and the finally block clears it even if a
         // step throws.
         if (m_PreventEvents) return;

         try
         {
            m_PreventEvents = true;

            // Valid only because the template combo lists every enum value in order (see
            // constructor).
            var SelectedTemplateType = (TaskTemplateType)PalComboTemplateType.SelectedIndex;
            var SelectedDistributionType = GetSelectedDistribution();

            //  Inputs group
            TextManagerPercentSupport eTitlePercentSupport = SelectedTemplateType == TaskTemplateType.PlusMinusExplicitTimeEstimation ? TextManagerPercentSupport.DisallowPercent : TextManagerPercentSupport.AllowPercentDefaultPercent;
            // The skip-manual option only applies in modify mode when a concrete distribution is
            // chosen, not Manual or Nondefault.
            bool SkipManualNeeded = !m_HasNewTasks && SelectedDistributionType != TaskTemplateDistributionType.Nondefault && SelectedDistributionType != TaskTemplateDistributionType.Manual;
            // In modify mode, Nondefault shows all three estimates. Otherwise the distribution
            // decides through the utility lookup.
            bool OptimisticNeeded = (!m_HasNewTasks && SelectedDistributionType == TaskTemplateDistributionType.Nondefault) || Utility.IsTaskColumnNeededByDistributionType(CustomTaskColumnNames.Optimistic, SelectedDistributionType);
            bool MostLikelyNeeded = (!m_HasNewTasks && SelectedDistributionType == TaskTemplateDistributionType.Nondefault) || Utility.IsTaskColumnNeededByDistributionType(CustomTaskColumnNames.MostLikely, SelectedDistributionType);
            bool PessimisticNeeded = (!m_HasNewTasks && SelectedDistributionType == TaskTemplateDistributionType.Nondefault) || Utility.IsTaskColumnNeededByDistributionType(CustomTaskColumnNames.Pessimistic, SelectedDistributionType);
            bool Param4Needed = Utility.IsTaskColumnNeededByDistributionType(CustomTaskColumnNames.Param4, SelectedDistributionType);
            bool Param5Needed = Utility.IsTaskColumnNeededByDistributionType(CustomTaskColumnNames.Param5, SelectedDistributionType);
            // Normal and Lognorm use the standard deviation field in place of the bottom
            // percentile, as the visibility rules below show.
            bool NormalLogNorm = SelectedDistributionType == TaskTemplateDistributionType.Normal || SelectedDistributionType == TaskTemplateDistributionType.Lognorm;
            bool ZBetaDistrib = SelectedDistributionType == TaskTemplateDistributionType.BetaGeneral;
            // Compares the previous distribution, not the new one, so BetaDistribSelected and
            // ZBetaDistrib differing means the user just switched into or out of BetaGeneral.
            bool BetaDistribSelected = m_DistributionType == TaskTemplateDistributionType.BetaGeneral;

            //  Update validation criteria on text boxes
            double Minimum;
            // Percent-of-original and explicit-time templates cannot go below 0. The remaining
            // types leave the minimum unbounded, allowing negative values.
            switch (SelectedTemplateType)
            {
               case TaskTemplateType.PercOfOriginalDuration:
               case TaskTemplateType.ExplicitTimeEstimation:
                  Minimum = 0.0;
                  break;
               default:
                  Minimum = double.NegativeInfinity;
                  break;
            }
            // Chains the fields as optimistic ≤ most likely ≤ pessimistic by passing each
            // neighbour's manager as a bound. Without a most-likely field, optimistic is bounded
            // by pessimistic directly.
            if (MostLikelyNeeded)
            {
               PalTextOptimistic.Manager.ConfigureDoubleField(Context, PalTLPLabelOptimistic.Text, eTitlePercentSupport, Minimum, PalTextMostLikely.Manager);
               // The cast to object gives both branches of the conditional a common type, since
               // one branch is a manager and the other a double.
               PalTextMostLikely.Manager.ConfigureDoubleField(Context, PalTLPLabelMostLikely.Text, eTitlePercentSupport, OptimisticNeeded ? PalTextOptimistic.Manager : (object)Minimum, PessimisticNeeded ? PalTextPessimistic.Manager : null);
               PalTextPessimistic.Manager.ConfigureDoubleField(Context, PalTLPLabelPessimistic.Text, eTitlePercentSupport, PalTextMostLikely.Manager);
            }
            else
            {
               PalTextOptimistic.Manager.ConfigureDoubleField(Context, PalTLPLabelOptimistic.Text, eTitlePercentSupport, Minimum, PessimisticNeeded ? PalTextPessimistic.Manager : null);
               PalTextMostLikely.Manager.ConfigureDoubleField(Context, PalTLPLabelMostLikely.Text, eTitlePercentSupport, null, null, false, false);
               PalTextPessimistic.Manager.ConfigureDoubleField(Context, PalTLPLabelPessimistic.Text, eTitlePercentSupport, OptimisticNeeded ? PalTextOptimistic.Manager : null);
            }
            // BetaGeneral reuses the bottom and top percentile combos for Alpha1 and Alpha2. It
            // relabels them, hides their preset drop-down buttons, disallows percent, and drops
            // the mutual bound, leaving only a minimum of 0.
            if (ZBetaDistrib)
            {
               Localizer.SetControlText(PalTLPLabelBottomPercentile, "Alpha1");
               PalCheckBottomPercentile.Text = PalTLPLabelBottomPercentile.Text;
               Localizer.SetControlText(PalTLPLabelTopPercentile, "Alpha2");
               PalCheckTopPercentile.Text = PalTLPLabelTopPercentile.Text;
               PalComboBottomPercentile.Properties.Buttons[0].Visible = false;
               PalComboBottomPercentile.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboBottomPercentile, "Alpha1"), TextManagerPercentSupport.DisallowPercent, 0, null);
               PalComboTopPercentile.Properties.Buttons[0].Visible = false;
               PalComboTopPercentile.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboTopPercentile, "Alpha2"), TextManagerPercentSupport.DisallowPercent, 0, null);

               if (!BetaDistribSelected) // N.B.: We want to write these only once at first selection
               {
                  // Example: the previous distribution was Normal and the new one is BetaGeneral.
                  // ZBetaDistrib is true and BetaDistribSelected is false, so the saved alphas
                  // replace the percentile values. A second pass while still on BetaGeneral leaves
                  // the user's edits alone.
                  PalComboBottomPercentile.Manager().WriteDoubleToControl(m_Settings.Alpha1);
                  PalComboTopPercentile.Manager().WriteDoubleToControl(m_Settings.Alpha2);
               }
            }
            else
            {
               // Leaving BetaGeneral restores the percentile captions, drop-down buttons and
               // linked 0–1 bounds set up in the constructor.
               Localizer.SetControlText(PalTLPLabelBottomPercentile);
               PalCheckBottomPercentile.Text = PalTLPLabelBottomPercentile.Text;
               Localizer.SetControlText(PalTLPLabelTopPercentile);
               PalCheckTopPercentile.Text = PalTLPLabelTopPercentile.Text;
               Localizer.SetControlText(PalTLPLabelStdDev);
               PalCheckStdDev.Text = PalTLPLabelStdDev.Text;
               PalComboBottomPercentile.Properties.Buttons[0].Visible = true;
               PalComboBottomPercentile.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboBottomPercentile), TextManagerPercentSupport.AllowPercentDefaultPercent, 0, PalComboTopPercentile.Manager());
               PalComboTopPercentile.Properties.Buttons[0].Visible = true;
               PalComboTopPercentile.Manager().ConfigureDoubleField(Context, Localizer.ValidationName(PalComboTopPercentile), TextManagerPercentSupport.AllowPercentDefaultPercent, PalComboBottomPercentile.Manager(), 1);

               if (BetaDistribSelected) // N.B.: We want to write these only once at first selection
               {
                  // Mirror case: switching from BetaGeneral to another distribution reloads the
                  // saved percentiles over the alpha values.
                  PalComboBottomPercentile.Manager().WriteDoubleToControl(m_Settings.BottomPercentile);
                  PalComboTopPercentile.Manager().WriteDoubleToControl(m_Settings.TopPercentile);
               }
            }
            // When the template type matches the saved one, the saved estimates are restored. Any
            // other type gets that type's defaults, so switching back restores the saved values.
            if (p_SetTemplateValues)
            {
               if (m_Settings.TemplateType == SelectedTemplateType)
               {
                  PalTextOptimistic.Manager.WriteDoubleToControl(m_Settings.OptimisticValue);
                  PalTextMostLikely.Manager.WriteDoubleToControl(m_Settings.MostLikelyValue);
                  PalTextPessimistic.Manager.WriteDoubleToControl(m_Settings.PessimisticValue);
               }
               else
               {
                  PalTextOptimistic.Manager.WriteDoubleToControl(TaskTemplateSettings.getDefaultOptimisticValue(SelectedTemplateType));
                  PalTextMostLikely.Manager.WriteDoubleToControl(TaskTemplateSettings.getDefaultMostLikelyValue(SelectedTemplateType));
                  PalTextPessimistic.Manager.WriteDoubleToControl(TaskTemplateSettings.getDefaultPessimisticValue(SelectedTemplateType));
               }
            }

            // Template type is only chosen when creating a model, and is fixed in the other modes.
            PalTLPLabelTaskTemplateType.Visible = PalComboTemplateType.Visible = DialogConfiguration.DisplayMode == SRAModelDefinitionDialogDisplayMode.NewModel;
            // Modify mode shows the distribution as an opt-in checkbox, and the new modes show a
            // plain label in its place.
            PalCheckDistributionType.Visible = !m_HasNewTasks;
            PalTLPLabelDistributionType.Visible = m_HasNewTasks;

            // Parameter info can only be toggled for whole-model modes, not for the NewTasks mode.
            DXCheckShowParamInfo.Enabled = DialogConfiguration.DisplayMode == SRAModelDefinitionDialogDisplayMode.NewModel || DialogConfiguration.DisplayMode == SRAModelDefinitionDialogDisplayMode.ModifyModel;
            PalTextOptimistic.Visible = OptimisticNeeded;
            PalTextMostLikely.Visible = MostLikelyNeeded;
            PalTextPessimistic.Visible = PessimisticNeeded;

            // The same label-versus-checkbox split applies to each estimate row. Exactly one of
            // the two appears, and only when that estimate is needed.
            PalTLPLabelOptimistic.Visible = m_HasNewTasks & OptimisticNeeded;
            PalTLPLabelMostLikely.Visible = m_HasNewTasks & MostLikelyNeeded;
            PalTLPLabelPessimistic.Visible = m_HasNewTasks & PessimisticNeeded;
            PalCheckOptimistic.Visible = !m_HasNewTasks & OptimisticNeeded;
            PalCheckMostLikely.Visible = !m_HasNewTasks & MostLikelyNeeded;
            PalCheckPessimistic.Visible = !m_HasNewTasks & PessimisticNeeded;

            // In modify mode the distribution combo stays disabled until its checkbox is ticked.
            // Lines below hide all parameter controls while it is disabled.
            PalComboDistributionType.Enabled = m_HasNewTasks || PalCheckDistributionType.Checked;
            PalCheckSkipManualDistributions.Enabled = PalCheckSkipManualDistributions.Visible = SkipManualNeeded && PalComboDistributionType.Enabled;

            // Enabled state matters beyond the UI: Validate only checks enabled fields, and
            // GetDialogState treats enabled fields as changed.
            PalTextOptimistic.Enabled = (m_HasNewTasks || PalCheckOptimistic.Checked) && OptimisticNeeded;
            PalTextMostLikely.Enabled = (m_HasNewTasks || PalCheckMostLikely.Checked) && MostLikelyNeeded;
            PalTextPessimistic.Enabled = (m_HasNewTasks || PalCheckPessimistic.Checked) && PessimisticNeeded;

            // Bottom percentile and standard deviation never show together: Normal and Lognorm
            // take the standard deviation, and other distributions needing parameter 4 take the
            // bottom percentile.
            PalComboBottomPercentile.Visible = Param4Needed && !NormalLogNorm && PalComboDistributionType.Enabled;
            PalComboTopPercentile.Visible = Param5Needed && PalComboDistributionType.Enabled;
            PalComboStdDev.Visible = NormalLogNorm && PalComboDistributionType.Enabled;

            PalComboBottomPercentile.Enabled = (m_HasNewTasks || PalCheckBottomPercentile.Checked) && Param4Needed && !NormalLogNorm;
            PalComboTopPercentile.Enabled = (m_HasNewTasks || PalCheckTopPercentile.Checked) && Param5Needed;
            PalComboStdDev.Enabled = (m_HasNewTasks || PalCheckStdDev.Checked) && NormalLogNorm;

            PalTLPLabelBottomPercentile.Visible = m_HasNewTasks && Param4Needed && !NormalLogNorm && PalComboDistributionType.Enabled;
            PalTLPLabelTopPercentile.Visible = m_HasNewTasks && Param5Needed && PalComboDistributionType.Enabled;
            PalTLPLabelStdDev.Visible = m_HasNewTasks && NormalLogNorm && PalComboDistributionType.Enabled;

            PalCheckBottomPercentile.Visible = !m_HasNewTasks && Param4Needed && !NormalLogNorm && PalComboDistributionType.Enabled;
            PalCheckTopPercentile.Visible = !m_HasNewTasks && Param5Needed && PalComboDistributionType.Enabled;
            PalCheckStdDev.Visible = !m_HasNewTasks && NormalLogNorm && PalComboDistributionType.Enabled;

            //  Outputs group
            PalComboCheckOutputSummaryTaskColumns.Enabled = PalCheckOutputSummaryTasks.Checked;
            PalComboCheckOutputSubTaskColumns.Enabled = PalCheckOutputSubTasks.Checked;
            PalComboCheckOutputMilestoneTaskColumns.Enabled = PalCheckOutputMilestoneTasks.Checked;

            // Columns 0 and 4 hold the modify-mode checkboxes, and columns 1 and 5 hold the
            // new-mode labels. The percent widths swap between the pairs: 45 is the two 22.5
            // widths and 20 is the two 10 widths from the designer.
            TLPAddInputs.ColumnStyles[0].Width = m_HasNewTasks ? 0 : 45;
            TLPAddInputs.ColumnStyles[1].Width = m_HasNewTasks ? 45 : 0;
            TLPAddInputs.ColumnStyles[4].Width = m_HasNewTasks ? 0 : 20;
            TLPAddInputs.ColumnStyles[5].Width = m_HasNewTasks ? 20 : 0;

            // Stored last, so the next call can detect a switch into or out of BetaGeneral.
            m_DistributionType = SelectedDistributionType;
         }
         finally
         {
            m_PreventEvents = false;
         }
      }
      // M Private implementation, including form field validation
      // ------------------------------------------------------------------------------------------------------>
      private bool Validate()
      {
         // Checks each enabled numeric field in order and stops at the first failure. In modify
         // mode it then requires at least one opted-in change and shows a message when there is
         // none. Used by OK and by the save-defaults menu item.
         var ShowParametersValue = DXCheckShowParamInfo.Checked;
         var ShowParametersChanged = ShowParametersValue != m_Settings.ShowParamInfo;

         if (PalTextOptimistic.Enabled && !PalTextOptimistic.Manager.ValidateInteractive()) return false;
         if (PalTextMostLikely.Enabled && !PalTextMostLikely.Manager.ValidateInteractive()) return false;
         if (PalTextPessimistic.Enabled && !PalTextPessimistic.Manager.ValidateInteractive()) return false;
         if (PalComboBottomPercentile.Enabled && !PalComboBottomPercentile.Manager().ValidateInteractive()) return false;
         if (PalComboTopPercentile.Enabled && !PalComboTopPercentile.Manager().ValidateInteractive()) return false;
         if (PalComboStdDev.Enabled && !PalComboStdDev.Manager().ValidateInteractive()) return false;

         // The percentile and standard deviation checkboxes are not part of this test.
         // SetDialogState also ticks them, so on their own they would always count as a change.
         if (!m_HasNewTasks && !ShowParametersChanged && !PalCheckDistributionType.Checked && !PalCheckOptimistic.Checked && !PalCheckMostLikely.Checked && !PalCheckPessimistic.Checked &&
             !PalCheckOutputSummaryTasks.Checked && !PalCheckOutputSubTasks.Checked && !PalCheckOutputMilestoneTasks.Checked)
         {
            Context.DisplayFormMessage(this, Localizer.Message("NoInputOrOutputSelected"));
            return false;
         }
         return true;
      }
      // M Implementation of public method
      // ------------------------------------------------------------------------------------------------------->
      public void SetDialogState(TaskTemplateSettings p_Settings, IEnumerable<ColumnNames> p_VisibleColumns)
      {
         // All control writes happen with events suppressed. The finally block then clears the
         // flag, stores the settings and runs one full UpdateDialog. m_Settings must be assigned
         // before that call, because UpdateDialog reads the alphas, percentiles and template
         // values from it.
         m_PreventEvents = true;
         try
         {
            DXCheckShowParamInfo.Checked = p_Settings.ShowParamInfo;
            PalComboTemplateType.SelectedIndex = (int)p_Settings.TemplateType;
            // Inverse of GetSelectedDistribution. Example in modify mode: enum value 3 becomes
            // combo index 2. Nondefault is written without the shift.
            PalComboDistributionType.SelectedIndex = (int)p_Settings.DistributionType - (m_HasNewTasks || p_Settings.DistributionType == TaskTemplateDistributionType.Nondefault ? 0 : 1);
            PalTextOptimistic.Manager.WriteDoubleToControl(p_Settings.OptimisticValue);
            PalTextMostLikely.Manager.WriteDoubleToControl(p_Settings.MostLikelyValue);
            PalTextPessimistic.Manager.WriteDoubleToControl(p_Settings.PessimisticValue);
            // The two shared combos hold alphas for BetaGeneral and percentiles otherwise,
            // matching the relabelling in UpdateDialog.
            PalComboBottomPercentile.Manager().WriteDoubleToControl(p_Settings.DistributionType == TaskTemplateDistributionType.BetaGeneral ? p_Settings.Alpha1 : p_Settings.BottomPercentile);
            PalComboTopPercentile.Manager().WriteDoubleToControl(p_Settings.DistributionType == TaskTemplateDistributionType.BetaGeneral ? p_Settings.Alpha2 : p_Settings.TopPercentile);
            PalComboStdDev.Manager().WriteDoubleToControl(p_Settings.StandardDeviation);
            PalCheckSkipManualDistributions.Checked = p_Settings.SkipManualDistributions;

            // These parameter checkboxes start ticked, so parameters are editable as soon as the
            // distribution checkbox is ticked.
            PalCheckBottomPercentile.Checked = PalCheckTopPercentile.Checked = PalCheckStdDev.Checked = true;

            // Modify mode starts with no outputs selected. The new modes start with the saved
            // choices.
            PalCheckOutputSummaryTasks.Checked = m_HasNewTasks ? p_Settings.OutputSummaryTasks : false;
            PalCheckOutputSubTasks.Checked = m_HasNewTasks ? p_Settings.OutputSubTasks : false;
            PalCheckOutputMilestoneTasks.Checked = m_HasNewTasks ? p_Settings.OutputMilestoneTasks : false;

            PalComboCheckOutputSummaryTaskColumns.Properties.Items.Clear();
            // Each column list is rebuilt from the settings dictionary. The bool sets the check
            // state, and a column is enabled only if it is among p_VisibleColumns.
            foreach (KeyValuePair<ColumnNames, bool> DisplayedColumn in p_Settings.OutputSummaryTaskColumns)
            {
               PalComboCheckOutputSummaryTaskColumns.Properties.Items.Add(DisplayedColumn.Key, Utility.LocalizeEnumType(Context, DisplayedColumn.Key), DisplayedColumn.Value ? CheckState.Checked : CheckState.Unchecked, p_VisibleColumns.Contains(DisplayedColumn.Key));
            }
            PalComboCheckOutputSubTaskColumns.Properties.Items.Clear();
            foreach (KeyValuePair<ColumnNames, bool> DisplayedColumn in p_Settings.OutputSubTaskColumns)
            {
               PalComboCheckOutputSubTaskColumns.Properties.Items.Add(DisplayedColumn.Key, Utility.LocalizeEnumType(Context, DisplayedColumn.Key), DisplayedColumn.Value ? CheckState.Checked : CheckState.Unchecked, p_VisibleColumns.Contains(DisplayedColumn.Key));
            }
            PalComboCheckOutputMilestoneTaskColumns.Properties.Items.Clear();
            foreach (KeyValuePair<ColumnNames, bool> DisplayedColumn in p_Settings.OutputMilestoneTaskColumns)
            {
               PalComboCheckOutputMilestoneTaskColumns.Properties.Items.Add(DisplayedColumn.Key, Utility.LocalizeEnumType(Context, DisplayedColumn.Key), DisplayedColumn.Value ? CheckState.Checked : CheckState.Unchecked, p_VisibleColumns.Contains(DisplayedColumn.Key));
            }
         }
         finally
         {
            m_PreventEvents = false;

            m_Settings = p_Settings;
            UpdateDialog(p_SetTemplateValues: true);
         }
      }
      // M Implementation of public method
      // ------------------------------------------------------------------------------------------------------->
      public void GetDialogState(TaskTemplateSettings p_Settings)
      {
         // Writes back into p_Settings. Each "Changed" flag comes from whether the control is
         // enabled, not from comparing values, so in the new modes every needed field is reported
         // as changed.
         var TemplateType = (TaskTemplateType)PalComboTemplateType.SelectedIndex;
         // Compared against the settings stored by SetDialogState, which must already have run.
         var TemplateTypeChanged = TemplateType != m_Settings.TemplateType;
         var IsBetaDistribution = GetSelectedDistribution() == TaskTemplateDistributionType.BetaGeneral;

         p_Settings.ShowParamInfoChanged = DXCheckShowParamInfo.Checked != m_Settings.ShowParamInfo;
         p_Settings.DistributionTypeChanged = PalComboDistributionType.Enabled;
         p_Settings.OptimisticValueChanged = PalTextOptimistic.Enabled;
         p_Settings.MostLikelyValueChanged = PalTextMostLikely.Enabled;
         p_Settings.PessimisticValueChanged = PalTextPessimistic.Enabled;
         // Beta routes the shared combos to Alpha1 and Alpha2, and every other distribution routes
         // them to the percentiles. Exactly one pair of flags can be set.
         p_Settings.BottomPercentileChanged = !IsBetaDistribution && PalComboBottomPercentile.Enabled;
         p_Settings.TopPercentileChanged = !IsBetaDistribution && PalComboTopPercentile.Enabled; 
         p_Settings.Alpha1Changed = IsBetaDistribution && PalComboBottomPercentile.Enabled;
         p_Settings.Alpha2Changed = IsBetaDistribution && PalComboTopPercentile.Enabled;
         p_Settings.StandardDeviationChanged = PalComboStdDev.Enabled;
         p_Settings.ShowParamInfo = DXCheckShowParamInfo.Checked;

         if (TemplateTypeChanged) p_Settings.TemplateType = TemplateType;
         if (p_Settings.DistributionTypeChanged) p_Settings.DistributionType = GetSelectedDistribution();
         // A changed template type forces all three estimates to be re-read even when their fields
         // are disabled, because UpdateDialog loaded values for the new type.
         if (p_Settings.OptimisticValueChanged || TemplateTypeChanged) p_Settings.OptimisticValue = PalTextOptimistic.Manager.ReadDoubleFromControl();
         if (p_Settings.MostLikelyValueChanged || TemplateTypeChanged) p_Settings.MostLikelyValue = PalTextMostLikely.Manager.ReadDoubleFromControl();
         if (p_Settings.PessimisticValueChanged || TemplateTypeChanged) p_Settings.PessimisticValue = PalTextPessimistic.Manager.ReadDoubleFromControl();
         if (p_Settings.BottomPercentileChanged) p_Settings.BottomPercentile = PalComboBottomPercentile.Manager().ReadDoubleFromControl();
         if (p_Settings.TopPercentileChanged) p_Settings.TopPercentile = PalComboTopPercentile.Manager().ReadDoubleFromControl();
         if (p_Settings.Alpha1Changed) p_Settings.Alpha1 = PalComboBottomPercentile.Manager().ReadDoubleFromControl();
         if (p_Settings.Alpha2Changed) p_Settings.Alpha2 = PalComboTopPercentile.Manager().ReadDoubleFromControl();
         if (p_Settings.StandardDeviationChanged) p_Settings.StandardDeviation = PalComboStdDev.Manager().ReadDoubleFromControl();

         // The skip-manual choice is kept unchanged unless its checkbox was visible and enabled.
         if (PalCheckSkipManualDistributions.Enabled) p_Settings.SkipManualDistributions = PalCheckSkipManualDistributions.Checked;

         p_Settings.OutputSummaryTasks = PalCheckOutputSummaryTasks.Checked;
         p_Settings.OutputSubTasks = PalCheckOutputSubTasks.Checked;
         p_Settings.OutputMilestoneTasks = PalCheckOutputMilestoneTasks.Checked;

         // Column selections are copied only for task kinds ticked for output. Unticked kinds keep
         // their previous dictionaries untouched.
         if (p_Settings.OutputSummaryTasks) foreach (CheckedListBoxItem OutputItem in PalComboCheckOutputSummaryTaskColumns.Properties.Items) { p_Settings.OutputSummaryTaskColumns[(ColumnNames)OutputItem.Value] = OutputItem.CheckState == CheckState.Checked; }
         if (p_Settings.OutputSubTasks) foreach (CheckedListBoxItem OutputItem in PalComboCheckOutputSubTaskColumns.Properties.Items) { p_Settings.OutputSubTaskColumns[(ColumnNames)OutputItem.Value] = OutputItem.CheckState == CheckState.Checked; }
         if (p_Settings.OutputMilestoneTasks) foreach (CheckedListBoxItem OutputItem in PalComboCheckOutputMilestoneTaskColumns.Properties.Items) { p_Settings.OutputMilestoneTaskColumns[(ColumnNames)OutputItem.Value] = OutputItem.CheckState == CheckState.Checked; }
      }
      // M Private implementation, distribution as of type enumeration
      // ------------------------------------------------------------------------------------------------------>
      private TaskTemplateDistributionType GetSelectedDistribution()
      {
         // Example: in modify mode the list has one entry fewer at the front, so combo index 0
         // maps to enum value 1 and index 2 to value 3. The new modes map indexes one to one.
         return (TaskTemplateDistributionType)(PalComboDistributionType.SelectedIndex + (m_HasNewTasks ? 0 : 1));
      }
      // M Implementation of Help, OK and Cancel processing
      // ------------------------------------------------------------------------------------------------------>
      protected override void OnHelpClick(object sender, EventArgs e)
      {
         // NewTasks shares the model-definition help topic with NewModel. An unknown mode throws.
         switch (DialogConfiguration.DisplayMode)
         {
            case SRAModelDefinitionDialogDisplayMode.NewModel:
               Context.DisplayHelp(HelpContext.SRA_ModelDefinitionDialog);
               break;

            case SRAModelDefinitionDialogDisplayMode.ModifyModel:
               Context.DisplayHelp(HelpContext.SRA_ModifyModelDialog);
               break;

            case SRAModelDefinitionDialogDisplayMode.NewTasks:
               Context.DisplayHelp(HelpContext.SRA_ModelDefinitionDialog);
               break;

            default:
               throw new ArgumentOutOfRangeException("DisplayMode");
         }
      }

      /// <summary>
      /// DialogResult.None keeps the dialog open after a failed validation, so the user can correct
      /// the fields.
      /// </summary>
      protected override void OnOKClick(object sender, EventArgs e)
      {
         DialogResult = Validate() ? DialogResult.OK : DialogResult.None;
      }
      // M Callbacks from combo boxes to keep the dialog interface updated
      // ------------------------------------------------------------------------------------------------------>
      private void DXMenuItemSetDefaults_Click(Object sender, EventArgs e)
      {
         // Defaults are saved only from valid input. The consumer reads the values from the dialog
         // in its handler.
         if (!Validate()) return;

         SetAsDefaults?.Invoke(sender, e);
      }

      private void DXMenuItemResetDefaults_Click(Object sender, EventArgs e)
      {
         ResetToDefaults?.Invoke(sender, e);
      }

      /// <summary>
      /// Template type changes reload the estimate values (saved or default). The other handlers
      /// below only refresh the layout.
      /// </summary>
      private void PalComboTemplateType_SelectedIndexChanged(object sender, EventArgs e)
      {
         UpdateDialog(p_SetTemplateValues: true);
      }

      /// <summary>
      /// Also rebinds the shared bottom and top combos when switching into or out of BetaGeneral.
      /// </summary>
      private void PalComboDistributionType_SelectedIndexChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckOutputSummaryTasks_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckOutputSubTasks_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckOutputMilestoneTasks_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckDistributionType_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckOptimistic_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckMostLikely_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckPessimistic_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckBottomPercentile_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckStdDev_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      private void PalCheckTopPercentile_CheckedChanged(object sender, EventArgs e)
      {
         UpdateDialog();
      }

      /// <summary>
      /// Releases designer components, then lets the base dialog dispose its own parts.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
         if (disposing && components != null)
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Designer-generated layout. TLPAddInputs is a 7-column grid whose columns 0, 1, 4 and 5 are
      /// resized at run time by UpdateDialog, and the checkbox and combo change events are wired
      /// here to handlers that run UpdateDialog.
      /// </summary>
      private void InitializeComponent()
      {
         this.TableLayoutOuter = new System.Windows.Forms.TableLayoutPanel();
         this.PalGroupAddInputs = new Galvator.DT.CoreUI.PalGroupControl();
         this.TLPAddInputs = new System.Windows.Forms.TableLayoutPanel();
         this.DXCheckShowParamInfo = new DevExpress.XtraEditors.CheckEdit();
         this.PalCheckTopPercentile = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckStdDev = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckBottomPercentile = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckPessimistic = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckMostLikely = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckOptimistic = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalComboStdDev = new Galvator.DT.CoreUI.PalComboEdit();
         this.PalTLPLabelStdDev = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalComboTopPercentile = new Galvator.DT.CoreUI.PalComboEdit();
         this.PalComboBottomPercentile = new Galvator.DT.CoreUI.PalComboEdit();
         this.PalTLPLabelTopPercentile = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTLPLabelBottomPercentile = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTextPessimistic = new Galvator.DT.CoreUI.PalTextEdit();
         this.PalTLPLabelPessimistic = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTextMostLikely = new Galvator.DT.CoreUI.PalTextEdit();
         this.PalTLPLabelMostLikely = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTextOptimistic = new Galvator.DT.CoreUI.PalTextEdit();
         this.PalComboTemplateType = new Galvator.DT.CoreUI.PalComboEdit();
         this.PalTLPLabelTaskTemplateType = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTLPLabelDistributionType = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTLPLabelOptimistic = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalComboDistributionType = new Galvator.DT.CoreUI.PalComboEdit();
         this.PalCheckSkipManualDistributions = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckDistributionType = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalGroupAddOutputs = new Galvator.DT.CoreUI.PalGroupControl();
         this.TLPanelSelection = new System.Windows.Forms.TableLayoutPanel();
         this.PalTLPLabelForColumns3 = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTLPLabelForColumns2 = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalTLPLabelForColumns = new Galvator.DT.CoreUI.PalTLPLabel();
         this.PalComboCheckOutputMilestoneTaskColumns = new Galvator.DT.CoreUI.PalCheckedComboBoxEdit();
         this.PalComboCheckOutputSubTaskColumns = new Galvator.DT.CoreUI.PalCheckedComboBoxEdit();
         this.PalCheckOutputMilestoneTasks = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckOutputSubTasks = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalCheckOutputSummaryTasks = new Galvator.DT.CoreUI.PalTLPCheckEdit();
         this.PalComboCheckOutputSummaryTaskColumns = new Galvator.DT.CoreUI.PalCheckedComboBoxEdit();
         this.DXDropDownButtonDefaults = new DevExpress.XtraEditors.DropDownButton();
         this.DXPanelSeparator3 = new DevExpress.XtraEditors.PanelControl();
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
         this.DXPanelBottom.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
         this.DXPanelMain.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
         this.DXPanelRoot.SuspendLayout();
         this.TableLayoutOuter.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.PalGroupAddInputs)).BeginInit();
         this.PalGroupAddInputs.SuspendLayout();
         this.TLPAddInputs.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.DXCheckShowParamInfo.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckTopPercentile.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckStdDev.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckBottomPercentile.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckPessimistic.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckMostLikely.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOptimistic.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboStdDev.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboTopPercentile.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboBottomPercentile.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalTextPessimistic.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalTextMostLikely.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalTextOptimistic.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboTemplateType.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboDistributionType.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckSkipManualDistributions.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckDistributionType.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalGroupAddOutputs)).BeginInit();
         this.PalGroupAddOutputs.SuspendLayout();
         this.TLPanelSelection.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputMilestoneTaskColumns.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSubTaskColumns.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputMilestoneTasks.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSubTasks.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSummaryTasks.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSummaryTaskColumns.Properties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).BeginInit();
         this.SuspendLayout();
         // 
         // DXPanelBottom
         // 
         this.DXPanelBottom.Controls.Add(this.DXDropDownButtonDefaults);
         this.DXPanelBottom.Controls.Add(this.DXPanelSeparator3);
         this.DXPanelBottom.Location = new System.Drawing.Point(5, 329);
         this.DXPanelBottom.Margin = new System.Windows.Forms.Padding(6);
         this.DXPanelBottom.Size = new System.Drawing.Size(538, 24);
         this.DXPanelBottom.TabIndex = 53;
         this.DXPanelBottom.Controls.SetChildIndex(this.DXPanelSeparator3, 0);
         this.DXPanelBottom.Controls.SetChildIndex(this.DXDropDownButtonDefaults, 0);
         // 
         // DXPanelMain
         // 
         this.DXPanelMain.Controls.Add(this.TableLayoutOuter);
         this.DXPanelMain.Margin = new System.Windows.Forms.Padding(6);
         this.DXPanelMain.Size = new System.Drawing.Size(538, 319);
         // 
         // DXPanelRoot
         // 
         this.DXPanelRoot.Margin = new System.Windows.Forms.Padding(12);
         this.DXPanelRoot.Size = new System.Drawing.Size(548, 358);
         // 
         // TableLayoutOuter
         // 
         this.TableLayoutOuter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
         this.TableLayoutOuter.ColumnCount = 1;
         this.TableLayoutOuter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
         this.TableLayoutOuter.Controls.Add(this.PalGroupAddInputs, 0, 0);
         this.TableLayoutOuter.Controls.Add(this.PalGroupAddOutputs, 0, 1);
         this.TableLayoutOuter.Dock = System.Windows.Forms.DockStyle.Fill;
         this.TableLayoutOuter.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize;
         this.TableLayoutOuter.Location = new System.Drawing.Point(0, 0);
         this.TableLayoutOuter.Name = "TableLayoutOuter";
         this.TableLayoutOuter.RowCount = 3;
         this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TableLayoutOuter.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TableLayoutOuter.Size = new System.Drawing.Size(538, 319);
         this.TableLayoutOuter.TabIndex = 3;
         // 
         // PalGroupAddInputs
         // 
         this.PalGroupAddInputs.AutoSize = true;
         this.PalGroupAddInputs.Controls.Add(this.TLPAddInputs);
         this.PalGroupAddInputs.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
         this.PalGroupAddInputs.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalGroupAddInputs.Location = new System.Drawing.Point(0, 0);
         this.PalGroupAddInputs.Margin = new System.Windows.Forms.Padding(0);
         this.PalGroupAddInputs.Name = "PalGroupAddInputs";
         this.PalGroupAddInputs.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
         this.PalGroupAddInputs.Size = new System.Drawing.Size(538, 196);
         this.PalGroupAddInputs.TabIndex = 4;
         this.PalGroupAddInputs.Text = "Add Inputs";
         // 
         // TLPAddInputs
         // 
         this.TLPAddInputs.AutoSize = true;
         this.TLPAddInputs.ColumnCount = 7;
         this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.5F));
         this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.5F));
         this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
         this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 2.5F));
         this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10F));
         this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10F));
         this.TLPAddInputs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5F));
         this.TLPAddInputs.Controls.Add(this.DXCheckShowParamInfo, 0, 5);
         this.TLPAddInputs.Controls.Add(this.PalCheckTopPercentile, 4, 4);
         this.TLPAddInputs.Controls.Add(this.PalCheckStdDev, 4, 3);
         this.TLPAddInputs.Controls.Add(this.PalCheckBottomPercentile, 4, 2);
         this.TLPAddInputs.Controls.Add(this.PalCheckPessimistic, 0, 4);
         this.TLPAddInputs.Controls.Add(this.PalCheckMostLikely, 0, 3);
         this.TLPAddInputs.Controls.Add(this.PalCheckOptimistic, 0, 2);
         this.TLPAddInputs.Controls.Add(this.PalComboStdDev, 6, 3);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelStdDev, 5, 3);
         this.TLPAddInputs.Controls.Add(this.PalComboTopPercentile, 6, 4);
         this.TLPAddInputs.Controls.Add(this.PalComboBottomPercentile, 6, 2);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelTopPercentile, 5, 4);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelBottomPercentile, 5, 2);
         this.TLPAddInputs.Controls.Add(this.PalTextPessimistic, 2, 4);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelPessimistic, 1, 4);
         this.TLPAddInputs.Controls.Add(this.PalTextMostLikely, 2, 3);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelMostLikely, 1, 3);
         this.TLPAddInputs.Controls.Add(this.PalTextOptimistic, 2, 2);
         this.TLPAddInputs.Controls.Add(this.PalComboTemplateType, 2, 0);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelTaskTemplateType, 1, 0);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelDistributionType, 1, 1);
         this.TLPAddInputs.Controls.Add(this.PalTLPLabelOptimistic, 1, 2);
         this.TLPAddInputs.Controls.Add(this.PalComboDistributionType, 2, 1);
         this.TLPAddInputs.Controls.Add(this.PalCheckSkipManualDistributions, 4, 1);
         this.TLPAddInputs.Controls.Add(this.PalCheckDistributionType, 0, 1);
         this.TLPAddInputs.Dock = System.Windows.Forms.DockStyle.Fill;
         this.TLPAddInputs.Location = new System.Drawing.Point(9, 28);
         this.TLPAddInputs.Name = "TLPAddInputs";
         this.TLPAddInputs.RowCount = 6;
         this.TLPAddInputs.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPAddInputs.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPAddInputs.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPAddInputs.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPAddInputs.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPAddInputs.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPAddInputs.Size = new System.Drawing.Size(520, 161);
         this.TLPAddInputs.TabIndex = 5;
         // 
         // DXCheckShowParamInfo
         // 
         this.TLPAddInputs.SetColumnSpan(this.DXCheckShowParamInfo, 4);
         this.DXCheckShowParamInfo.Dock = System.Windows.Forms.DockStyle.Fill;
         this.DXCheckShowParamInfo.Location = new System.Drawing.Point(0, 138);
         this.DXCheckShowParamInfo.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.DXCheckShowParamInfo.Name = "DXCheckShowParamInfo";
         this.DXCheckShowParamInfo.Properties.Caption = "S&how Param Info";
         this.DXCheckShowParamInfo.Size = new System.Drawing.Size(348, 20);
         this.DXCheckShowParamInfo.TabIndex = 38;
         // 
         // PalCheckTopPercentile
         // 
         this.PalCheckTopPercentile.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckTopPercentile.Location = new System.Drawing.Point(351, 111);
         this.PalCheckTopPercentile.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckTopPercentile.Name = "PalCheckTopPercentile";
         this.PalCheckTopPercentile.Properties.Caption = "Percentile";
         this.PalCheckTopPercentile.Size = new System.Drawing.Size(49, 20);
         this.PalCheckTopPercentile.TabIndex = 34;
         this.PalCheckTopPercentile.CheckedChanged += new System.EventHandler(this.PalCheckTopPercentile_CheckedChanged);
         // 
         // PalCheckStdDev
         // 
         this.PalCheckStdDev.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckStdDev.Location = new System.Drawing.Point(351, 84);
         this.PalCheckStdDev.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckStdDev.Name = "PalCheckStdDev";
         this.PalCheckStdDev.Properties.Caption = "Std. Deviation";
         this.PalCheckStdDev.Size = new System.Drawing.Size(49, 20);
         this.PalCheckStdDev.TabIndex = 26;
         this.PalCheckStdDev.CheckedChanged += new System.EventHandler(this.PalCheckStdDev_CheckedChanged);
         // 
         // PalCheckBottomPercentile
         // 
         this.PalCheckBottomPercentile.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckBottomPercentile.Location = new System.Drawing.Point(351, 57);
         this.PalCheckBottomPercentile.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckBottomPercentile.Name = "PalCheckBottomPercentile";
         this.PalCheckBottomPercentile.Properties.Caption = "Percentile";
         this.PalCheckBottomPercentile.Size = new System.Drawing.Size(49, 20);
         this.PalCheckBottomPercentile.TabIndex = 18;
         this.PalCheckBottomPercentile.CheckedChanged += new System.EventHandler(this.PalCheckBottomPercentile_CheckedChanged);
         // 
         // PalCheckPessimistic
         // 
         this.PalCheckPessimistic.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckPessimistic.Location = new System.Drawing.Point(0, 111);
         this.PalCheckPessimistic.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckPessimistic.Name = "PalCheckPessimistic";
         this.PalCheckPessimistic.Properties.Caption = "&Pessimistic";
         this.PalCheckPessimistic.Size = new System.Drawing.Size(114, 20);
         this.PalCheckPessimistic.TabIndex = 30;
         this.PalCheckPessimistic.CheckedChanged += new System.EventHandler(this.PalCheckPessimistic_CheckedChanged);
         // 
         // PalCheckMostLikely
         // 
         this.PalCheckMostLikely.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckMostLikely.Location = new System.Drawing.Point(0, 84);
         this.PalCheckMostLikely.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckMostLikely.Name = "PalCheckMostLikely";
         this.PalCheckMostLikely.Properties.Caption = "&Most Likely";
         this.PalCheckMostLikely.Size = new System.Drawing.Size(114, 20);
         this.PalCheckMostLikely.TabIndex = 22;
         this.PalCheckMostLikely.CheckedChanged += new System.EventHandler(this.PalCheckMostLikely_CheckedChanged);
         // 
         // PalCheckOptimistic
         // 
         this.PalCheckOptimistic.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckOptimistic.Location = new System.Drawing.Point(0, 57);
         this.PalCheckOptimistic.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckOptimistic.Name = "PalCheckOptimistic";
         this.PalCheckOptimistic.Properties.Caption = "&Optimistic";
         this.PalCheckOptimistic.Size = new System.Drawing.Size(114, 20);
         this.PalCheckOptimistic.TabIndex = 14;
         this.PalCheckOptimistic.CheckedChanged += new System.EventHandler(this.PalCheckOptimistic_CheckedChanged);
         // 
         // PalComboStdDev
         // 
         this.PalComboStdDev.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalComboStdDev.Location = new System.Drawing.Point(458, 83);
         this.PalComboStdDev.Name = "PalComboStdDev";
         this.PalComboStdDev.Properties.AutoComplete = false;
         this.PalComboStdDev.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboStdDev.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
         this.PalComboStdDev.Size = new System.Drawing.Size(59, 20);
         this.PalComboStdDev.TabIndex = 28;
         // 
         // PalTLPLabelStdDev
         // 
         this.PalTLPLabelStdDev.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelStdDev.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelStdDev.Location = new System.Drawing.Point(406, 86);
         this.PalTLPLabelStdDev.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelStdDev.Name = "PalTLPLabelStdDev";
         this.PalTLPLabelStdDev.Size = new System.Drawing.Size(46, 18);
         this.PalTLPLabelStdDev.TabIndex = 27;
         this.PalTLPLabelStdDev.Text = "Std. De&viation";
         // 
         // PalComboTopPercentile
         // 
         this.PalComboTopPercentile.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalComboTopPercentile.Location = new System.Drawing.Point(458, 110);
         this.PalComboTopPercentile.Name = "PalComboTopPercentile";
         this.PalComboTopPercentile.Properties.AutoComplete = false;
         this.PalComboTopPercentile.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboTopPercentile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
         this.PalComboTopPercentile.Size = new System.Drawing.Size(59, 20);
         this.PalComboTopPercentile.TabIndex = 36;
         // 
         // PalComboBottomPercentile
         // 
         this.PalComboBottomPercentile.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalComboBottomPercentile.Location = new System.Drawing.Point(458, 56);
         this.PalComboBottomPercentile.Name = "PalComboBottomPercentile";
         this.PalComboBottomPercentile.Properties.AutoComplete = false;
         this.PalComboBottomPercentile.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboBottomPercentile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
         this.PalComboBottomPercentile.Size = new System.Drawing.Size(59, 20);
         this.PalComboBottomPercentile.TabIndex = 20;
         // 
         // PalTLPLabelTopPercentile
         // 
         this.PalTLPLabelTopPercentile.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelTopPercentile.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelTopPercentile.Location = new System.Drawing.Point(406, 113);
         this.PalTLPLabelTopPercentile.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelTopPercentile.Name = "PalTLPLabelTopPercentile";
         this.PalTLPLabelTopPercentile.Size = new System.Drawing.Size(46, 18);
         this.PalTLPLabelTopPercentile.TabIndex = 35;
         this.PalTLPLabelTopPercentile.Text = "Per&centile";
         // 
         // PalTLPLabelBottomPercentile
         // 
         this.PalTLPLabelBottomPercentile.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelBottomPercentile.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelBottomPercentile.Location = new System.Drawing.Point(406, 59);
         this.PalTLPLabelBottomPercentile.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelBottomPercentile.Name = "PalTLPLabelBottomPercentile";
         this.PalTLPLabelBottomPercentile.Size = new System.Drawing.Size(46, 18);
         this.PalTLPLabelBottomPercentile.TabIndex = 19;
         this.PalTLPLabelBottomPercentile.Text = "P&ercentile";
         // 
         // PalTextPessimistic
         // 
         this.PalTextPessimistic.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalTextPessimistic.Location = new System.Drawing.Point(237, 110);
         this.PalTextPessimistic.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
         this.PalTextPessimistic.Name = "PalTextPessimistic";
         this.PalTextPessimistic.Size = new System.Drawing.Size(101, 20);
         this.PalTextPessimistic.TabIndex = 32;
         // 
         // PalTLPLabelPessimistic
         // 
         this.PalTLPLabelPessimistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelPessimistic.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelPessimistic.Location = new System.Drawing.Point(120, 113);
         this.PalTLPLabelPessimistic.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelPessimistic.Name = "PalTLPLabelPessimistic";
         this.PalTLPLabelPessimistic.Size = new System.Drawing.Size(111, 18);
         this.PalTLPLabelPessimistic.TabIndex = 31;
         this.PalTLPLabelPessimistic.Text = "&Pessimistic";
         // 
         // PalTextMostLikely
         // 
         this.PalTextMostLikely.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalTextMostLikely.Location = new System.Drawing.Point(237, 83);
         this.PalTextMostLikely.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
         this.PalTextMostLikely.Name = "PalTextMostLikely";
         this.PalTextMostLikely.Size = new System.Drawing.Size(101, 20);
         this.PalTextMostLikely.TabIndex = 24;
         // 
         // PalTLPLabelMostLikely
         // 
         this.PalTLPLabelMostLikely.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelMostLikely.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelMostLikely.Location = new System.Drawing.Point(120, 86);
         this.PalTLPLabelMostLikely.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelMostLikely.Name = "PalTLPLabelMostLikely";
         this.PalTLPLabelMostLikely.Size = new System.Drawing.Size(111, 18);
         this.PalTLPLabelMostLikely.TabIndex = 23;
         this.PalTLPLabelMostLikely.Text = "&Most Likely";
         // 
         // PalTextOptimistic
         // 
         this.PalTextOptimistic.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalTextOptimistic.Location = new System.Drawing.Point(237, 56);
         this.PalTextOptimistic.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
         this.PalTextOptimistic.Name = "PalTextOptimistic";
         this.PalTextOptimistic.Size = new System.Drawing.Size(101, 20);
         this.PalTextOptimistic.TabIndex = 16;
         // 
         // PalComboTemplateType
         // 
         this.TLPAddInputs.SetColumnSpan(this.PalComboTemplateType, 5);
         this.PalComboTemplateType.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalComboTemplateType.Location = new System.Drawing.Point(237, 3);
         this.PalComboTemplateType.Name = "PalComboTemplateType";
         this.PalComboTemplateType.Properties.AutoComplete = false;
         this.PalComboTemplateType.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboTemplateType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
         this.PalComboTemplateType.Size = new System.Drawing.Size(280, 20);
         this.PalComboTemplateType.TabIndex = 7;
         this.PalComboTemplateType.SelectedIndexChanged += new System.EventHandler(this.PalComboTemplateType_SelectedIndexChanged);
         // 
         // PalTLPLabelTaskTemplateType
         // 
         this.PalTLPLabelTaskTemplateType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelTaskTemplateType.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelTaskTemplateType.Location = new System.Drawing.Point(120, 6);
         this.PalTLPLabelTaskTemplateType.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelTaskTemplateType.Name = "PalTLPLabelTaskTemplateType";
         this.PalTLPLabelTaskTemplateType.Size = new System.Drawing.Size(111, 17);
         this.PalTLPLabelTaskTemplateType.TabIndex = 6;
         this.PalTLPLabelTaskTemplateType.Text = "&Write Duration Uncertainty Based on";
         // 
         // PalTLPLabelDistributionType
         // 
         this.PalTLPLabelDistributionType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelDistributionType.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelDistributionType.Location = new System.Drawing.Point(120, 32);
         this.PalTLPLabelDistributionType.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelDistributionType.Name = "PalTLPLabelDistributionType";
         this.PalTLPLabelDistributionType.Size = new System.Drawing.Size(111, 18);
         this.PalTLPLabelDistributionType.TabIndex = 10;
         this.PalTLPLabelDistributionType.Text = "&Distribution";
         // 
         // PalTLPLabelOptimistic
         // 
         this.PalTLPLabelOptimistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelOptimistic.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelOptimistic.Location = new System.Drawing.Point(120, 59);
         this.PalTLPLabelOptimistic.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelOptimistic.Name = "PalTLPLabelOptimistic";
         this.PalTLPLabelOptimistic.Size = new System.Drawing.Size(111, 18);
         this.PalTLPLabelOptimistic.TabIndex = 15;
         this.PalTLPLabelOptimistic.Text = "&Optimistic";
         // 
         // PalComboDistributionType
         // 
         this.PalComboDistributionType.Dock = System.Windows.Forms.DockStyle.Top;
         this.PalComboDistributionType.Location = new System.Drawing.Point(237, 29);
         this.PalComboDistributionType.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
         this.PalComboDistributionType.Name = "PalComboDistributionType";
         this.PalComboDistributionType.Properties.AutoComplete = false;
         this.PalComboDistributionType.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboDistributionType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
         this.PalComboDistributionType.Size = new System.Drawing.Size(101, 20);
         this.PalComboDistributionType.TabIndex = 11;
         this.PalComboDistributionType.SelectedIndexChanged += new System.EventHandler(this.PalComboDistributionType_SelectedIndexChanged);
         // 
         // PalCheckSkipManualDistributions
         // 
         this.TLPAddInputs.SetColumnSpan(this.PalCheckSkipManualDistributions, 3);
         this.PalCheckSkipManualDistributions.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckSkipManualDistributions.Location = new System.Drawing.Point(351, 30);
         this.PalCheckSkipManualDistributions.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckSkipManualDistributions.Name = "PalCheckSkipManualDistributions";
         this.PalCheckSkipManualDistributions.Properties.Caption = "S&kip Manual Distributions";
         this.PalCheckSkipManualDistributions.Size = new System.Drawing.Size(166, 20);
         this.PalCheckSkipManualDistributions.TabIndex = 13;
         // 
         // PalCheckDistributionType
         // 
         this.PalCheckDistributionType.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckDistributionType.Location = new System.Drawing.Point(0, 30);
         this.PalCheckDistributionType.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckDistributionType.Name = "PalCheckDistributionType";
         this.PalCheckDistributionType.Properties.Caption = "&Distribution";
         this.PalCheckDistributionType.Size = new System.Drawing.Size(114, 20);
         this.PalCheckDistributionType.TabIndex = 9;
         this.PalCheckDistributionType.CheckedChanged += new System.EventHandler(this.PalCheckDistributionType_CheckedChanged);
         // 
         // PalGroupAddOutputs
         // 
         this.PalGroupAddOutputs.AutoSize = true;
         this.PalGroupAddOutputs.Controls.Add(this.TLPanelSelection);
         this.PalGroupAddOutputs.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
         this.PalGroupAddOutputs.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalGroupAddOutputs.Location = new System.Drawing.Point(0, 206);
         this.PalGroupAddOutputs.Margin = new System.Windows.Forms.Padding(0, 10, 0, 0);
         this.PalGroupAddOutputs.Name = "PalGroupAddOutputs";
         this.PalGroupAddOutputs.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
         this.PalGroupAddOutputs.Size = new System.Drawing.Size(538, 116);
         this.PalGroupAddOutputs.TabIndex = 39;
         this.PalGroupAddOutputs.Text = "Add Outputs";
         // 
         // TLPanelSelection
         // 
         this.TLPanelSelection.AutoSize = true;
         this.TLPanelSelection.ColumnCount = 3;
         this.TLPanelSelection.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
         this.TLPanelSelection.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
         this.TLPanelSelection.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55F));
         this.TLPanelSelection.Controls.Add(this.PalTLPLabelForColumns3, 1, 2);
         this.TLPanelSelection.Controls.Add(this.PalTLPLabelForColumns2, 1, 1);
         this.TLPanelSelection.Controls.Add(this.PalTLPLabelForColumns, 1, 0);
         this.TLPanelSelection.Controls.Add(this.PalComboCheckOutputMilestoneTaskColumns, 2, 2);
         this.TLPanelSelection.Controls.Add(this.PalComboCheckOutputSubTaskColumns, 2, 1);
         this.TLPanelSelection.Controls.Add(this.PalCheckOutputMilestoneTasks, 0, 2);
         this.TLPanelSelection.Controls.Add(this.PalCheckOutputSubTasks, 0, 1);
         this.TLPanelSelection.Controls.Add(this.PalCheckOutputSummaryTasks, 0, 0);
         this.TLPanelSelection.Controls.Add(this.PalComboCheckOutputSummaryTaskColumns, 2, 0);
         this.TLPanelSelection.Dock = System.Windows.Forms.DockStyle.Fill;
         this.TLPanelSelection.Location = new System.Drawing.Point(9, 28);
         this.TLPanelSelection.Name = "TLPanelSelection";
         this.TLPanelSelection.RowCount = 3;
         this.TLPanelSelection.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPanelSelection.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPanelSelection.RowStyles.Add(new System.Windows.Forms.RowStyle());
         this.TLPanelSelection.Size = new System.Drawing.Size(520, 81);
         this.TLPanelSelection.TabIndex = 40;
         // 
         // PalTLPLabelForColumns3
         // 
         this.PalTLPLabelForColumns3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelForColumns3.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelForColumns3.Location = new System.Drawing.Point(133, 60);
         this.PalTLPLabelForColumns3.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelForColumns3.Name = "PalTLPLabelForColumns3";
         this.PalTLPLabelForColumns3.Size = new System.Drawing.Size(98, 18);
         this.PalTLPLabelForColumns3.TabIndex = 50;
         this.PalTLPLabelForColumns3.Text = "For Columns";
         this.PalTLPLabelForColumns3.UseMnemonic = false;
         // 
         // PalTLPLabelForColumns2
         // 
         this.PalTLPLabelForColumns2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelForColumns2.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelForColumns2.Location = new System.Drawing.Point(133, 33);
         this.PalTLPLabelForColumns2.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelForColumns2.Name = "PalTLPLabelForColumns2";
         this.PalTLPLabelForColumns2.Size = new System.Drawing.Size(98, 18);
         this.PalTLPLabelForColumns2.TabIndex = 46;
         this.PalTLPLabelForColumns2.Text = "For Columns";
         this.PalTLPLabelForColumns2.UseMnemonic = false;
         // 
         // PalTLPLabelForColumns
         // 
         this.PalTLPLabelForColumns.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal;
         this.PalTLPLabelForColumns.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalTLPLabelForColumns.Location = new System.Drawing.Point(133, 6);
         this.PalTLPLabelForColumns.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
         this.PalTLPLabelForColumns.Name = "PalTLPLabelForColumns";
         this.PalTLPLabelForColumns.Size = new System.Drawing.Size(98, 18);
         this.PalTLPLabelForColumns.TabIndex = 42;
         this.PalTLPLabelForColumns.Text = "For Columns";
         this.PalTLPLabelForColumns.UseMnemonic = false;
         // 
         // PalComboCheckOutputMilestoneTaskColumns
         // 
         this.PalComboCheckOutputMilestoneTaskColumns.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalComboCheckOutputMilestoneTaskColumns.Location = new System.Drawing.Point(237, 57);
         this.PalComboCheckOutputMilestoneTaskColumns.MaxItemsChecked = 0;
         this.PalComboCheckOutputMilestoneTaskColumns.MinItemsChecked = 0;
         this.PalComboCheckOutputMilestoneTaskColumns.Name = "PalComboCheckOutputMilestoneTaskColumns";
         this.PalComboCheckOutputMilestoneTaskColumns.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboCheckOutputMilestoneTaskColumns.Size = new System.Drawing.Size(280, 20);
         this.PalComboCheckOutputMilestoneTaskColumns.TabIndex = 51;
         // 
         // PalComboCheckOutputSubTaskColumns
         // 
         this.PalComboCheckOutputSubTaskColumns.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalComboCheckOutputSubTaskColumns.Location = new System.Drawing.Point(237, 30);
         this.PalComboCheckOutputSubTaskColumns.MaxItemsChecked = 0;
         this.PalComboCheckOutputSubTaskColumns.MinItemsChecked = 0;
         this.PalComboCheckOutputSubTaskColumns.Name = "PalComboCheckOutputSubTaskColumns";
         this.PalComboCheckOutputSubTaskColumns.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboCheckOutputSubTaskColumns.Size = new System.Drawing.Size(280, 20);
         this.PalComboCheckOutputSubTaskColumns.TabIndex = 47;
         // 
         // PalCheckOutputMilestoneTasks
         // 
         this.PalCheckOutputMilestoneTasks.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckOutputMilestoneTasks.Location = new System.Drawing.Point(0, 58);
         this.PalCheckOutputMilestoneTasks.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckOutputMilestoneTasks.Name = "PalCheckOutputMilestoneTasks";
         this.PalCheckOutputMilestoneTasks.Properties.Caption = "To Milestone T&asks";
         this.PalCheckOutputMilestoneTasks.Size = new System.Drawing.Size(127, 20);
         this.PalCheckOutputMilestoneTasks.TabIndex = 49;
         this.PalCheckOutputMilestoneTasks.CheckedChanged += new System.EventHandler(this.PalCheckOutputMilestoneTasks_CheckedChanged);
         // 
         // PalCheckOutputSubTasks
         // 
         this.PalCheckOutputSubTasks.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckOutputSubTasks.Location = new System.Drawing.Point(0, 31);
         this.PalCheckOutputSubTasks.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckOutputSubTasks.Name = "PalCheckOutputSubTasks";
         this.PalCheckOutputSubTasks.Properties.Caption = "To &Tasks";
         this.PalCheckOutputSubTasks.Size = new System.Drawing.Size(127, 20);
         this.PalCheckOutputSubTasks.TabIndex = 45;
         this.PalCheckOutputSubTasks.CheckedChanged += new System.EventHandler(this.PalCheckOutputSubTasks_CheckedChanged);
         // 
         // PalCheckOutputSummaryTasks
         // 
         this.PalCheckOutputSummaryTasks.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalCheckOutputSummaryTasks.Location = new System.Drawing.Point(0, 4);
         this.PalCheckOutputSummaryTasks.Margin = new System.Windows.Forms.Padding(0, 4, 3, 3);
         this.PalCheckOutputSummaryTasks.Name = "PalCheckOutputSummaryTasks";
         this.PalCheckOutputSummaryTasks.Properties.Caption = "To &Summary Tasks";
         this.PalCheckOutputSummaryTasks.Size = new System.Drawing.Size(127, 20);
         this.PalCheckOutputSummaryTasks.TabIndex = 41;
         this.PalCheckOutputSummaryTasks.CheckedChanged += new System.EventHandler(this.PalCheckOutputSummaryTasks_CheckedChanged);
         // 
         // PalComboCheckOutputSummaryTaskColumns
         // 
         this.PalComboCheckOutputSummaryTaskColumns.Dock = System.Windows.Forms.DockStyle.Fill;
         this.PalComboCheckOutputSummaryTaskColumns.Location = new System.Drawing.Point(237, 3);
         this.PalComboCheckOutputSummaryTaskColumns.MaxItemsChecked = 0;
         this.PalComboCheckOutputSummaryTaskColumns.MinItemsChecked = 0;
         this.PalComboCheckOutputSummaryTaskColumns.Name = "PalComboCheckOutputSummaryTaskColumns";
         this.PalComboCheckOutputSummaryTaskColumns.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.PalComboCheckOutputSummaryTaskColumns.Size = new System.Drawing.Size(280, 20);
         this.PalComboCheckOutputSummaryTaskColumns.TabIndex = 43;
         // 
         // DXDropDownButtonDefaults
         // 
         this.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left;
         this.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide;
         this.DXDropDownButtonDefaults.Location = new System.Drawing.Point(28, 0);
         this.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults";
         this.DXDropDownButtonDefaults.Size = new System.Drawing.Size(24, 24);
         this.DXDropDownButtonDefaults.TabIndex = 56;
         // 
         // DXPanelSeparator3
         // 
         this.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
         this.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left;
         this.DXPanelSeparator3.Location = new System.Drawing.Point(24, 0);
         this.DXPanelSeparator3.Name = "DXPanelSeparator3";
         this.DXPanelSeparator3.Size = new System.Drawing.Size(4, 24);
         this.DXPanelSeparator3.TabIndex = 55;
         // 
         // SRAModelDefinitionDialog
         // 
         this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
         this.Appearance.Options.UseBackColor = true;
         this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.ClientSize = new System.Drawing.Size(548, 358);
         this.Location = new System.Drawing.Point(0, 0);
         this.Margin = new System.Windows.Forms.Padding(12);
         this.Name = "SRAModelDefinitionDialog";
         this.Text = "Model Definition";
         this.Controls.SetChildIndex(this.DXPanelRoot, 0);
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
         this.DXPanelBottom.ResumeLayout(false);
         this.DXPanelBottom.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
         this.DXPanelMain.ResumeLayout(false);
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
         this.DXPanelRoot.ResumeLayout(false);
         this.TableLayoutOuter.ResumeLayout(false);
         this.TableLayoutOuter.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.PalGroupAddInputs)).EndInit();
         this.PalGroupAddInputs.ResumeLayout(false);
         this.PalGroupAddInputs.PerformLayout();
         this.TLPAddInputs.ResumeLayout(false);
         this.TLPAddInputs.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.DXCheckShowParamInfo.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckTopPercentile.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckStdDev.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckBottomPercentile.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckPessimistic.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckMostLikely.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOptimistic.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboStdDev.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboTopPercentile.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboBottomPercentile.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalTextPessimistic.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalTextMostLikely.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalTextOptimistic.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboTemplateType.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboDistributionType.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckSkipManualDistributions.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckDistributionType.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalGroupAddOutputs)).EndInit();
         this.PalGroupAddOutputs.ResumeLayout(false);
         this.PalGroupAddOutputs.PerformLayout();
         this.TLPanelSelection.ResumeLayout(false);
         this.TLPanelSelection.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputMilestoneTaskColumns.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSubTaskColumns.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputMilestoneTasks.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSubTasks.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalCheckOutputSummaryTasks.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.PalComboCheckOutputSummaryTaskColumns.Properties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.DXPanelSeparator3)).EndInit();
         this.ResumeLayout(false);
         this.PerformLayout();
      }
   }
}
