/*
 * A Windows Forms settings dialog built entirely in code, with three tabs whose order matches
 * SRASettingsDialogTab. Check boxes are keyed by the names of boolean properties, and
 * SetDialogState and GetDialogState copy values between them and three settings objects by
 * reflection, along with two lag thresholds, a group level and the visible columns. The active tab
 * lives in DialogConfiguration, is applied in OnLoad with events suppressed, and afterwards is
 * reported on each user change. The two defaults buttons only raise events for the controller to
 * act on.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Galvator.Risk.Main;

namespace Galvator.Risk.SRA.Forms
{
	/// <summary>
	/// The schedule settings dialog: calculation options (General), the findings the schedule audit looks for
	/// (ScheduleAudit), and the task columns shown in the model and their grouping (Columns).
	/// </summary>
	internal class SRASettingsDialog : SRABaseDialog, ISRASettingsDialog
	{
		public event EventHandler SetAsDefaults;
		public event EventHandler ResetToDefaults;
		/// <summary>
		/// Raised when the user changes tab, not when OnLoad restores the stored tab.
		/// </summary>
		public event Action<SRASettingsDialogTab> ActiveTabChanged;

		private readonly TabControl m_Tabs = new TabControl { Dock = DockStyle.Fill };
		/// <summary>
		/// All check boxes from every tab share this map; an indexer assignment replaces the entry,
		/// so a name used twice would leave the earlier box unbound.
		/// </summary>
		private readonly Dictionary<string, CheckBox> m_Checks = new Dictionary<string, CheckBox>();
		/// <summary>
		/// The range is 0 to 100000 with two decimals; NumericUpDown throws on a Value outside its
		/// range, which is why SetDialogState clamps first.
		/// </summary>
		private readonly NumericUpDown m_PositiveLagThreshold = new NumericUpDown { DecimalPlaces = 2, Maximum = 100000, Width = 80 };
		private readonly NumericUpDown m_NegativeLagThreshold = new NumericUpDown { DecimalPlaces = 2, Maximum = 100000, Width = 80 };
		private readonly CheckedListBox m_Columns = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
		private readonly NumericUpDown m_MaxRowGroupLevel = new NumericUpDown { Minimum = 1, Maximum = 10, Width = 60 };
		/// <summary>
		/// Index i here matches item i of m_Columns, which GetDialogState relies on to pair check
		/// states with columns.
		/// </summary>
		private TaskColumn[] m_EditableColumns = new TaskColumn[0];
		/// <summary>
		/// Set only while OnLoad selects the stored tab, so that programmatic selection is not
		/// reported as a user choice.
		/// </summary>
		private bool m_PreventEvents;

		public SRASettingsDialog(RiskContext p_Context, bool p_IsImportReimportMode, SRASettingsDialogTab p_ActiveTab) : base(p_Context)
		{
			DialogConfiguration = new SRASettingsDialogConfiguration(p_ActiveTab);
			Text = "Schedule Settings";
			ClientSize = new Size(460, 420);
			// Each check box's text is the property name itself.
			m_Tabs.TabPages.Add(Page("General", "UsePercentComplete", "CalculateTaskCost", "CalculateCriticalPath", "CheckForScheduleChangesOnWorkbookOpen"));
			var audit = Page("Schedule Audit", "PositiveLagsEnabled", "NegativeLagsEnabled", "ConstraintsStartEnabled", "ConstraintsFinishEnabled", "NoPredecessorsEnabled",
				"NoSucessorsEnabled", "StartToFinishLinksEnabled", "TaskOutOfSequenceEnabled", "InProgressNonFlatEnabled", "ContainsSubProjectEnabled", "ContainsManualTaskEnabled");
			// These rows go below the audit check boxes in the same flow panel.
			AddRow(audit, "Positive lag threshold", m_PositiveLagThreshold);
			AddRow(audit, "Negative lag threshold", m_NegativeLagThreshold);
			m_Tabs.TabPages.Add(audit);
			var columns = new TabPage("Columns");
			var bottom = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 56, FlowDirection = FlowDirection.TopDown };
			// Though it sits on the Columns tab, this box joins m_Checks, so the reflection pass
			// over TaskTableSettings reads and writes it.
			bottom.Controls.Add(m_Checks["EnableRowGrouping"] = new CheckBox { Text = "Group rows by outline level", AutoSize = true });
			var level = new FlowLayoutPanel { AutoSize = true };
			level.Controls.Add(new Label { Text = "Maximum group level", AutoSize = true, Padding = new Padding(0, 4, 0, 0) });
			level.Controls.Add(m_MaxRowGroupLevel);
			bottom.Controls.Add(level);
			// The fill control is added before the bottom strip so that the strip, later in
			// z-order, docks first and the list takes the rest.
			columns.Controls.Add(m_Columns);
			columns.Controls.Add(bottom);
			m_Tabs.TabPages.Add(columns);
			var defaults = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32, FlowDirection = FlowDirection.RightToLeft };
			// RightToLeft flow puts the first button added, Reset, at the right edge.
			defaults.Controls.Add(Button("Reset to Defaults", () => ResetToDefaults?.Invoke(this, EventArgs.Empty)));
			defaults.Controls.Add(Button("Set as Defaults", () => SetAsDefaults?.Invoke(this, EventArgs.Empty)));
			Controls.Add(m_Tabs);
			Controls.Add(defaults);
			// Keeping the tabs at the front of the z-order makes them dock last, filling the space
			// above the button strip.
			m_Tabs.BringToFront();
			m_Tabs.SelectedIndexChanged += (s, e) =>
			{
				// The cast relies on tab index 0, 1, 2 matching General, ScheduleAudit, Columns;
				// the active tab is recorded even when the event is suppressed.
				DialogConfiguration.ActiveTab = (SRASettingsDialogTab)m_Tabs.SelectedIndex;
				if (!m_PreventEvents) ActiveTabChanged?.Invoke(DialogConfiguration.ActiveTab);
			};
		}

		public SRASettingsDialogConfiguration DialogConfiguration { get; }

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			m_PreventEvents = true;
			// Selecting an index that is already current raises no SelectedIndexChanged, so the
			// General tab produces no event either way.
			m_Tabs.SelectedIndex = (int)DialogConfiguration.ActiveTab;
			m_PreventEvents = false;
		}

		/// <summary>
		/// Must run before GetDialogState, which pairs check states with the m_EditableColumns
		/// captured here.
		/// </summary>
		public void SetDialogState(SRASettings p_Settings)
		{
			SetChecks(p_Settings);
			SetChecks(p_Settings.ScheduleAuditSettings);
			SetChecks(p_Settings.TaskTableSettings);
			// Clamped to the control's range, so a stored 250000 shows as 100000 and -5 as 0.
			m_PositiveLagThreshold.Value = (decimal)Math.Min(100000, Math.Max(0, p_Settings.ScheduleAuditSettings.PositiveLagsThreshold));
			m_NegativeLagThreshold.Value = (decimal)Math.Min(100000, Math.Max(0, p_Settings.ScheduleAuditSettings.NegativeLagsThreshold));
			m_MaxRowGroupLevel.Value = Math.Min(10, Math.Max(1, p_Settings.TaskTableSettings.MaxRowGroupLevel));
			// Columns not editable in the UI are left out of the list and kept unchanged by
			// GetDialogState.
			m_EditableColumns = p_Settings.TaskTableSettings.Columns.Where(x => x.IsEditableInUI).ToArray();
			m_Columns.Items.Clear();
			foreach (TaskColumn column in m_EditableColumns)
			{
				m_Columns.Items.Add(column.Name(), column.Visible);
			}
		}

		/// <summary>
		/// The thresholds and group level come back as the clamped values shown, not the originals.
		/// </summary>
		public void GetDialogState(SRASettings p_Settings)
		{
			GetChecks(p_Settings);
			GetChecks(p_Settings.ScheduleAuditSettings);
			GetChecks(p_Settings.TaskTableSettings);
			p_Settings.ScheduleAuditSettings.PositiveLagsThreshold = (double)m_PositiveLagThreshold.Value;
			p_Settings.ScheduleAuditSettings.NegativeLagsThreshold = (double)m_NegativeLagThreshold.Value;
			p_Settings.TaskTableSettings.MaxRowGroupLevel = (int)m_MaxRowGroupLevel.Value;
			// The columns are replaced by changed copies, so callers can compare the old list with the new one.
			var changed = new Dictionary<TaskColumn, TaskColumn>();
			// With columns [A editable, B not, C editable], the result is [A copy, B, C copy] in
			// the original order, with each copy's Visible taken from its list item.
			for (int i = 0; i < m_EditableColumns.Length; i++)
			{
				var copy = (TaskColumn)m_EditableColumns[i].Clone();
				copy.Visible = m_Columns.GetItemChecked(i);
				changed[m_EditableColumns[i]] = copy;
			}
			p_Settings.TaskTableSettings.Columns = p_Settings.TaskTableSettings.Columns.Select(x => changed.TryGetValue(x, out var c) ? c : x).ToArray();
		}

		/// <summary>
		/// Builds a page whose only control is a top-down flow panel of check boxes, registering
		/// each under its setting name.
		/// </summary>
		private TabPage Page(string p_Caption, params string[] p_Settings)
		{
			var page = new TabPage(p_Caption);
			var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, Padding = new Padding(8), AutoScroll = true, WrapContents = false };
			foreach (string setting in p_Settings)
			{
				flow.Controls.Add(m_Checks[setting] = new CheckBox { Text = setting, AutoSize = true });
			}
			page.Controls.Add(flow);
			return page;
		}

		private static void AddRow(TabPage p_Page, string p_Caption, Control p_Control)
		{
			var row = new FlowLayoutPanel { AutoSize = true };
			row.Controls.Add(new Label { Text = p_Caption, AutoSize = true, Padding = new Padding(0, 4, 0, 0) });
			row.Controls.Add(p_Control);
			// Assumes the page's first control is the flow panel Page created.
			p_Page.Controls[0].Controls.Add(row);
		}

		private static Button Button(string p_Text, Action p_Click)
		{
			var button = new Button { Text = p_Text, AutoSize = true };
			button.Click += (s, e) => p_Click();
			return button;
		}

		// Each check box is named after the boolean setting it shows, which the settings objects hold as properties.
		private void SetChecks(object p_Settings)
		{
			// Non-public properties are searched too; a property with no matching box, or a box
			// with no matching property, is skipped.
			foreach (var property in p_Settings.GetType().GetProperties(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic))
			{
				if (property.PropertyType == typeof(bool) && m_Checks.TryGetValue(property.Name, out CheckBox check)) check.Checked = (bool)property.GetValue(p_Settings);
			}
		}

		private void GetChecks(object p_Settings)
		{
			foreach (var property in p_Settings.GetType().GetProperties(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic))
			{
				// Read-only boolean properties are shown by SetChecks but never written back here.
				if (property.PropertyType == typeof(bool) && property.CanWrite && m_Checks.TryGetValue(property.Name, out CheckBox check)) property.SetValue(p_Settings, check.Checked);
			}
		}
	}
}
