/*
 * Lets the user set paper, margins, scale, date range and page range for a Gantt chart, shows a
 * live DevExpress report preview, and hands the settings and built report back for printing or
 * export. The constructor localizes the controls and calls SetupControls, which sets defaults and
 * wires every change handler. The caller then calls SetDialogState to load saved settings, build
 * the first report and take a first pass through UpdateWindow, and finally calls GetDialogState to
 * read the values back. Between those calls, control edits either call UpdateWindow at once or
 * restart a short timer whose tick calls it. UpdateWindow pushes control values into the report
 * and rebuilds it through UpdateReportPreview and GenerateGanttReport when m_InvalidateReport is
 * set. m_IsInitializing and m_PreventEvents are shared guards that stop handlers from reacting to
 * values the code itself writes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using DevExpress.XtraEditors;
using DevExpress.XtraGantt;
using DevExpress.XtraGantt.Options;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.Preview;
using Galvator.DT.Reporting;
using Galvator.Risk.Schedule;
using Galvator.Risk.SRA.Controls;
using DevExpress.XtraReports.UI;
using DevExpress.XtraPrinting.Native;
using Galvator.Risk.Main;
using DevExpress.Utils.Svg;
using System.Drawing.Printing;
using DevExpress.Utils;
using DevExpress.Utils.Extensions;
using Galvator.DT.XLUtil;
using Galvator.DT.CoreUI;

namespace Galvator.Risk.SRA.Forms
{
	public class GanttChartExportDialog : SRABaseDialog, IGanttChartExportDialog
	{
		#region -  Variables  -

		/// <summary>
		/// True while SetupControls or SetDialogState fill in controls; every change handler and
		/// UpdateWindow return at once while it is set.
		/// </summary>
		private bool m_IsInitializing;
		/// <summary>
		/// Context passed to the constructor; UpdateWindow and UpdateReportPreview use it to open
		/// the progress window.
		/// </summary>
		private RiskContext m_Context;
		/// <summary>
		/// Report currently shown in the viewer. UpdateReportPreview replaces it with a newly
		/// generated report each time it runs, so anything attached to the old one stays with the
		/// old one.
		/// </summary>
		private DXReportObject m_MainReport;
		/// <summary>
		/// Wrapper around the chart; supplies the GanttControl, the task date bounds, the legend
		/// colours and the time ruler settings.
		/// </summary>
		private SRAGanttUserControl m_SRAGanttControl;
		/// <summary>
		/// The GanttControl that GenerateGanttReport embeds in the report. Its OptionsPrint start
		/// and finish dates decide which dates get printed.
		/// </summary>
		private GanttControl m_GanttControl;
		/// <summary>
		/// When true, the next UpdateWindow rebuilds the whole document rather than only adjusting
		/// page settings. It is set by date scale and date range changes and cleared in
		/// UpdateWindow's finally block.
		/// </summary>
		private bool m_InvalidateReport;
		/// <summary>
		/// Re-entrancy guard. It is set while UpdateWindow runs and while code writes into
		/// controls, so the change events those writes raise return without starting another
		/// update.
		/// </summary>
		private bool m_PreventEvents;
		/// <summary>
		/// Shown in the page header only when it is not blank.
		/// </summary>
		private string m_ProjectName;
		/// <summary>
		/// Debounce timer. ResetUpdateTimer restarts it on each edit, and its tick calls
		/// UpdateWindow once after the edits stop.
		/// </summary>
		private Timer m_UpdateTimer;
		/// <summary>
		/// Earliest date the chart may start from. SetDialogState sets it, and UpdateWindow widens
		/// it by GetDaysOffset to get the lowest allowed custom start.
		/// </summary>
		private DateTime m_InitialStartDate;
		/// <summary>
		/// Latest date the chart may run to. UpdateWindow widens it by GetDaysOffset to get the
		/// highest allowed custom finish.
		/// </summary>
		private DateTime m_InitialFinishDate;
		/// <summary>
		/// Control whose edit last restarted the timer; UpdateTimer_Tick gives it focus back after
		/// the update.
		/// </summary>
		private Control m_LastUpdatedControl;
		/// <summary>
		/// Copied from GanttOptions.DisplayTaskNames in SetDialogState.
		/// </summary>
		private bool m_TaskNamesDisplayed;
		/// <summary>
		/// Progress window shared by UpdateWindow and UpdateReportPreview. Whichever opens it first
		/// keeps it, and UpdateWindow closes it and sets it to null at the end of each pass.
		/// </summary>
		private ISimpleProgressWindow m_SimpleProgress;
		/// <summary>
		/// Custom start date already applied to the chart. The Leave handlers compare against it so
		/// that leaving an unchanged field does not rebuild the report. DateTime.MinValue means
		/// none has been recorded.
		/// </summary>
		private DateTime m_LastCustomStartDate = DateTime.MinValue;
		/// <summary>
		/// Custom finish date already applied, used the same way as m_LastCustomStartDate.
		/// </summary>
		private DateTime m_LastCustomFinishDate = DateTime.MinValue;
		/// <summary>
		/// Kept so UpdateReportPreview can detach the previous handler before attaching a new one,
		/// and so Dispose can detach the last one.
		/// </summary>
		private System.ComponentModel.ProgressChangedEventHandler m_PrintExportProgressHandler;

		#endregion

		#region -  Construction / Destruction  -

		public GanttChartExportDialog()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Binds the dialog to a chart wrapper and sets the caption from the destination; only
		/// Export and Print set a caption.
		/// </summary>
		public GanttChartExportDialog(RiskContext p_Context, SRAGanttUserControl p_GanttControl, ReportDestinationType p_ReportDestination, string p_ProjectName)
			: base(p_Context)
		{
			InitializeComponent();
			m_SRAGanttControl = p_GanttControl;
			// The wrapper returns the chart as a general object, so it is cast to GanttControl
			// here.
			m_GanttControl = (GanttControl)m_SRAGanttControl.GetGanttChartControl();
			// m_MainReport is still unset at this point; UpdateReportPreview assigns the built
			// report to the viewer later.
			DXDocumentViewer.DocumentSource = m_MainReport;
			m_Context = p_Context;
			m_ProjectName = p_ProjectName;
			switch (p_ReportDestination)
			{
				case ReportDestinationType.Export:
					Localizer.SetWindowCaption("Export");
					break;
				case ReportDestinationType.Print:
					Localizer.SetWindowCaption("Print");
					break;
			}
			Localizer.SetControlText(PalGroupControlPaper);
			Localizer.SetControlText(PalTLPLabel_PaperSize);
			Localizer.SetControlText(PalTLPLabel_PageOrientation);
			Localizer.SetControlText(PalTLPCheckEditPortraitOrientation);
			Localizer.SetControlText(PalTLPCheckEditLandscapeOrientation);
			Localizer.SetControlText(PalTLPLabel_PaperWidth);
			Localizer.SetControlText(PalTLPLabel_PaperHeight);
			Localizer.SetControlText(PalGroupControlPageMargins);
			Localizer.SetControlText(PalTLPLabel_MarginTop);
			Localizer.SetControlText(PalTLPLabel_MarginBottom);
			Localizer.SetControlText(PalTLPLabel_MarginLeft);
			Localizer.SetControlText(PalTLPLabel_MarginRight);
			Localizer.SetControlText(PalGroupControl_PageScale);
			Localizer.SetControlText(PalTextEdit_PagesWide);
			// The designer already filled this radio group, so it is cleared before the localized
			// items are added.
			PalRadioGroup_Scale.Properties.Items.Clear();
			Localizer.SetRadioButtonItems(PalRadioGroup_Scale, new List<string>() { "Adjustto", "Fitto" });
			Localizer.SetControlText(PalTLPLabel_ScaleDescription);
			Localizer.SetControlText(PalTLPLabel_PagesWideDescription);
			Localizer.SetControlText(PalGroupControl_ScheduleOptions);
			Localizer.SetGroupWarningToolTip(PalGroupControl_ScheduleOptions);
			Localizer.SetGroupWarningToolTipTitle(PalGroupControl_ScheduleOptions);
			Localizer.SetControlText(PalTLPLabel_DateScale);
			Localizer.SetControlText(PalTLPLabel_DatesRange);
			Localizer.SetRadioButtonItems(PalRadioGroup_DatesRange, new List<string>() { "EntireProject", "CustomRange" });
			Localizer.SetControlText(PalTLPLabel_StartRange);
			Localizer.SetControlText(PalTLPLabel_FinishRange);
			Localizer.SetControlText(PalGroup_PagesToExport);
			Localizer.SetRadioButtonItems(PalRadioGroup_PagesToExport, new List<string>() { "All", "From" });
			Localizer.SetControlText(PalTLPLabelPagesTo);
			// Runs after localization so that the default values are written into controls that
			// already carry their final text.
			SetupControls();
		}
		#endregion

		#region -  Implementation of IGanttChartExportDialog Interface  -
		/// <summary>
		/// Copies the control values into p_PageSettings and returns the current report. It
		/// disposes the viewer, so it must be the last call made on the dialog.
		/// </summary>
		void IGanttChartExportDialog.GetDialogState(SRAReportPreviewPageSettings p_PageSettings, ref DXReportObject p_SRAGanttReport)
		{
			p_PageSettings.PaperKind = (PaperKind)PalEnumCombo_PaperSize.SelectedEnum;
			
			if (p_PageSettings.PaperKind == PaperKind.Custom)
			{
				// PageWidth is in hundredths of an inch (see GenerateGanttReport), and this
				// integer division undoes the *100 in UpdateWindow. A width of 850 gives 8.
				p_PageSettings.PageWidth = m_MainReport.PageWidth / 100;
				p_PageSettings.PageHeight = m_MainReport.PageHeight / 100;
			}
			p_PageSettings.PageOrientationLandscape = PalTLPCheckEditLandscapeOrientation.Checked;
			p_PageSettings.MarginLeft = Convert.ToSingle(PalTextEdit_MarginLeft.EditValue);
			p_PageSettings.MarginRight = Convert.ToSingle(PalTextEdit_MarginRight.EditValue);
			p_PageSettings.MarginTop = Convert.ToSingle(PalTextEdit_MarginTop.EditValue);
			p_PageSettings.MarginBottom = Convert.ToSingle(PalTextEdit_MarginBottom.EditValue);

			p_PageSettings.DatesScale = (GanttTimescaleUnit)PalEnumCombo_DateScale.SelectedEnum;
			p_PageSettings.DateRangeType = PalRadioGroup_DatesRange.SelectedIndex == 0 ? ReportDateRangeType.EntireProject : ReportDateRangeType.CustomRange;
			if (p_PageSettings.DateRangeType == ReportDateRangeType.CustomRange)
			{
				// .Value requires both date fields to hold a date whenever the custom range is
				// selected.
				p_PageSettings.CustomStartDate = PalTextEdit_DateRangeStart.Manager.ReadDateFromControl().Value;
				p_PageSettings.CustomFinishDate = PalTextEdit_DateRangeFinish.Manager.ReadDateFromControl().Value;
			}
			p_PageSettings.PagesToExportType = PalRadioGroup_PagesToExport.SelectedIndex == 0 ? ReportPagesToExportType.All : ReportPagesToExportType.CustomRange;
			if (p_PageSettings.PagesToExportType == ReportPagesToExportType.CustomRange)
			{
				// The page range is read only for a custom range; for All the previous values in
				// p_PageSettings are left as they were.
				p_PageSettings.CustomStartPage = Convert.ToInt32(SpinEdit_PagesFrom.EditValue);
				p_PageSettings.CustomEndPage = Convert.ToInt32(SpinEdit_PagesTo.EditValue);
			}

			// we have to dispose the document viewer or we will not get disposed and will keep referencing to 
			// the excel on memory that has been disposed by the user, this is cumbersome, but needed.
			// Setting the document to null allows the references to get cleaned up better.
			DXDocumentViewer.Document = null;
			// After this the viewer cannot show anything again; only the report reference below is
			// handed on.
			DXDocumentViewer.Dispose();

			p_SRAGanttReport = m_MainReport;
		}

		/// <summary>
		/// Loads saved settings into the controls, works out the allowed date bounds, builds the
		/// first report and then applies the control values to it. Callers must close the progress
		/// window themselves only when this method throws for a cancel; it already closes it before
		/// rethrowing.
		/// </summary>
		void IGanttChartExportDialog.SetDialogState(GanttOptions p_GanttOptions, SRAReportPreviewPageSettings p_PageSettings)
		{
			// Set first so that the control writes below do not fire the change handlers.
			m_IsInitializing = true;
			m_TaskNamesDisplayed = p_GanttOptions.DisplayTaskNames;

			PalEnumCombo_PaperSize.SelectedEnum = (int)p_PageSettings.PaperKind;
			if (p_PageSettings.PaperKind == PaperKind.Custom)
			{
				PalTextEdit_PaperWidth.Manager.WriteIntegerToControl(p_PageSettings.PageWidth);
				PalTextEdit_PaperHeight.Manager.WriteIntegerToControl(p_PageSettings.PageHeight);
			}
			PalTLPCheckEditLandscapeOrientation.Checked = p_PageSettings.PageOrientationLandscape;
			PalTLPCheckEditPortraitOrientation.Checked = !p_PageSettings.PageOrientationLandscape;
			PalTextEdit_MarginLeft.Manager.WriteDoubleToControl(p_PageSettings.MarginLeft);
			PalTextEdit_MarginRight.Manager.WriteDoubleToControl(p_PageSettings.MarginRight);
			PalTextEdit_MarginTop.Manager.WriteDoubleToControl(p_PageSettings.MarginTop);
			PalTextEdit_MarginBottom.Manager.WriteDoubleToControl(p_PageSettings.MarginBottom);

			PalEnumCombo_DateScale.SelectedEnum = (int)p_PageSettings.DatesScale;
			PalRadioGroup_DatesRange.SelectedIndex = p_PageSettings.DateRangeType == ReportDateRangeType.EntireProject ? 0 : 1;

			// Scrolling to the last task first means the visible-date calls below report a range
			// that reaches the end of the schedule.
			m_GanttControl.ScrollChartToTask(m_GanttControl.Nodes.LastNode);
			DateTime? p_ChartStartDate = m_GanttControl.OptionsPrint.ChartStartDate;
			DateTime? p_ChartFinishDate = m_GanttControl.OptionsPrint.ChartFinishDate;
			// An explicit print start date wins; otherwise the chart's visible start is used.
			DateTime p_StartDate = p_ChartStartDate != null ? (DateTime)p_ChartStartDate : m_GanttControl.GetChartVisibleStartDate();
			DateTime p_FinishDate = p_ChartFinishDate != null ? (DateTime)p_ChartFinishDate : m_GanttControl.GetChartVisibleFinishDate();
			// The initial range is widened to take in every task: the smaller of the chart start
			// and TasksMinDate, and the larger of the chart finish and TasksMaxDate.
			m_InitialStartDate = p_StartDate < m_SRAGanttControl.TasksMinDate ? p_StartDate : m_SRAGanttControl.TasksMinDate;
			m_InitialFinishDate = p_FinishDate > m_SRAGanttControl.TasksMaxDate ? p_FinishDate : m_SRAGanttControl.TasksMaxDate;
			
			// make sure that our initial start/end dates are not after the magic 1900/Jan/0 date that MSP uses, otherwise the picker gets upset
			m_InitialStartDate = DateTime.FromOADate(61).CompareTo(m_InitialStartDate) > 0 ? DateTime.FromOADate(61).AddDays(1) : m_InitialStartDate;
			// Any date earlier than the OLE date 61 is replaced by the day after that date, for
			// both the start and the finish.
			m_InitialFinishDate = DateTime.FromOADate(61).CompareTo(m_InitialFinishDate) > 0 ? DateTime.FromOADate(61).AddDays(1) : m_InitialFinishDate;

			// Each date field is tied to the other field's manager, with the fixed initial date as
			// the outer bound: start gets a lower bound and finish gets an upper bound.
			PalTextEdit_DateRangeStart.Manager.ConfigureDateField(Context, PalTLPLabel_StartRange, m_InitialStartDate, false, PalTextEdit_DateRangeFinish.Manager, true);
			PalTextEdit_DateRangeFinish.Manager.ConfigureDateField(Context, PalTLPLabel_FinishRange, PalTextEdit_DateRangeStart.Manager, true, m_InitialFinishDate, false);
			// A saved custom range is restored and recorded as already applied, so the Leave
			// handlers will not rebuild the report for these same values.
			if (p_PageSettings.DateRangeType == ReportDateRangeType.CustomRange)
			{
				PalTextEdit_DateRangeStart.Manager.WriteDateToControl(p_PageSettings.CustomStartDate);
				PalTextEdit_DateRangeFinish.Manager.WriteDateToControl(p_PageSettings.CustomFinishDate);
				m_LastCustomStartDate = p_PageSettings.CustomStartDate;
				m_LastCustomFinishDate = p_PageSettings.CustomFinishDate;
			}
			else
			{
				PalTextEdit_DateRangeStart.Manager.WriteDateToControl(m_InitialStartDate);
				PalTextEdit_DateRangeFinish.Manager.WriteDateToControl(m_InitialFinishDate);
			}

			PalRadioGroup_PagesToExport.SelectedIndex = (p_PageSettings.PagesToExportType == ReportPagesToExportType.All) ? 0 : 1;

			if (p_PageSettings.PagesToExportType == ReportPagesToExportType.CustomRange)
			{
				int tmp_CustomStartPage = p_PageSettings.CustomStartPage;
				int tmp_CustomEndPage = p_PageSettings.CustomEndPage;
				// Saved page numbers are clamped to the current page count. The count falls back to
				// the page spin edit's limit when no report has been built yet.
				int tmp_MaxPages = m_MainReport != null ? m_MainReport.Pages.Count : Convert.ToInt32(SpinEdit_PagesTo.Properties.MaxValue);
				// Worked example: on the first call no report exists, so the limit is the MaxValue
				// of 100 set in SetupControls, and a saved range of 90–150 becomes 90–100.
				if (tmp_CustomStartPage > tmp_MaxPages)
				{
					tmp_CustomStartPage = tmp_MaxPages;
				}
				if (tmp_CustomEndPage > tmp_MaxPages)
				{
					tmp_CustomEndPage = tmp_MaxPages;
				}
				SpinEdit_PagesFrom.EditValue = tmp_CustomStartPage;
				SpinEdit_PagesTo.EditValue = tmp_CustomEndPage;
			}
			else
			{
				// Only From is reset here; To is set to the page count when UpdateWindow next
				// rebuilds the document.
				SpinEdit_PagesFrom.EditValue = 1;
			}
			// Cleared before UpdateWindow below, which would otherwise return without doing
			// anything.
			m_IsInitializing = false;

			// The Gantt document needs to be gererated with only one time scale level, making sure the Time Rulers are set accordingly
			m_SRAGanttControl.GanttTimeRulerCount = 1;
			m_SRAGanttControl.GanttTimeRulerUnit = p_PageSettings.DatesScale;

			// serialize the current report settings and restore them after building the report
			// this is necessary because when the report gets updated, it will restore the original report defaults and not what was passed via the report settings
			// this has to be done in this order, because if we don't do the ScaleFactor will not get properly restored
			XtraPageSettings tmp_SettingsStore = new XtraPageSettings(new DevExpress.XtraPrinting.PrintingSystem());
			// The margins are scaled by the same factor of 300 that UpdateWindow applies to the
			// margin fields before it sets the page settings.
			tmp_SettingsStore.Assign(
				new MarginsF(
					p_PageSettings.MarginLeft * 300f,
					p_PageSettings.MarginRight * 300f,
					p_PageSettings.MarginTop * 300f,
					p_PageSettings.MarginBottom * 300f).Margins,
				p_PageSettings.PaperKind,
				p_PageSettings.PageOrientationLandscape);
			Stream tmp_Stream = new MemoryStream();
			tmp_SettingsStore.SaveToStream(tmp_Stream);
			// The stream is rewound after writing; GenerateGanttReport rewinds it again before
			// reading it.
			tmp_Stream.Seek(0, SeekOrigin.Begin);

			try
			{
				// Builds m_MainReport. This has to come before UpdateWindow and the margin
				// subscription below, because both use m_MainReport.
				UpdateReportPreview(tmp_Stream);
			}
			catch (OperationCanceledException ex)
			{
				// The progress window is closed here so that a cancel does not leave it open.
				m_SimpleProgress?.Close();
				throw ex;
			}

			// m_InvalidateReport is normally false here, so this pass only pushes paper, margin,
			// scale and date values into the report it just built.
			UpdateWindow();

			// Runs only if the viewer reports that it can execute the command (see
			// ExecutePreviewCommand).
			ExecutePreviewCommand(PrintingSystemCommand.ScaleMode);

			// Margin changes made in the preview now flow back into the margin fields.
			// UpdateWindow detaches this handler from the old report and attaches it to each new
			// one.
			m_MainReport.PrintingSystem.AfterMarginsChange += Report_MarginChanged;
		}
		#endregion
		#region -  UI Event Handlers  -

		// set up this way to prevent us from trying to update the preview when the numbers come in as we update the rest of the window
		private void PalTextEdit_PaperWidth_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Cancels validation for 2 or less, so 2 is rejected and 3 is accepted. This matches
			// the minimum of 3 set in SetupControls.
			e.Cancel = Convert.ToInt32(((TextEdit)sender).EditValue) <= 2;
		}

		// set up this way to prevent us from trying to update the preview when the numbers come in as we update the rest of the window
		private void PalTextEdit_PaperHeight_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Same rule as the width field: a value of 2 or less keeps focus in the field.
			e.Cancel = Convert.ToInt32(((TextEdit)sender).EditValue) <= 2;
		}
		#region -  Base Class Overrides  -
		protected override void OnOKClick(object sender, EventArgs e)
		{
			base.OnOKClick(sender, e);
			// ValidateDialog returns true when a check failed, so true means the dialog stays
			// open.
			if (ValidateDialog())
			{
				// Failed Validation - stay in the dialog
				return;
			}
			// The timer is stopped so that a pending debounced update does not run after the
			// dialog result is set.
			m_UpdateTimer.Stop();
			DialogResult = DialogResult.OK;
		}
		protected override void OnHelpClick(object sender, EventArgs e)
		{
			base.OnHelpClick(sender, e);
			Context.DisplayHelp(Galvator.Risk.Main.HelpContext.SRA_GanttChartExportDialog);
		}

		/// <summary>
		/// Returns true on the first failed check and false when every check passes. Margin limits
		/// are recomputed from the current page size before the margins are checked.
		/// </summary>
		private bool ValidateDialog()
		{
			// Width and height are checked only for Custom paper, because the fields are disabled
			// otherwise.
			if (PalEnumCombo_PaperSize.SelectedEnum == (int)PaperKind.Custom)
			{
				if (!PalTextEdit_PaperWidth.Manager.ValidateInteractive())
					return true;
				if (!PalTextEdit_PaperHeight.Manager.ValidateInteractive())
					return true;
			}
			// Each margin may be at most a quarter of the matching page dimension, converted by
			// the report unit's DPI. With hundredths of an inch (100 DPI), a page 1100 wide allows
			// 1100*0.25/100 = 2.75.
			PalTextEdit_MarginLeft.Manager.MaximumNumericValue = Math.Round((m_MainReport.PageWidth * 0.25) / m_MainReport.ReportUnit.ToDpi(), 2);
			PalTextEdit_MarginRight.Manager.MaximumNumericValue = Math.Round((m_MainReport.PageWidth * 0.25) / m_MainReport.ReportUnit.ToDpi(), 2);
			PalTextEdit_MarginTop.Manager.MaximumNumericValue = Math.Round((m_MainReport.PageHeight * 0.25) / m_MainReport.ReportUnit.ToDpi(), 2);
			PalTextEdit_MarginBottom.Manager.MaximumNumericValue = Math.Round((m_MainReport.PageHeight * 0.25) / m_MainReport.ReportUnit.ToDpi(), 2);
			if (!PalTextEdit_MarginLeft.Manager.ValidateInteractive())
				return true;
			if (!PalTextEdit_MarginRight.Manager.ValidateInteractive())
				return true;
			if (!PalTextEdit_MarginTop.Manager.ValidateInteractive())
				return true;
			if (!PalTextEdit_MarginBottom.Manager.ValidateInteractive())
				return true;
			// The dates are checked only when Custom Range is selected.
			if (PalRadioGroup_DatesRange.SelectedIndex == 1)
			{
				if (!PalTextEdit_DateRangeStart.Manager.ValidateInteractive())
					return true;
				if (!PalTextEdit_DateRangeFinish.Manager.ValidateInteractive())
					return true;
			}
			if (PalRadioGroup_PagesToExport.SelectedIndex == 1)
			{
				if (SpinEdit_PagesFrom.EditValue != null && SpinEdit_PagesTo.EditValue != null)
				{
					double tmp_PageFrom = Convert.ToDouble(SpinEdit_PagesFrom.EditValue);
					double tmp_PageTo = Convert.ToDouble(SpinEdit_PagesTo.EditValue);
					// A From or To value of 0 or less shows an error but does not stop the dialog
					// on its own; only To below From returns true. For example, From 5 and To 3
					// keeps the dialog open.
					if (Convert.ToDouble(tmp_PageFrom) <= 0)
					{
						Context.DisplayFormError(this, Localizer.Message("StartingPageInvalidValue"), SpinEdit_PagesFrom);
					}
					if (Convert.ToDouble(tmp_PageTo) <= 0)
					{
						Context.DisplayFormError(this, Localizer.Message("EndingPageInvalidValue"), SpinEdit_PagesTo);
					}
					if (tmp_PageTo < tmp_PageFrom)
					{
						Context.DisplayFormError(this, Localizer.Message("PagesRangeInvalid"), SpinEdit_PagesFrom);
						return true;
					}
				}
			}

			return false;
		}
		#endregion
		#region -  Update Timer Events  -
		/// <summary>
		/// Runs once per restart. It stops and disables itself, and ResetUpdateTimer's Start
		/// enables it again.
		/// </summary>
		private void UpdateTimer_Tick(object sender, System.EventArgs e)
		{
			m_UpdateTimer.Stop();
			m_UpdateTimer.Enabled = false;

			UpdateWindow();

			// set the focus back to the initializing control, this is used to take keep focused on the edit controls when performing validation of the dates fields
			if (m_LastUpdatedControl != null)
			{
				m_LastUpdatedControl.Focus();
				m_LastUpdatedControl = null;
			}
		}
		#endregion
		#region -  Spin Edit Events  - 

		private void PalTextEdit_PagesWide_EditValueChanged(object sender, System.EventArgs e)
		{
			// Three guards: the update guard, this dialog's own init flag and the base dialog's
			// IsInitializing.
			if (m_PreventEvents || m_IsInitializing || IsInitializing) return;
			// A burst of edits restarts the 250 ms wait each time, so only the last edit leads to
			// an UpdateWindow.
			ResetUpdateTimer(sender, 250);
		}

		private void PalTextEdit_ZoomScale_EditValueChanged(object sender, System.EventArgs e)
		{
			if (m_PreventEvents || m_IsInitializing || IsInitializing) return;
			ResetUpdateTimer(sender, 250);
		}
		#endregion
		#region -  Radio Button Group Selection changed Events  - 
		private void PalRadioGroup_Scale_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Switching between Adjust to and Fit to applies at once with no debounce.
			if (m_PreventEvents || m_IsInitializing || IsInitializing) return;
			UpdateWindow();
		}
		private void PalTextEdit_MarginField_EditValueChanged(System.Object sender, System.EventArgs e)
		{
			if (m_PreventEvents || m_IsInitializing || IsInitializing) return;
			// Also reached from the left margin's TextChanged event, so it fires on each keystroke
			// there (see SetupControls).
			ResetUpdateTimer(sender, 250);
		}
		#endregion
		#region -  Paper Size Events  - 
		// Event to update the width/height when change orientation between landscape and portrait 
		private void PalTLPCheckEditOrientation_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			// Only the landscape box is subscribed; both boxes share RadioGroupIndex 1, so
			// checking either one changes the landscape box.
			if (m_PreventEvents || m_IsInitializing || IsInitializing) return;
			if (PalEnumCombo_PaperSize.SelectedEnum == (int)PaperKind.Custom)
			{
				// Swaps the custom width and height, for example 210×297 becomes 297×210. The
				// guard keeps PaperSize_EditValueChanged from restarting the timer during the
				// swap.
				m_PreventEvents = true;
				int tmp_Width = Convert.ToInt32(PalTextEdit_PaperWidth.EditValue);
				int tmp_Height = Convert.ToInt32(PalTextEdit_PaperHeight.EditValue);
				PalTextEdit_PaperWidth.Manager.WriteDoubleToControl(tmp_Height);
				PalTextEdit_PaperHeight.Manager.WriteDoubleToControl(tmp_Width);
				m_PreventEvents = false;
			}

			UpdateWindow();
		}

		private void PalEnumCombo_PaperSize_SelectedIndexChanged(System.Object sender, System.EventArgs e)
		{
			if (m_PreventEvents || m_IsInitializing || IsInitializing) return;
			UpdateWindow();
		}

		/// <summary>
		/// Handles both the width and the height field.
		/// </summary>
		private void PaperSize_EditValueChanged(System.Object sender, System.EventArgs e)
		{
			if (m_IsInitializing || m_PreventEvents || IsInitializing) return;
			// make sure that the value gets parsed prior to evaluating the min value so that DevExpress
			// can correctly adjust the value and min value prior to changing the edit value - otherwise
			// stuff gets set to an incorrect value
			((TextEdit)sender).DoValidate();
			ResetUpdateTimer(sender, 250);
		}

		/// <summary>
		/// Copies margins changed in the preview back into the fields. Dividing by 100 turns, for
		/// example, 25 into 0.25, the default written in SetupControls.
		/// </summary>
		private void Report_MarginChanged(System.Object sender, System.EventArgs e)
		{
			if (m_PreventEvents)
				return;
			// The guard stops the field writes from restarting the timer. The finally block clears
			// it even if a write throws.
			m_PreventEvents = true;
			try
			{
				PalTextEdit_MarginBottom.Manager.WriteDoubleToControl(Convert.ToDouble(m_MainReport.PrintingSystem.PageMargins.Bottom) / 100.0);
				PalTextEdit_MarginTop.Manager.WriteDoubleToControl(Convert.ToDouble(m_MainReport.PrintingSystem.PageMargins.Top) / 100.0);
				PalTextEdit_MarginLeft.Manager.WriteDoubleToControl(Convert.ToDouble(m_MainReport.PrintingSystem.PageMargins.Left) / 100.0);
				PalTextEdit_MarginRight.Manager.WriteDoubleToControl(Convert.ToDouble(m_MainReport.PrintingSystem.PageMargins.Right) / 100.0);
			}
			finally
			{
				m_PreventEvents = false;
			}
		}
		#endregion
		#region -  Date Range Events  -
		private void PalEnumCombo_DateScale_EditValueChanged(System.Object sender, System.EventArgs e)
		{
			// A new time scale changes the timeline, so the document must be rebuilt rather than
			// only repaged.
			if (IsInitializing || m_IsInitializing || m_PreventEvents) return;
			m_InvalidateReport = true;
			UpdateWindow();
		}
		#endregion
		#region -  Pages to Export  -
		private void SpinEdit_Pages_EditValueChanged(System.Object sender, System.EventArgs e)
		{
			if (IsInitializing || m_IsInitializing || m_PreventEvents) return;
			// From and To share this handler, and the update is debounced.
			ResetUpdateTimer(sender, 250);
		}
		private void PalRadioGroup_PagesToExport_SelectedIndexChanged(System.Object sender, System.EventArgs e)
		{
			if (IsInitializing || m_IsInitializing || m_PreventEvents) return;
			UpdateWindow();
		}
		#endregion
		#region -  Dates Range  -
		private void PalRadioGroup_DatesRange_SelectedIndexChanged(System.Object sender, System.EventArgs e)
		{
			if (IsInitializing || m_IsInitializing || m_PreventEvents) return;
			// On switching to Custom Range, the current field dates are recorded as applied, so
			// leaving those fields without edits does not rebuild the report again.
			if (((PalRadioGroup)sender).SelectedIndex == 1)
			{
				m_LastCustomStartDate = PalTextEdit_DateRangeStart.Manager.ReadDateFromControl().Value;
				m_LastCustomFinishDate = PalTextEdit_DateRangeFinish.Manager.ReadDateFromControl().Value;
			}

			m_InvalidateReport = true;
			UpdateWindow();
		}

		/// <summary>
		/// Applies a custom start date when focus leaves the field. It does nothing if the field
		/// does not parse as a date or the date equals the one already applied.
		/// </summary>
		private void PalTextEdit_StartDateRange_Leave(System.Object sender, System.EventArgs e)
		{
			if (IsInitializing || m_IsInitializing || m_PreventEvents) return;
			if (!((PalTextEdit)sender).Manager.ReadDateFromControl().HasValue)
				return;

			var l_NewRange = ((PalTextEdit)sender).Manager.ReadDateFromControl().Value;

			// Only do an update if the date is different then what we already have (haven't updated it due to it being invalid)
			if (l_NewRange != m_LastCustomStartDate)
			{
				m_LastCustomStartDate = l_NewRange;
				m_InvalidateReport = true;
				UpdateWindow();
			}
		}

		/// <summary>
		/// Same as the start field, for the custom finish date.
		/// </summary>
		private void PalTextEdit_FinishDateRange_Leave(System.Object sender, System.EventArgs e)
		{
			if (IsInitializing || m_IsInitializing || m_PreventEvents) return;
			if (!((PalTextEdit)sender).Manager.ReadDateFromControl().HasValue)
				return;

			var l_NewRange = ((PalTextEdit)sender).Manager.ReadDateFromControl().Value;

			// Only do an update if the date is different then what we already have (haven't updated it due to it being invalid)
			if (l_NewRange != m_LastCustomFinishDate)
			{
				m_LastCustomFinishDate = l_NewRange;
				m_InvalidateReport = true;
				UpdateWindow();
			}
		}
		#endregion 

		#endregion
		#region -  Control Setup  -
		/// <summary>
		/// Sets defaults and value ranges and then subscribes the change handlers. Subscribing
		/// after the defaults means the default writes cannot trigger updates.
		/// </summary>
		private void SetupControls()
		{
			m_IsInitializing = true;
			// Only these six paper kinds are offered; index 0 is the first one listed.
			PalEnumCombo_PaperSize.ConfigureEnumItems((int p_Value) => EnumTextHelper.PaperSize(Context, (PaperKind)p_Value),
				new int[] {
					(int)PaperKind.A2,
					(int)PaperKind.A3,
					(int)PaperKind.A4,
					(int)PaperKind.Letter,
					(int)PaperKind.Legal,
					(int)PaperKind.Custom
				});
			PalEnumCombo_PaperSize.SelectedIndex = 0;

			// Width and height accept 3 to 10000, which matches the Validating handlers that
			// reject 2 or less.
			PalTextEdit_PaperWidth.Manager.ConfigureDoubleField(Context, PalTLPLabel_PaperWidth, TextManagerPercentSupport.DisallowPercent, 3, 10000, false, false);
			PalTextEdit_PaperWidth.Manager.WriteDoubleToControl(2100);
			PalTextEdit_PaperHeight.Manager.ConfigureDoubleField(Context, PalTLPLabel_PaperHeight, TextManagerPercentSupport.DisallowPercent, 3, 10000, false, false);
			PalTextEdit_PaperHeight.Manager.WriteDoubleToControl(2970);
			PalTLPCheckEditLandscapeOrientation.Checked = true;
			PalTLPCheckEditPortraitOrientation.Checked = false;

			// Margins get a minimum of 0 and no maximum here; ValidateDialog sets the maximum from
			// the page size when OK is clicked.
			PalTextEdit_MarginBottom.Manager.ConfigureDoubleField(Context, PalTLPLabel_MarginBottom, TextManagerPercentSupport.DisallowPercent, 0, null, false, false);
			PalTextEdit_MarginTop.Manager.ConfigureDoubleField(Context, PalTLPLabel_MarginTop, TextManagerPercentSupport.DisallowPercent, 0, null, false, false);
			PalTextEdit_MarginLeft.Manager.ConfigureDoubleField(Context, PalTLPLabel_MarginLeft, TextManagerPercentSupport.DisallowPercent, 0, null, false, false);
			PalTextEdit_MarginRight.Manager.ConfigureDoubleField(Context, PalTLPLabel_MarginRight, TextManagerPercentSupport.DisallowPercent, 0, null, false, false);
			PalTextEdit_MarginBottom.Manager.WriteDoubleToControl(0.25);
			PalTextEdit_MarginTop.Manager.WriteDoubleToControl(0.25);
			PalTextEdit_MarginLeft.Manager.WriteDoubleToControl(0.25);
			PalTextEdit_MarginRight.Manager.WriteDoubleToControl(0.25);

			PalRadioGroup_Scale.SelectedIndex = 0;
			// Pages wide and zoom both have a floor of 1. The zoom ceiling of 1000 is above the
			// 300% limit that UpdateWindow enforces.
			PalTextEdit_PagesWide.Properties.MinValue = 1;
			PalTextEdit_PagesWide.EditValue = 1;
			PalTextEdit_ZoomScale.Properties.MinValue = 1;
			PalTextEdit_ZoomScale.Properties.MaxValue = 1000;
			PalTextEdit_ZoomScale.EditValue = 100;

			PalEnumCombo_DateScale.ConfigureEnumItems(
				((int p_Value) => Utility.LocalizeEnumType(Context, (GanttTimescaleUnit)p_Value)),
				new int[] { 
					(int)GanttTimescaleUnit.Hour, 
					(int)GanttTimescaleUnit.Day,
					(int)GanttTimescaleUnit.Week,
					(int)GanttTimescaleUnit.Month,
					(int)GanttTimescaleUnit.Quarter});
			PalEnumCombo_DateScale.SelectedEnum = (int)GanttTimescaleUnit.Year;
			PalRadioGroup_DatesRange.SelectedIndex = 0;
			PalRadioGroup_PagesToExport.SelectedIndex = 0;
			SpinEdit_PagesFrom.Properties.MinValue = 1;
			SpinEdit_PagesTo.Properties.MinValue = 1;
			// the 100 max value set is arbitrary
			SpinEdit_PagesFrom.Properties.MaxValue = 100;  
			SpinEdit_PagesTo.Properties.MaxValue = 100;

			PalEnumCombo_PaperSize.SelectedIndexChanged += PalEnumCombo_PaperSize_SelectedIndexChanged;
			PalTextEdit_PaperWidth.EditValueChanged += PaperSize_EditValueChanged;
			PalTextEdit_PaperHeight.EditValueChanged += PaperSize_EditValueChanged;
			PalTLPCheckEditLandscapeOrientation.CheckedChanged += PalTLPCheckEditOrientation_CheckedChanged;
			// Left margin listens to TextChanged while the other three listen to EditValueChanged.
			PalTextEdit_MarginLeft.TextChanged += PalTextEdit_MarginField_EditValueChanged;
			PalTextEdit_MarginRight.EditValueChanged += PalTextEdit_MarginField_EditValueChanged;
			PalTextEdit_MarginTop.EditValueChanged += PalTextEdit_MarginField_EditValueChanged;
			PalTextEdit_MarginBottom.EditValueChanged += PalTextEdit_MarginField_EditValueChanged;
			PalRadioGroup_Scale.SelectedIndexChanged += PalRadioGroup_Scale_SelectedIndexChanged;
			PalTextEdit_ZoomScale.EditValueChanged += PalTextEdit_ZoomScale_EditValueChanged;
			PalTextEdit_PagesWide.EditValueChanged += PalTextEdit_PagesWide_EditValueChanged;
			PalEnumCombo_DateScale.EditValueChanged += PalEnumCombo_DateScale_EditValueChanged;
			PalRadioGroup_DatesRange.SelectedIndexChanged += PalRadioGroup_DatesRange_SelectedIndexChanged;
			PalTextEdit_DateRangeStart.Leave += PalTextEdit_StartDateRange_Leave;
			PalTextEdit_DateRangeFinish.Leave += PalTextEdit_FinishDateRange_Leave;
			PalRadioGroup_PagesToExport.SelectedIndexChanged += PalRadioGroup_PagesToExport_SelectedIndexChanged;
			SpinEdit_PagesFrom.EditValueChanged += SpinEdit_Pages_EditValueChanged;
			SpinEdit_PagesTo.EditValueChanged += SpinEdit_Pages_EditValueChanged;

			// set up the timers this is used to delay the updates of the UI after the radio buttons change
			// or after focus leaves a text control
			m_UpdateTimer = new System.Windows.Forms.Timer();
			// The 500 ms interval is overwritten by ResetUpdateTimer, which always sets its own
			// interval before it starts.
			m_UpdateTimer.Interval = 500;
			m_UpdateTimer.Tick += UpdateTimer_Tick;
			// Enabling and then stopping leaves the timer idle until the first ResetUpdateTimer
			// call.
			m_UpdateTimer.Enabled = true;
			m_UpdateTimer.Stop();

			// set document viewer properties
			DXDocumentViewer.UseAsyncDocumentCreation = DefaultBoolean.True;
			m_IsInitializing = false;
		}
		#endregion
		#region -  Helpers  -
		/// <summary>
		/// Central refresh: enables and disables controls, copies paper, margin, scale and date
		/// settings into the report and the chart, and rebuilds the document when
		/// m_InvalidateReport is set. It returns at once while another pass runs, a document is
		/// being created or the dialog is initializing.
		/// </summary>
		private void UpdateWindow()
		{
			if (m_PreventEvents || DXDocumentViewer.DocumentIsCreating || m_IsInitializing)
				return;
			m_PreventEvents = true;
			ProgressBarControl tmp_ProgressBar = null;
			ReflectorBar tmp_ReflectorBar = null;
			// A progress window that follows the printing system is opened only when no window
			// exists and no rebuild is due; on a rebuild, UpdateReportPreview opens its own
			// window.
			if (m_SimpleProgress == null)
			{
				if (!m_InvalidateReport)
				{
					m_SimpleProgress = m_Context.ShowSimpleProgressWindow(Localizer.MiscText("ReportProgressBarText_UpdatingProperties"));
					tmp_ProgressBar = new ProgressBarControl();
					tmp_ReflectorBar = new ReflectorBar(tmp_ProgressBar);
					m_MainReport.PrintingSystem.ProgressReflector = tmp_ReflectorBar;
					tmp_ReflectorBar.PositionChanged += (s, e) =>
					{
						if (m_SimpleProgress != null)
						{
							m_SimpleProgress.PercentDone = ((ReflectorBar)s).Position;
						}
						Invalidate();
						Update();
						m_SimpleProgress?.Refresh();
					};
					m_SimpleProgress.Refresh();
				}
			}
			else
			{
				if (!m_InvalidateReport)
				{
					m_SimpleProgress.ProgressText = Localizer.MiscText("ReportProgressBarText_UpdatingProperties");
				}
			}
			bool tmp_CustomPaperEnabled = PalEnumCombo_PaperSize.SelectedEnum == (int)PaperKind.Custom;
			bool tmp_ScaleToEnabled = PalRadioGroup_Scale.SelectedIndex == 0;
			bool tmp_DatesScaleRangeEnabled = PalRadioGroup_DatesRange.SelectedIndex == 1;
			bool tmp_PagesToCustomRange = PalRadioGroup_PagesToExport.SelectedIndex == 1;

			// update report with the current size
			m_MainReport.PaperKind = (PaperKind)PalEnumCombo_PaperSize.SelectedEnum;
			m_MainReport.PrintingSystem.PageSettings.PaperKind = (PaperKind)PalEnumCombo_PaperSize.SelectedEnum;

			m_MainReport.Landscape = PalTLPCheckEditLandscapeOrientation.Checked;
			m_MainReport.PrintingSystem.PageSettings.Landscape = PalTLPCheckEditLandscapeOrientation.Checked;

			// These fixed percentages show only when this pass did not attach its own reflector
			// bar, which reports progress by itself.
			if (m_SimpleProgress != null && tmp_ReflectorBar == null)
			{
				m_SimpleProgress.PercentDone = 15;
			}

			PalTextEdit_PaperWidth.Enabled = tmp_CustomPaperEnabled;
			PalTextEdit_PaperHeight.Enabled = tmp_CustomPaperEnabled;
			// Field values are scaled by 300 for the page settings, and negative values are raised
			// to 0. A margin of 0.25 becomes 75.
			float tmp_MarginLeft = Math.Max(0, Convert.ToSingle(Convert.ToDouble(PalTextEdit_MarginLeft.EditValue) * 300));
			float tmp_MarginRight = Math.Max(0, Convert.ToSingle(Convert.ToDouble(PalTextEdit_MarginRight.EditValue) * 300));
			float tmp_MarginTop = Math.Max(0, Convert.ToSingle(Convert.ToDouble(PalTextEdit_MarginTop.EditValue) * 300));
			float tmp_MarginBottom = Math.Max(0, Convert.ToSingle(Convert.ToDouble(PalTextEdit_MarginBottom.EditValue) * 300));

			if (tmp_CustomPaperEnabled)
			{
				// A custom size is applied only when both fields are above 2; otherwise the report
				// keeps its previous size.
				bool tmp_EnableOnWidth = Convert.ToInt32(PalTextEdit_PaperWidth.EditValue) > 2;
				bool tmp_EnableOnHeight = Convert.ToInt32(PalTextEdit_PaperHeight.EditValue) > 2;
				if (tmp_EnableOnWidth && tmp_EnableOnHeight)
				{
					PageSettings tmp_Settings = new PageSettings();
					// The fields are multiplied by 100 into report units, so 11 becomes 1100, the
					// inverse of the /100 in GetDialogState.
					m_MainReport.PageWidth = Convert.ToInt32(PalTextEdit_PaperWidth.EditValue) * 100;
					m_MainReport.PageHeight = Convert.ToInt32(PalTextEdit_PaperHeight.EditValue) * 100;
					tmp_Settings.PaperSize = new PaperSize("Custom", m_MainReport.PageSize.Width, m_MainReport.PageSize.Height);
					// The 5-unit margins given here are replaced by the field margins below
					// whenever the document is not empty.
					m_MainReport.PrintingSystem.PageSettings.Assign(tmp_Settings, new System.Drawing.Printing.Margins(5, 5, 5, 5));
				}
			}
			else
			{
				// For a standard paper kind, the fields show the report's page size, so switching
				// to Custom starts from the current size.
				PalTextEdit_PaperWidth.Manager.WriteDoubleToControl(m_MainReport.PageWidth / 100);
				PalTextEdit_PaperHeight.Manager.WriteDoubleToControl(m_MainReport.PageHeight / 100);
			}

			if (m_SimpleProgress != null && tmp_ReflectorBar == null)
			{
				m_SimpleProgress.PercentDone = 35;
			}

			// Margins are pushed only once a document exists.
			if (!DXDocumentViewer.DocumentIsEmpty)
			{
				m_MainReport.PrintingSystem.PageSettings.RightMarginF = tmp_MarginRight;
				m_MainReport.PrintingSystem.PageSettings.LeftMarginF = tmp_MarginLeft;
				m_MainReport.PrintingSystem.PageSettings.TopMarginF = tmp_MarginTop;
				m_MainReport.PrintingSystem.PageSettings.BottomMarginF = tmp_MarginBottom;
			}

			if (m_SimpleProgress != null && tmp_ReflectorBar == null)
			{
				m_SimpleProgress.PercentDone = 65;
			}
			if (tmp_ScaleToEnabled)
			{
				// The percent is turned into a factor. 0 becomes 1, and anything above 3 is
				// capped, so 450 gives 4.5, then 3, and the field is rewritten as 300.
				float tmp_ZoomScale = Convert.ToSingle(Convert.ToDouble(PalTextEdit_ZoomScale.EditValue) / 100.0);
				if (tmp_ZoomScale == 0)
				{
					tmp_ZoomScale = 1;
				}
				else if (tmp_ZoomScale > 3)
				{
					// 300% is the max default that DevExpress will support
					tmp_ZoomScale = 3;
				}
				PalTextEdit_ZoomScale.EditValue = tmp_ZoomScale * 100f;
				// The scale factor is not changed while a document is still being built.
				if (!m_MainReport.PrintingSystem.Document.IsCreating)
				{
					m_MainReport.PrintingSystem.Document.ScaleFactor = tmp_ZoomScale;
				}
			}
			else
			{
				// In Fit to mode the page count drives the layout, and the zoom field shows the
				// resulting factor as a whole percent.
				m_MainReport.PrintingSystem.Document.AutoFitToPagesWidth = Convert.ToInt32(PalTextEdit_PagesWide.EditValue);
				PalTextEdit_ZoomScale.EditValue = ((int)(m_MainReport.PrintingSystem.Document.ScaleFactor * 100));
			}
			
			if (m_SimpleProgress != null && tmp_ReflectorBar == null)
			{
				m_SimpleProgress.PercentDone = 70;
			}

			PalTextEdit_ZoomScale.Enabled = tmp_ScaleToEnabled;
			PalTextEdit_PagesWide.Enabled = !tmp_ScaleToEnabled;
			PalTextEdit_DateRangeStart.Enabled = tmp_DatesScaleRangeEnabled;
			PalTextEdit_DateRangeFinish.Enabled = tmp_DatesScaleRangeEnabled;
			// The allowed custom range is the initial range widened by a per-scale number of days.
			// On the Week scale the start may go 250 days before m_InitialStartDate.
			double tmp_DateOffset = GetDaysOffset((GanttTimescaleUnit)PalEnumCombo_DateScale.SelectedEnum);
			PalTextEdit_DateRangeStart.Manager.MinimumDate = m_InitialStartDate.AddDays(-tmp_DateOffset);
			PalTextEdit_DateRangeFinish.Manager.MaximumDate = m_InitialFinishDate.AddDays(tmp_DateOffset);

			if (tmp_DatesScaleRangeEnabled)
			{
				DateTime? l_ParsedWhenFrom = PalTextEdit_DateRangeStart.Manager.ReadDateFromControl();
				DateTime? l_ParsedWhenTo = PalTextEdit_DateRangeFinish.Manager.ReadDateFromControl();
				if (l_ParsedWhenFrom.HasValue && l_ParsedWhenTo.HasValue)
				{
					bool isValid = true;
					// A start at or before the lower bound, or a finish at or after the upper
					// bound, only raises the group warning; the dates are still applied if the
					// next test passes.
					if (l_ParsedWhenFrom <= m_InitialStartDate.AddDays(-tmp_DateOffset))
					{
						Localizer.SetGroupWarningToolTip(PalGroupControl_ScheduleOptions, "StartDate");
						isValid = false;
					}

					if (l_ParsedWhenTo >= m_InitialFinishDate.AddDays(tmp_DateOffset))
					{
						Localizer.SetGroupWarningToolTip(PalGroupControl_ScheduleOptions, "FinishDate");
						isValid = false;
					}

					// The range is applied to the chart only when the start is more than two hours
					// before the finish. Otherwise the chart keeps its previous print dates and
					// the warning shows.
					if (l_ParsedWhenFrom.Value.AddHours(2) < l_ParsedWhenTo)
					{
						m_GanttControl.OptionsPrint.ChartStartDate = l_ParsedWhenFrom.Value;
						m_GanttControl.OptionsPrint.ChartFinishDate = l_ParsedWhenTo.Value;
					}
					else
					{
						Localizer.SetGroupWarningToolTip(PalGroupControl_ScheduleOptions);
						isValid = false;
					}
					PalGroupControl_ScheduleOptions.ShowWarning = !isValid;
				}
			}
			else
			{
				// With Entire Project selected, the print dates are cleared so the chart prints
				// its full range.
				PalGroupControl_ScheduleOptions.ShowWarning = false;
				m_GanttControl.OptionsPrint.ChartStartDate = null;
				m_GanttControl.OptionsPrint.ChartFinishDate = null;
			}
			if (m_SimpleProgress != null && tmp_ReflectorBar == null)
			{
				m_SimpleProgress.PercentDone = 85;
			}

			SpinEdit_PagesFrom.Enabled = tmp_PagesToCustomRange;
			SpinEdit_PagesTo.Enabled = tmp_PagesToCustomRange;
						
			// set the value to the chart and let GanttControl take care of tell us if we need to change the grid
			// we do not want to change the grid if we are already set to the date value they would be changing it to
			// this will also cause the whole doc to be rebuilt if needed
			if (m_GanttControl.OptionsMainTimeRuler.Unit != (GanttTimescaleUnit)PalEnumCombo_DateScale.SelectedEnum || m_GanttControl.OptionsMainTimeRuler.Count != 1)
			{
				// The time ruler is forced to one level of the chosen unit, then the chart is
				// scrolled to the last task and to the initial finish date.
				m_GanttControl.OptionsMainTimeRuler.MaxUnit = GanttTimescaleUnit.Year;
				m_SRAGanttControl.GanttTimeRulerCount = 1;
				m_SRAGanttControl.GanttTimeRulerUnit = (GanttTimescaleUnit)PalEnumCombo_DateScale.SelectedEnum;
				m_GanttControl.ScrollChartToTask(m_GanttControl.Nodes.LastNode);
				m_GanttControl.ScrollChartToDate(m_InitialFinishDate);
			}

			if (m_SimpleProgress != null && tmp_ReflectorBar == null)
			{
				m_SimpleProgress.PercentDone = 100;
			}

			// only invalidate and re-create the report if we need to, otherwise just continue on
			if (m_InvalidateReport)
			{
				// serialize the current report settings and restore them after building the report
				// this is necessary because when the report gets updated, it will restore the original report defaults and not what was passed via the report settings
				// this has to be done in this order, because if we don't do the ScaleFactor will not get properly restored
				Stream tmp_Stream = new MemoryStream();
				m_MainReport.PrintingSystem.PageSettings.SaveToStream(tmp_Stream);
				tmp_Stream.Seek(0, SeekOrigin.Begin);

				// The scale factor and pages-wide setting are saved because the rebuilt document
				// does not keep them.
				float tmp_ScaleFactor = m_MainReport.PrintingSystem.Document.ScaleFactor;
				int tmp_AutoFitPagesWide = m_MainReport.PrintingSystem.Document.AutoFitToPagesWidth;
				try
				{
					// we need disable the controls while we are re-generating the report to the preview control as can get stuck if they try to export/print or close with
					// multiple clicks
					ToggleControls(false);
					// we need to prevent our Margin change event handler from firing as we are recreating the document
					m_MainReport.PrintingSystem.AfterMarginsChange -= Report_MarginChanged;
					UpdateReportPreview(tmp_Stream);
					// Pumps messages until the async build ends, so the progress window can
					// repaint and its Cancel can be seen.
					while (DXDocumentViewer.DocumentIsCreating)
					{
						Application.DoEvents();
					}
					m_MainReport.PrintingSystem.Document.ScaleFactor = tmp_ScaleFactor;
					m_MainReport.PrintingSystem.Document.AutoFitToPagesWidth = tmp_AutoFitPagesWide;
					m_MainReport.PrintingSystem.AfterMarginsChange += Report_MarginChanged;
					// update the max number of pages to select from to the current number of pages
					SpinEdit_PagesFrom.Properties.MaxValue = m_MainReport.Pages.Count;
					SpinEdit_PagesTo.Properties.MaxValue = m_MainReport.Pages.Count;
					if (tmp_PagesToCustomRange)
					{
						if (SpinEdit_PagesTo.EditValue != null)
						{
							// A custom To value is clamped to the page count, so 12 with 8 pages
							// becomes 8.
							int tmp_Value = Convert.ToInt32(SpinEdit_PagesTo.EditValue);
							SpinEdit_PagesTo.EditValue = Math.Min(tmp_Value, m_MainReport.Pages.Count);
						}
					}
					else
					{
						// With All selected, To always follows the page count.
						SpinEdit_PagesTo.EditValue = m_MainReport.Pages.Count;
					}

				}
				catch (OperationCanceledException ex)
				{
					m_SimpleProgress?.Close();
					Close();
					throw ex;
				}
				finally
				{
					// Runs on every path: it re-enables the controls, marks the report as current
					// and releases the settings stream.
					ToggleControls(true);
					m_InvalidateReport = false;
					if (tmp_Stream != null)
					{
						tmp_Stream.Flush();
						tmp_Stream.Dispose();
					}
				}
			}
			m_PreventEvents = false;
			// The reflector bar exists only if this pass created one; it is detached from the
			// report and its bar is disposed.
			if (tmp_ReflectorBar != null)
			{
				m_MainReport.PrintingSystem.ResetProgressReflector();
				tmp_ProgressBar.Dispose();
			}

			m_SimpleProgress?.Close();
			m_SimpleProgress = null;
		}

		/// <summary>
		/// Refreshes the chart, generates a new report from it, shows that report in the viewer and
		/// builds the document with progress and cancel support. If p_ReportPageSettingsStream is
		/// given, its page settings are applied to the new report.
		/// </summary>
		private void UpdateReportPreview(Stream p_ReportPageSettingsStream = null)
		{
			// refresh the Gantt Chart in-case it isn't
			m_GanttControl.Update();
			m_GanttControl.RefreshDataSource();
			m_MainReport = GenerateGanttReport(m_GanttControl, p_ReportPageSettingsStream);

			DXDocumentViewer.DocumentSource = m_MainReport;
			((System.ComponentModel.Design.IServiceContainer)DXDocumentViewer.Document).RemoveService(typeof(IWaitIndicator));
			DXDocumentViewer.PrintingSystem = m_MainReport.PrintingSystem;
			if (m_SimpleProgress == null)
			{
				// UpdateWindow does not open a window for rebuilds, so one is opened here with the
				// report-building text.
				m_SimpleProgress = m_Context.ShowSimpleProgressWindow(Localizer.MiscText("ReportProgressBarText"));
			}

			// This handler scales the Gantt's own progress into 0–77% of the progress window, so
			// 50% reports as 38. Throwing OperationCanceledException here is how a click on Cancel
			// stops document creation.
			// It replaces the one an earlier build attached, and is removed when the dialog is
			// disposed.
			m_GanttControl.PrintExportProgress -= m_PrintExportProgressHandler;
			m_PrintExportProgressHandler = (s, e) =>
			{
				if (m_SimpleProgress != null)
				{
					// make sure this only goes up to 77% by adjusting the progress value
					// 77% because we need to reserve 23% for the other tasks that follow
					m_SimpleProgress.PercentDone = Convert.ToInt32(e.ProgressPercentage * 0.77);
				}
				Invalidate();
				Update();
				// If they hit cancel then we will cause an exception to get thrown which will stop the building of the document
				if (m_SimpleProgress != null && m_SimpleProgress.Canceled)
					throw new OperationCanceledException();
			};
			m_GanttControl.PrintExportProgress += m_PrintExportProgressHandler;

			// A second progress source follows the printing system's reflector: its position is
			// copied straight into the window, and a pressed Cancel throws to stop the build.
			var tmp_ProgressBar = new ProgressBarControl();
			var tmp_ReflectorBar = new ReflectorBar(tmp_ProgressBar);
			m_SimpleProgress?.Refresh();
			tmp_ProgressBar.PositionChanged += (s, e) =>
			{
				m_SimpleProgress.PercentDone = Convert.ToInt32(((ProgressBarControl)s).Position);
				Invalidate();
				Update();
				if (m_SimpleProgress.Canceled)
					throw new OperationCanceledException();
			};
			m_MainReport.PrintingSystem.ProgressReflector = tmp_ReflectorBar;

			// Subscribed on each newly generated report. A cancel raised during creation stops
			// page building and is rethrown to the caller.
			m_MainReport.PrintingSystem.CreateDocumentException += (s, e) =>
			{

				if (e.Exception.GetType() == typeof(OperationCanceledException))
				{
					m_MainReport.StopPageBuilding();
					throw e.Exception;
				}
			};

			try
			{
				m_MainReport.CreateDocument(false);
			}
			catch (OperationCanceledException ex)
			{
				throw ex;
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				// The reflector is reset and the bar disposed whether the build succeeds, fails or
				// is cancelled.
				m_MainReport?.PrintingSystem?.ResetProgressReflector();
				tmp_ProgressBar?.Dispose();
			}
			m_MainReport.PrintingSystem.Document.Name = Localizer.MiscText("ReportFileName");
		}

		/// <summary>
		/// Builds the report around the live chart: a page header with title, model name and
		/// optional project; a detail band that holds the GanttControl; restored page settings; a
		/// legend footer; and a page-number box in the bottom margin.
		/// </summary>
		private DXReportObject GenerateGanttReport(GanttControl p_GanttControl, Stream p_ReportPageSettingsStream = null)
		{
			var tmp_Report = new DXReportObject()
			{
				ReportName = Localizer.MiscText("ReportName")
			};

			var tmp_PageHeaderBand = new DXPageHeader(Context);
			bool hasProject = !String.IsNullOrWhiteSpace(m_ProjectName);
			tmp_Report.BeginUpdate();
			// Hundredths of an inch is the basis for the *100 and /100 conversions of page width
			// and height in this dialog.
			tmp_Report.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.HundredthsOfAnInch;
			tmp_Report.Bands.Add(tmp_PageHeaderBand);
			tmp_PageHeaderBand.Initialize(Localizer.MiscText("ReportTitle"), hasProject);
			tmp_PageHeaderBand.ReportTypeLabel = Localizer.MiscText("ReportHeaderLabel_Model");
			// Uses the active workbook's name as the model name, or a localized fallback when
			// there is no active workbook.
			tmp_PageHeaderBand.ReportTypeValue = (XLApplication.HasActiveWorkbook(Context.ExcelApplication)) ?
				Context.ExcelApplication.ActiveWorkbook.Name : Localizer.MiscText("ReportHeaderLabel_AlternativeModelName");
			if (hasProject)
			{
				tmp_PageHeaderBand.OptionalLabel = Localizer.MiscText("ReportHeaderLabel_Project");
				tmp_PageHeaderBand.OptionalValue = m_ProjectName;
			}
			var tmp_Band = new DetailReportBand();
			var tmp_DetailBand = new DetailBand();
			tmp_Band.Bands.Add(tmp_DetailBand);
			tmp_Report.Bands.Add(tmp_Band);

			var tmp_Container = new WinControlContainer();
			// The chart control itself is printed through the container, so its current print
			// dates and time ruler decide what appears.
			tmp_Container.WinControl = p_GanttControl;
			tmp_Container.PrintMode = WinControlPrintMode.Default;
			tmp_DetailBand.Controls.Add(tmp_Container);
			// The detail band is as tall as the on-screen chart, and the chart sits 25 units below
			// the band's top.
			tmp_DetailBand.HeightF = p_GanttControl.Height;
			tmp_Container.TopF = 25f;

			if (p_ReportPageSettingsStream != null)
			{
				// The stream is rewound because SetDialogState and UpdateWindow may hand it over
				// already positioned.
				p_ReportPageSettingsStream.Seek(0, SeekOrigin.Begin);
				tmp_Report.PrintingSystem.PageSettings.RestoreFromStream(p_ReportPageSettingsStream);
			}

			XRTable tmp_LegendTable = GenerateLegendReportTable();
			PageFooterBand tmp_PageFooterBand = new PageFooterBand();
			tmp_PageFooterBand.Controls.Add(tmp_LegendTable);
			tmp_LegendTable.LocationF = new PointF(0, 0);
			tmp_Report.Bands.Add(tmp_PageFooterBand);
			// set the footer band height to the legend height so that we don't have to remove it and re-add it as it turn off/on pages
			tmp_PageFooterBand.HeightF = tmp_LegendTable.HeightF; 

			// try and keep the detail band on a single page
			tmp_DetailBand.KeepTogetherWithDetailReports = true;
			tmp_DetailBand.KeepTogether = true;

			// The legend footer is skipped on pages that carry the report header and always starts
			// after a page break.
			tmp_PageFooterBand.PrintOn = PrintOnPages.NotWithReportHeader;
			tmp_PageFooterBand.PageBreak = PageBreak.BeforeBand;

			// we need to add the bottom margin band because we are going to place our page information in there
			BottomMarginBand tmp_BottomMarginBand;
			// An existing bottom margin band is reused; otherwise a new one is created.
			if (tmp_Report.Bands[BandKind.BottomMargin] == null)
				tmp_BottomMarginBand = new BottomMarginBand();
			else
				tmp_BottomMarginBand = tmp_Report.Bands[BandKind.BottomMargin] as BottomMarginBand;

			tmp_BottomMarginBand.TextAlignment = TextAlignment.BottomRight;
			// Shows "page of total" through a localized format with {0} and {1} placeholders. It
			// starts at the legend width and is resized at print time.
			XRPageInfo tmp_PageInfo = new XRPageInfo
			{
				SizeF = new SizeF(tmp_LegendTable.WidthF, 20f),
				PageInfo = PageInfo.NumberOfTotal,
				TextFormatString = Localizer.MiscText("ReportFooter_PageNumber", "{0}", "{1}"),
				BackColor = Color.LightGray
			};

			tmp_BottomMarginBand.Controls.Add(tmp_PageInfo);
			tmp_PageInfo.BeforePrint += (s, e) =>
			{
				AdjustControlWidth(s as XRControl);
			};
	
			tmp_Report.Bands.Add(tmp_BottomMarginBand);
			tmp_BottomMarginBand.HeightF = 0;
			
			tmp_Report.EndUpdate();
			tmp_Report.PrintingSystem.Document.Name = Localizer.MiscText("ReportFileName");

			return tmp_Report;
		}

		/// <summary>
		/// Sets the control's width to the usable page width. For example, page bounds 1100 wide
		/// with left and right margins of 25 give 1050.
		/// </summary>
		private void AdjustControlWidth(XRControl s)
		{
			var l_Report = s.RootReport;
			s.WidthF = l_Report.PrintingSystem.PageBounds.Width -
								 l_Report.PrintingSystem.PageMargins.Left -
								 l_Report.PrintingSystem.PageMargins.Right;
		}

		/// <summary>
		/// Picks legend entries from the chart state and lays them out two per row. A standard
		/// original chart without a critical path gives [Task, Milestone] and [Summary].
		/// </summary>
		private XRTable GenerateLegendReportTable()
		{
			XRTable legendTable = new XRTable();

			legendTable.BeginInit();

			var l_State = m_SRAGanttControl.GetGanttState();
			List<GanttLegendItemType> gantLegendTypes = new List<GanttLegendItemType>();

			// Original states show the plain task; the iteration states show the iteration task
			// instead.
			if (l_State == GanttChartState.StandardOriginal || l_State == GanttChartState.ProbabilisticOriginal)
			{
				gantLegendTypes.Add(GanttLegendItemType.Task);
			}
			else
			{
				gantLegendTypes.Add(GanttLegendItemType.IterationTask);
			}

			if (l_State == GanttChartState.StandardIteration)
			{
				gantLegendTypes.Add(GanttLegendItemType.OriginalTask);
			}

			// Both probabilistic states add three entries. With a critical path, a probabilistic
			// original chart has 7 entries, which makes 4 rows with one cell in the last.
			if (l_State == GanttChartState.ProbabilisticOriginal || l_State == GanttChartState.ProbabilisticIteration)
			{
				gantLegendTypes.Add(GanttLegendItemType.ProbabilisticTask);
				gantLegendTypes.Add(GanttLegendItemType.ProbabilisticTails);
				gantLegendTypes.Add(GanttLegendItemType.ProbabilisticMarkers);
			}

			if (m_SRAGanttControl.HasCriticalPath())
			{
				gantLegendTypes.Add(GanttLegendItemType.CriticalTask);
			}
			gantLegendTypes.Add(GanttLegendItemType.Milestone);
			gantLegendTypes.Add(GanttLegendItemType.SummaryTask);

			// we are generating the legend in two columns
			List<XRTableRow> rowsToAdd = new List<XRTableRow>();
			int currentRowCount = 0;
			XRTableRow tmpTableRow = null;
			foreach (GanttLegendItemType itemType in gantLegendTypes)
			{
				// A new row starts at every even position in the list; the counter wraps back to 0
				// after the second cell.
				if (currentRowCount == 0)
				{
					tmpTableRow = new XRTableRow();
					rowsToAdd.Add(tmpTableRow);
				}
				XRTableCell nextCell = CreateLegendCell(itemType);
				tmpTableRow.Cells.Add(nextCell);
				currentRowCount++;
				// Swtich to the right side of the Legend table (left is 0, right is 1)
				if (currentRowCount == 2)
				{
					currentRowCount = 0;
				}
			}

			legendTable.Rows.AddRange(rowsToAdd.ToArray());
			legendTable.CanGrow = true;
			legendTable.CanShrink = true;
			legendTable.LocationF = new PointF(0, 0);
			legendTable.BeforePrint += (s, e) =>
			{
				var tableControl = (XRTable)s;
				// Width is set at print time to 65% of the page width but at least 300, so a page
				// 1100 wide gives 715.
				tableControl.WidthF = Math.Max(300f, legendTable.RootReport.PrintingSystem.PageBounds.Width * 0.65f);
			};

			legendTable.EndInit();
			return legendTable;
		}

		/// <summary>
		/// Makes one legend cell: a 135×15 swatch drawn to match the chart, plus a localized label
		/// placed at x=150. For None the cell only holds blank text.
		/// </summary>
		private XRTableCell CreateLegendCell(GanttLegendItemType legendItemType)
		{
			XRTableCell currentTableCell = new XRTableCell();
			currentTableCell.CanGrow = true;
			currentTableCell.CanShrink = false;
			currentTableCell.WidthF = 150.0F;
			currentTableCell.HeightF = 45.0F;
			currentTableCell.TextAlignment = TextAlignment.MiddleRight;
			currentTableCell.Padding = new PaddingInfo(5, 5, 5, 5);

			if (legendItemType != GanttLegendItemType.None)
			{

				string tmpText = string.Empty;
				switch (legendItemType)
				{
					case GanttLegendItemType.None:
						tmpText = "";
						break;
					case GanttLegendItemType.Task:
						tmpText = Localizer.MiscText("ReportLegendItem_Task");
						break;
					case GanttLegendItemType.IterationTask:
						tmpText = Localizer.MiscText("ReportLegendItem_IterationTask");
						break;
					case GanttLegendItemType.OriginalTask:
						tmpText = Localizer.MiscText("ReportLegendItem_OriginalTask");
						break;
					case GanttLegendItemType.SummaryTask:
						tmpText = Localizer.MiscText("ReportLegendItem_Summary");
						break;
					case GanttLegendItemType.Milestone:
						tmpText = Localizer.MiscText("ReportLegendItem_Milestone");
						break;
					case GanttLegendItemType.CriticalTask:
						tmpText = Localizer.MiscText("ReportLegendItem_Critical");
						break;
					case GanttLegendItemType.ProbabilisticTask:
						tmpText = Localizer.MiscText("ReportLegendItem_Probabilistic");
						break;
					case GanttLegendItemType.ProbabilisticTails:
						tmpText = Localizer.MiscText("ReportLegendItem_ProbabilisticTails");
						break;
					case GanttLegendItemType.ProbabilisticMarkers:
						tmpText = Localizer.MiscText("ReportLegendItem_ProbabilisticMarkers");
						break;
				}
				using (Stream imageStream = new MemoryStream())
				using (var labelImage = new Bitmap(135, 15))
				{
					using (Graphics graphics = Graphics.FromImage(labelImage))
					{
						RectangleF imageSizeF = new RectangleF(new PointF(0, 0), labelImage.Size);
						// Types not handled in the switch below leave the swatch empty.
						Color fillColor = Color.Transparent;

						switch (legendItemType)
						{
							case GanttLegendItemType.Task:
							case GanttLegendItemType.IterationTask:
								fillColor = m_SRAGanttControl.GetTaskFillColor();
								graphics.FillRectangle(new SolidBrush(fillColor), imageSizeF);
								break;
							case GanttLegendItemType.OriginalTask:
								fillColor = m_SRAGanttControl.GetBaselineColor();
								// Thin bars use 35% of the swatch height: 15*0.35 = 5.25, which
								// truncates to 5 pixels.
								Rectangle originalRectangle = new Rectangle(0, 0, (int)imageSizeF.Width, (int)(imageSizeF.Height * 0.35));
								graphics.FillRectangle(new SolidBrush(fillColor), originalRectangle);
								break;
							case GanttLegendItemType.SummaryTask:
								fillColor = m_SRAGanttControl.GetSummaryTaskFillColor();
								Rectangle sizeF = new Rectangle(0, 0, (int)imageSizeF.Width, (int)(imageSizeF.Height * 0.35));
								graphics.FillRectangle(new SolidBrush(fillColor), sizeF);

								SvgBitmap leftSummaryEndEdge = new SvgBitmap(SVGImages.GetButtonImage(SVGButtonImage.SummaryLeftEgde));
								SvgBitmap rightSummaryEndEdge = new SvgBitmap(SVGImages.GetButtonImage(SVGButtonImage.SummaryRightEdge));

								graphics.DrawImage(leftSummaryEndEdge.Render(null, 1, DefaultBoolean.Default, DefaultBoolean.Default), new Point(0, 0));
								// The right end cap is drawn 16 pixels from the right edge, at x =
								// 135-16 = 119.
								graphics.DrawImage(rightSummaryEndEdge.Render(null, 1, DefaultBoolean.Default, DefaultBoolean.Default), new Point(sizeF.Width - 16, 0));
								break;
							case GanttLegendItemType.ProbabilisticTask:
								fillColor = m_SRAGanttControl.GetBaselineColor();
								Rectangle probabilisticRectangle = new Rectangle(0, 0, (int)imageSizeF.Width, (int)(imageSizeF.Height * 0.35));
								graphics.FillRectangle(new SolidBrush(fillColor), probabilisticRectangle);
								break;
							case GanttLegendItemType.ProbabilisticTails:
								fillColor = m_SRAGanttControl.GetTailsColor();
								Rectangle tailsRectangle = new Rectangle(0, 0, (int)imageSizeF.Width, (int)(imageSizeF.Height * 0.35));
								graphics.FillRectangle(new SolidBrush(fillColor), tailsRectangle);
								break;
							case GanttLegendItemType.ProbabilisticMarkers:
								// mimic the probvabilistic marker on the gantt chart
								Color tipsColor = m_SRAGanttControl.GetMarkersColor();
								System.Drawing.Drawing2D.GraphicsPath triUp = new System.Drawing.Drawing2D.GraphicsPath();

								// Centres a 15-wide triangle: (0+135)/2 - 7.5 = 60. The flat edge
								// is on top and the tip is at the bottom.
								float markerPositionX = ((imageSizeF.X + imageSizeF.Width) / 2) - 7.5f;
								triUp.AddPolygon(new PointF[] {
									new PointF(x: markerPositionX, y: 0),
									new PointF(x: markerPositionX + 15, y: 0),
									new PointF(x: markerPositionX + 7.5f, y: 15)});

								graphics.FillPath(new SolidBrush(tipsColor), triUp);
								break;
							case GanttLegendItemType.Milestone:
								// mimic the milestone shaped on the gantt chart
								System.Drawing.Drawing2D.GraphicsPath triDown = new System.Drawing.Drawing2D.GraphicsPath();
								// Uses the same centring as the marker; the diamond spans 60 to 75
								// across and 0 to 15 down.
								float milestonePositionX = ((imageSizeF.X + imageSizeF.Width) / 2) - 7.5f;
								triDown.AddPolygon(new PointF[] {
									new PointF(milestonePositionX+7.5f, y: 0),
									new PointF(x: milestonePositionX + 15, y: 7.5f),
									new PointF(x: milestonePositionX + 7.5f, 15),
									new PointF(x: milestonePositionX, y: 7.5f)});

								graphics.FillPath(new SolidBrush(Color.Black), triDown);
								break;
							case GanttLegendItemType.CriticalTask:
								// Paint the same pattern used when making a critical task 
								Color bgColor = m_SRAGanttControl.GetTaskFillColor();
								Color patternColor = Color.Empty;
								FillPattern l_Pattern = FillPattern.Transparent;
								GanttChartState l_ProbMode = m_SRAGanttControl.GetGanttState();
								// The iteration flag is passed when the chart is in either
								// iteration state.
								m_SRAGanttControl.GetCriticalPathPatternAndColor(out l_Pattern, out patternColor, l_ProbMode == GanttChartState.StandardIteration || l_ProbMode == GanttChartState.ProbabilisticIteration);
								if (l_Pattern != FillPattern.Transparent)
								{
									HatchStyle l_Hatching;
									// Only HorizontalLines maps to horizontal hatching; every
									// other pattern uses wide upward diagonals.
									switch (l_Pattern)
									{
										case FillPattern.HorizontalLines:
											l_Hatching = HatchStyle.DarkHorizontal;
											break;
										case FillPattern.DiagonalLines:
											l_Hatching = HatchStyle.WideUpwardDiagonal;
											break;
										default:
											l_Hatching = HatchStyle.WideUpwardDiagonal;
											break;
									}
									using (var l_Brush = new System.Drawing.Drawing2D.HatchBrush(l_Hatching, patternColor, bgColor))
									{
										// The hatch is painted into an 8×8 tile and then tiled
										// across the swatch with a TextureBrush.
										using (var l_Image = new Bitmap(8, 8))
										{
											using (var l_ImageGraphics = Graphics.FromImage(l_Image))
											{
												l_ImageGraphics.FillRectangle(l_Brush, 0, 0, 8, 8);
												using (var l_TextureBrush = new System.Drawing.TextureBrush(l_Image))
												{
													graphics.FillRectangle(l_TextureBrush, imageSizeF);
												}
											}
										}
									}
								}
								else
								{
									// With no pattern, the swatch is filled solidly with the
									// pattern colour.
									using (var l_Brush = new SolidBrush(patternColor))
									{
										graphics.FillRectangle(l_Brush, imageSizeF);
									}
								}
								break;
						}

						// Task, iteration and critical swatches get a 2-pixel grey border.
						if (legendItemType == GanttLegendItemType.Task ||
						   legendItemType == GanttLegendItemType.IterationTask ||
						   legendItemType == GanttLegendItemType.Task ||
						   legendItemType == GanttLegendItemType.CriticalTask)
						{
							graphics.DrawRectangle(new System.Drawing.Pen(Color.Gray, (float)2.0), imageSizeF.ToRectangle());
						}
					}

					// The swatch is saved as PNG into the stream, and the picture box gets its own
					// copy of the swatch bitmap.
					labelImage.Save(imageStream, System.Drawing.Imaging.ImageFormat.Png);
					currentTableCell.Controls.Add(

						new XRLabel()
						{
							Text = tmpText,
							LocationF = new PointF(150f, 0)
						});

					// A copy is needed because the using block disposes labelImage when it ends.
					currentTableCell.Controls.Add(
						new XRPictureBox()
						{
							Image = new Bitmap(labelImage),
							Sizing = ImageSizeMode.AutoSize
						});
					imageStream.Flush();
				}
			}
			else
			{
				// Blank text keeps an empty cell's width in the table.
				currentTableCell.Text = "          ";
			}
			return currentTableCell;
		}

		/// <summary>
		/// Runs the command only when the viewer says it can, so calling it before a document
		/// exists does nothing.
		/// </summary>
		private void ExecutePreviewCommand(PrintingSystemCommand p_Command, params object[] p_Parameters)
		{
			if (DXDocumentViewer.CanExecCommand(p_Command))
			{
				DXDocumentViewer.ExecCommand(p_Command, p_Parameters);
			}
		}

		/// <summary>
		/// Restarts the debounce wait and, when the sender is a control, remembers it for
		/// UpdateTimer_Tick to refocus.
		/// </summary>
		private void ResetUpdateTimer(object sender, int p_TimerInterval = 250)
		{
			// reset the timer
			m_UpdateTimer.Stop();
			m_UpdateTimer.Interval = p_TimerInterval;
			m_UpdateTimer.Start();

			// track the last changed control so that when the dialog updates we return focus to this control
			if (sender is Control)
			{
				m_LastUpdatedControl = sender as Control;
			}
		}

		/// <summary>
		/// Only the form's direct children are switched; in WinForms their nested controls follow
		/// the parent's Enabled state.
		/// </summary>
		private void ToggleControls(bool p_IsEnabled)
		{
			foreach (Control tmp_Control in Controls)
			{
				tmp_Control.Enabled = p_IsEnabled;
			}
		}

		/// <summary>
		/// Returns how many days the allowed custom range extends beyond the initial dates for a
		/// given scale. Units not listed, such as Year, get 35; Month gets 360.
		/// </summary>
		private double GetDaysOffset(GanttTimescaleUnit p_TimeScale)
		{
			double tmp_OffsetValue = 35;
			switch (p_TimeScale)
			{
				case GanttTimescaleUnit.Hour:
					tmp_OffsetValue = 20;
					break;
				case GanttTimescaleUnit.Day:
					tmp_OffsetValue = 160;
					break;
				case GanttTimescaleUnit.Week:
					tmp_OffsetValue = 250;
					break;
				case GanttTimescaleUnit.Month:
					tmp_OffsetValue = 360;
					break;
				case GanttTimescaleUnit.Quarter:
					tmp_OffsetValue = 1440;
					break;
			}
			return tmp_OffsetValue;
		}
		#endregion

		#region -  Designer  -

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
		/// <summary>
		/// Hosts the preview. GetDialogState clears its document and disposes it.
		/// </summary>
		internal DevExpress.XtraPrinting.Preview.DocumentViewer DXDocumentViewer;
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel2;
		/// <summary>
		/// Its ShowWarning flag is set by UpdateWindow when the custom dates fall outside their
		/// limits.
		/// </summary>
		internal PalGroupControl PalGroupControl_ScheduleOptions;
		internal System.Windows.Forms.TableLayoutPanel tableLayoutPanel7;
		internal PalTextEdit PalTextEdit_DateRangeStart;
		internal PalRadioGroup PalRadioGroup_DatesRange;
		internal PalTLPLabel PalTLPLabel_DatesRange;
		internal PalEnumCombo PalEnumCombo_DateScale;
		internal PalTLPLabel PalTLPLabel_DateScale;
		internal PalTLPLabel PalTLPLabel_StartRange;
		internal PalTLPLabel PalTLPLabel_FinishRange;
		internal PalTextEdit PalTextEdit_DateRangeFinish;
		internal PalGroupControl PalGroupControlPageMargins;
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel4;
		internal PalTLPLabel PalTLPLabel_MarginTop;
		internal PalTextEdit PalTextEdit_MarginLeft;
		internal PalTextEdit PalTextEdit_MarginRight;
		internal PalTextEdit PalTextEdit_MarginTop;
		internal PalTextEdit PalTextEdit_MarginBottom;
		internal PalTLPLabel PalTLPLabel_MarginLeft;
		internal PalTLPLabel PalTLPLabel_MarginRight;
		internal PalTLPLabel PalTLPLabel_MarginBottom;
		internal PalGroupControl PalGroupControl_PageScale;
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel5;
		internal PalTLPLabel PalTLPLabel_PagesWideDescription;
		internal DevExpress.XtraEditors.SpinEdit PalTextEdit_PagesWide;
		internal PalTLPLabel PalTLPLabel_ScaleDescription;
		internal DevExpress.XtraEditors.SpinEdit PalTextEdit_ZoomScale;
		internal PalRadioGroup PalRadioGroup_Scale;
		internal PalGroupControl PalGroupControlPaper;
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel3;
		internal PalTextEdit PalTextEdit_PaperHeight;
		internal PalTLPLabel PalTLPLabel_PaperSize;
		internal PalTLPLabel PalTLPLabel_PaperWidth;
		internal PalTLPLabel PalTLPLabel_PaperHeight;
		internal PalTLPLabel PalTLPLabel_PageOrientation;
		internal PalEnumCombo PalEnumCombo_PaperSize;
		internal PalTextEdit PalTextEdit_PaperWidth;
		internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel6;
		internal PalTLPCheckEdit PalTLPCheckEditLandscapeOrientation;
		internal PalTLPCheckEdit PalTLPCheckEditPortraitOrientation;
		internal PalGroupControl PalGroup_PagesToExport;
		internal System.Windows.Forms.TableLayoutPanel tableLayoutPanel8;
		internal PalTLPLabel PalTLPLabelPagesTo;
		internal DevExpress.XtraEditors.SpinEdit SpinEdit_PagesFrom;
		internal PalRadioGroup PalRadioGroup_PagesToExport;
		internal DevExpress.XtraEditors.SpinEdit SpinEdit_PagesTo;

		/// <summary>
		/// Besides the designer components, detaches the progress handler from the GanttControl,
		/// which comes from outside the dialog and would otherwise keep a reference to it.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			if (disposing && m_PrintExportProgressHandler != null)
			{
				m_GanttControl.PrintExportProgress -= m_PrintExportProgressHandler;
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout. Several limits set here, such as the page spinners' maximum of 20 and
		/// the zoom maximum of 300, are replaced in SetupControls.
		/// </summary>
		private void InitializeComponent()
		{
			this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.DXDocumentViewer = new DevExpress.XtraPrinting.Preview.DocumentViewer();
			this.TableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
			this.PalGroup_PagesToExport = new Galvator.DT.CoreUI.PalGroupControl();
			this.tableLayoutPanel8 = new System.Windows.Forms.TableLayoutPanel();
			this.PalTLPLabelPagesTo = new Galvator.DT.CoreUI.PalTLPLabel();
			this.SpinEdit_PagesFrom = new DevExpress.XtraEditors.SpinEdit();
			this.PalRadioGroup_PagesToExport = new Galvator.DT.CoreUI.PalRadioGroup();
			this.SpinEdit_PagesTo = new DevExpress.XtraEditors.SpinEdit();
			this.PalGroupControl_ScheduleOptions = new Galvator.DT.CoreUI.PalGroupControl();
			this.tableLayoutPanel7 = new System.Windows.Forms.TableLayoutPanel();
			this.PalTextEdit_DateRangeStart = new Galvator.DT.CoreUI.PalTextEdit();
			this.PalRadioGroup_DatesRange = new Galvator.DT.CoreUI.PalRadioGroup();
			this.PalTLPLabel_DatesRange = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalEnumCombo_DateScale = new Galvator.DT.CoreUI.PalEnumCombo();
			this.PalTLPLabel_DateScale = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTLPLabel_StartRange = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTLPLabel_FinishRange = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTextEdit_DateRangeFinish = new Galvator.DT.CoreUI.PalTextEdit();
			this.PalGroupControlPageMargins = new Galvator.DT.CoreUI.PalGroupControl();
			this.TableLayoutPanel4 = new System.Windows.Forms.TableLayoutPanel();
			this.PalTLPLabel_MarginTop = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTextEdit_MarginLeft = new Galvator.DT.CoreUI.PalTextEdit();
			this.PalTextEdit_MarginRight = new Galvator.DT.CoreUI.PalTextEdit();
			this.PalTextEdit_MarginTop = new Galvator.DT.CoreUI.PalTextEdit();
			this.PalTextEdit_MarginBottom = new Galvator.DT.CoreUI.PalTextEdit();
			this.PalTLPLabel_MarginLeft = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTLPLabel_MarginRight = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTLPLabel_MarginBottom = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalGroupControl_PageScale = new Galvator.DT.CoreUI.PalGroupControl();
			this.TableLayoutPanel5 = new System.Windows.Forms.TableLayoutPanel();
			this.PalTLPLabel_PagesWideDescription = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTextEdit_PagesWide = new DevExpress.XtraEditors.SpinEdit();
			this.PalTLPLabel_ScaleDescription = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTextEdit_ZoomScale = new DevExpress.XtraEditors.SpinEdit();
			this.PalRadioGroup_Scale = new Galvator.DT.CoreUI.PalRadioGroup();
			this.PalGroupControlPaper = new Galvator.DT.CoreUI.PalGroupControl();
			this.TableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
			this.PalTextEdit_PaperHeight = new Galvator.DT.CoreUI.PalTextEdit();
			this.PalTLPLabel_PaperSize = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTLPLabel_PaperWidth = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTLPLabel_PaperHeight = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalTLPLabel_PageOrientation = new Galvator.DT.CoreUI.PalTLPLabel();
			this.PalEnumCombo_PaperSize = new Galvator.DT.CoreUI.PalEnumCombo();
			this.PalTextEdit_PaperWidth = new Galvator.DT.CoreUI.PalTextEdit();
			this.TableLayoutPanel6 = new System.Windows.Forms.TableLayoutPanel();
			this.PalTLPCheckEditLandscapeOrientation = new Galvator.DT.CoreUI.PalTLPCheckEdit();
			this.PalTLPCheckEditPortraitOrientation = new Galvator.DT.CoreUI.PalTLPCheckEdit();
			((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).BeginInit();
			this.DXPanelMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).BeginInit();
			this.DXPanelRoot.SuspendLayout();
			this.TableLayoutPanel1.SuspendLayout();
			this.TableLayoutPanel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalGroup_PagesToExport)).BeginInit();
			this.PalGroup_PagesToExport.SuspendLayout();
			this.tableLayoutPanel8.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.SpinEdit_PagesFrom.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalRadioGroup_PagesToExport.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.SpinEdit_PagesTo.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControl_ScheduleOptions)).BeginInit();
			this.PalGroupControl_ScheduleOptions.SuspendLayout();
			this.tableLayoutPanel7.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_DateRangeStart.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalRadioGroup_DatesRange.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalEnumCombo_DateScale.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_DateRangeFinish.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControlPageMargins)).BeginInit();
			this.PalGroupControlPageMargins.SuspendLayout();
			this.TableLayoutPanel4.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginLeft.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginRight.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginTop.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginBottom.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControl_PageScale)).BeginInit();
			this.PalGroupControl_PageScale.SuspendLayout();
			this.TableLayoutPanel5.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_PagesWide.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_ZoomScale.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalRadioGroup_Scale.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControlPaper)).BeginInit();
			this.PalGroupControlPaper.SuspendLayout();
			this.TableLayoutPanel3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_PaperHeight.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalEnumCombo_PaperSize.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_PaperWidth.Properties)).BeginInit();
			this.TableLayoutPanel6.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTLPCheckEditLandscapeOrientation.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTLPCheckEditPortraitOrientation.Properties)).BeginInit();
			this.SuspendLayout();
			// 
			// DXPanelBottom
			// 
			this.DXPanelBottom.Location = new System.Drawing.Point(5, 650);
			this.DXPanelBottom.Size = new System.Drawing.Size(1230, 24);
			this.DXPanelBottom.TabIndex = 65;
			// 
			// DXPanelMain
			// 
			this.DXPanelMain.Controls.Add(this.TableLayoutPanel1);
			this.DXPanelMain.Size = new System.Drawing.Size(1230, 640);
			// 
			// DXPanelRoot
			// 
			this.DXPanelRoot.Size = new System.Drawing.Size(1240, 679);
			// 
			// TableLayoutPanel1
			// 
			this.TableLayoutPanel1.ColumnCount = 2;
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 365F));
			this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.TableLayoutPanel1.Controls.Add(this.DXDocumentViewer, 1, 0);
			this.TableLayoutPanel1.Controls.Add(this.TableLayoutPanel2, 0, 0);
			this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 1;
			this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.TableLayoutPanel1.Size = new System.Drawing.Size(1230, 640);
			this.TableLayoutPanel1.TabIndex = 3;
			// 
			// DXDocumentViewer
			// 
			this.DXDocumentViewer.AutoSize = true;
			this.DXDocumentViewer.AutoZoom = true;
			this.DXDocumentViewer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.DXDocumentViewer.IsMetric = false;
			this.DXDocumentViewer.Location = new System.Drawing.Point(368, 3);
			this.DXDocumentViewer.Name = "DXDocumentViewer";
			this.DXDocumentViewer.Size = new System.Drawing.Size(859, 634);
			this.DXDocumentViewer.TabIndex = 64;
			this.DXDocumentViewer.Zoom = 2F;
			// 
			// TableLayoutPanel2
			// 
			this.TableLayoutPanel2.ColumnCount = 1;
			this.TableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.TableLayoutPanel2.Controls.Add(this.PalGroup_PagesToExport, 0, 4);
			this.TableLayoutPanel2.Controls.Add(this.PalGroupControl_ScheduleOptions, 0, 3);
			this.TableLayoutPanel2.Controls.Add(this.PalGroupControlPageMargins, 0, 1);
			this.TableLayoutPanel2.Controls.Add(this.PalGroupControl_PageScale, 0, 2);
			this.TableLayoutPanel2.Controls.Add(this.PalGroupControlPaper, 0, 0);
			this.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.TableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
			this.TableLayoutPanel2.Margin = new System.Windows.Forms.Padding(0);
			this.TableLayoutPanel2.Name = "TableLayoutPanel2";
			this.TableLayoutPanel2.RowCount = 6;
			this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
			this.TableLayoutPanel2.Size = new System.Drawing.Size(365, 612);
			this.TableLayoutPanel2.TabIndex = 4;
			// 
			// PalGroup_PagesToExport
			// 
			this.PalGroup_PagesToExport.Controls.Add(this.tableLayoutPanel8);
			this.PalGroup_PagesToExport.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
			this.PalGroup_PagesToExport.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalGroup_PagesToExport.Location = new System.Drawing.Point(3, 492);
			this.PalGroup_PagesToExport.Name = "PalGroup_PagesToExport";
			this.PalGroup_PagesToExport.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
			this.PalGroup_PagesToExport.Size = new System.Drawing.Size(359, 93);
			this.PalGroup_PagesToExport.TabIndex = 56;
			this.PalGroup_PagesToExport.Text = "Pages to Export";
			// 
			// tableLayoutPanel8
			// 
			this.tableLayoutPanel8.ColumnCount = 4;
			this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 119F));
			this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70F));
			this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 29F));
			this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel8.Controls.Add(this.PalTLPLabelPagesTo, 2, 1);
			this.tableLayoutPanel8.Controls.Add(this.SpinEdit_PagesFrom, 1, 1);
			this.tableLayoutPanel8.Controls.Add(this.PalRadioGroup_PagesToExport, 0, 0);
			this.tableLayoutPanel8.Controls.Add(this.SpinEdit_PagesTo, 3, 1);
			this.tableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanel8.Location = new System.Drawing.Point(9, 28);
			this.tableLayoutPanel8.Margin = new System.Windows.Forms.Padding(7, 3, 7, 3);
			this.tableLayoutPanel8.Name = "tableLayoutPanel8";
			this.tableLayoutPanel8.RowCount = 2;
			this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 52F));
			this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 48F));
			this.tableLayoutPanel8.Size = new System.Drawing.Size(341, 58);
			this.tableLayoutPanel8.TabIndex = 57;
			// 
			// PalTLPLabelPagesTo
			// 
			this.PalTLPLabelPagesTo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabelPagesTo.Location = new System.Drawing.Point(192, 36);
			this.PalTLPLabelPagesTo.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabelPagesTo.Name = "PalTLPLabelPagesTo";
			this.PalTLPLabelPagesTo.Size = new System.Drawing.Size(10, 13);
			this.PalTLPLabelPagesTo.TabIndex = 61;
			this.PalTLPLabelPagesTo.Text = "to";
			// 
			// SpinEdit_PagesFrom
			// 
			this.SpinEdit_PagesFrom.EditValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.SpinEdit_PagesFrom.Location = new System.Drawing.Point(122, 33);
			this.SpinEdit_PagesFrom.Name = "SpinEdit_PagesFrom";
			this.SpinEdit_PagesFrom.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.SpinEdit_PagesFrom.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered;
			this.SpinEdit_PagesFrom.Properties.MaxValue = new decimal(new int[] { 20, 0, 0, 0 });
			this.SpinEdit_PagesFrom.Properties.MinValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.SpinEdit_PagesFrom.Size = new System.Drawing.Size(63, 20);
			this.SpinEdit_PagesFrom.TabIndex = 59;
			// 
			// PalRadioGroup_PagesToExport
			// 
			this.PalRadioGroup_PagesToExport.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalRadioGroup_PagesToExport.Location = new System.Drawing.Point(0, 0);
			this.PalRadioGroup_PagesToExport.Margin = new System.Windows.Forms.Padding(0);
			this.PalRadioGroup_PagesToExport.Name = "PalRadioGroup_PagesToExport";
			this.PalRadioGroup_PagesToExport.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
			this.PalRadioGroup_PagesToExport.Properties.Appearance.Options.UseBackColor = true;
			this.PalRadioGroup_PagesToExport.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
			this.PalRadioGroup_PagesToExport.Properties.ColumnIndent = 0;
			this.PalRadioGroup_PagesToExport.Properties.Columns = 1;
			this.PalRadioGroup_PagesToExport.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
			new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "All"),
			new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "From")});
			this.tableLayoutPanel8.SetRowSpan(this.PalRadioGroup_PagesToExport, 2);
			this.PalRadioGroup_PagesToExport.Size = new System.Drawing.Size(119, 58);
			this.PalRadioGroup_PagesToExport.TabIndex = 58;
			// 
			// SpinEdit_PagesTo
			// 
			this.SpinEdit_PagesTo.EditValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.SpinEdit_PagesTo.Location = new System.Drawing.Point(221, 33);
			this.SpinEdit_PagesTo.Name = "SpinEdit_PagesTo";
			this.SpinEdit_PagesTo.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.SpinEdit_PagesTo.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered;
			this.SpinEdit_PagesTo.Properties.MaxValue = new decimal(new int[] { 20, 0, 0, 0 });
			this.SpinEdit_PagesTo.Properties.MinValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.SpinEdit_PagesTo.Size = new System.Drawing.Size(63, 20);
			this.SpinEdit_PagesTo.TabIndex = 62;
			// 
			// PalGroupControl_ScheduleOptions
			// 
			this.PalGroupControl_ScheduleOptions.Controls.Add(this.tableLayoutPanel7);
			this.PalGroupControl_ScheduleOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
			this.PalGroupControl_ScheduleOptions.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalGroupControl_ScheduleOptions.Location = new System.Drawing.Point(3, 322);
			this.PalGroupControl_ScheduleOptions.Name = "PalGroupControl_ScheduleOptions";
			this.PalGroupControl_ScheduleOptions.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
			this.PalGroupControl_ScheduleOptions.Size = new System.Drawing.Size(359, 164);
			this.PalGroupControl_ScheduleOptions.TabIndex = 43;
			this.PalGroupControl_ScheduleOptions.Text = "Schedule Export Options";
			// 
			// tableLayoutPanel7
			// 
			this.tableLayoutPanel7.ColumnCount = 3;
			this.tableLayoutPanel7.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 119F));
			this.tableLayoutPanel7.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanel7.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanel7.Controls.Add(this.PalTextEdit_DateRangeStart, 1, 4);
			this.tableLayoutPanel7.Controls.Add(this.PalRadioGroup_DatesRange, 0, 2);
			this.tableLayoutPanel7.Controls.Add(this.PalTLPLabel_DatesRange, 0, 1);
			this.tableLayoutPanel7.Controls.Add(this.PalEnumCombo_DateScale, 1, 0);
			this.tableLayoutPanel7.Controls.Add(this.PalTLPLabel_DateScale, 0, 0);
			this.tableLayoutPanel7.Controls.Add(this.PalTLPLabel_StartRange, 1, 3);
			this.tableLayoutPanel7.Controls.Add(this.PalTLPLabel_FinishRange, 2, 3);
			this.tableLayoutPanel7.Controls.Add(this.PalTextEdit_DateRangeFinish, 2, 4);
			this.tableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanel7.Location = new System.Drawing.Point(9, 28);
			this.tableLayoutPanel7.Margin = new System.Windows.Forms.Padding(7, 3, 7, 3);
			this.tableLayoutPanel7.Name = "tableLayoutPanel7";
			this.tableLayoutPanel7.RowCount = 5;
			this.tableLayoutPanel7.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel7.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
			this.tableLayoutPanel7.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
			this.tableLayoutPanel7.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
			this.tableLayoutPanel7.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
			this.tableLayoutPanel7.Size = new System.Drawing.Size(341, 130);
			this.tableLayoutPanel7.TabIndex = 44;
			// 
			// PalTextEdit_DateRangeStart
			// 
			this.PalTextEdit_DateRangeStart.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalTextEdit_DateRangeStart.Location = new System.Drawing.Point(122, 107);
			this.PalTextEdit_DateRangeStart.Name = "PalTextEdit_DateRangeStart";
			this.PalTextEdit_DateRangeStart.Size = new System.Drawing.Size(105, 20);
			this.PalTextEdit_DateRangeStart.TabIndex = 52;
			// 
			// PalRadioGroup_DatesRange
			// 
			this.PalRadioGroup_DatesRange.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalRadioGroup_DatesRange.Location = new System.Drawing.Point(5, 52);
			this.PalRadioGroup_DatesRange.Margin = new System.Windows.Forms.Padding(5, 0, 0, 0);
			this.PalRadioGroup_DatesRange.Name = "PalRadioGroup_DatesRange";
			this.PalRadioGroup_DatesRange.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
			this.PalRadioGroup_DatesRange.Properties.Appearance.Options.UseBackColor = true;
			this.PalRadioGroup_DatesRange.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
			this.PalRadioGroup_DatesRange.Properties.ColumnIndent = 0;
			this.PalRadioGroup_DatesRange.Properties.Columns = 1;
			this.PalRadioGroup_DatesRange.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
			new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "Entire Project"),
			new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "Custom Range")});
			this.PalRadioGroup_DatesRange.Properties.Padding = new System.Windows.Forms.Padding(0, 1, 0, 0);
			this.tableLayoutPanel7.SetRowSpan(this.PalRadioGroup_DatesRange, 2);
			this.PalRadioGroup_DatesRange.Size = new System.Drawing.Size(114, 49);
			this.PalRadioGroup_DatesRange.TabIndex = 49;
			// 
			// PalTLPLabel_DatesRange
			// 
			this.PalTLPLabel_DatesRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_DatesRange.Location = new System.Drawing.Point(3, 32);
			this.PalTLPLabel_DatesRange.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_DatesRange.Name = "PalTLPLabel_DatesRange";
			this.PalTLPLabel_DatesRange.Size = new System.Drawing.Size(62, 13);
			this.PalTLPLabel_DatesRange.TabIndex = 48;
			this.PalTLPLabel_DatesRange.Text = "Dates Range";
			// 
			// PalEnumCombo_DateScale
			// 
			this.tableLayoutPanel7.SetColumnSpan(this.PalEnumCombo_DateScale, 2);
			this.PalEnumCombo_DateScale.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalEnumCombo_DateScale.Location = new System.Drawing.Point(122, 3);
			this.PalEnumCombo_DateScale.Name = "PalEnumCombo_DateScale";
			this.PalEnumCombo_DateScale.Properties.AutoComplete = false;
			this.PalEnumCombo_DateScale.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.PalEnumCombo_DateScale.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.PalEnumCombo_DateScale.SelectedEnum = int.MinValue;
			this.PalEnumCombo_DateScale.Size = new System.Drawing.Size(216, 20);
			this.PalEnumCombo_DateScale.TabIndex = 46;
			// 
			// PalTLPLabel_DateScale
			// 
			this.PalTLPLabel_DateScale.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_DateScale.Location = new System.Drawing.Point(3, 6);
			this.PalTLPLabel_DateScale.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_DateScale.Name = "PalTLPLabel_DateScale";
			this.PalTLPLabel_DateScale.Size = new System.Drawing.Size(51, 13);
			this.PalTLPLabel_DateScale.TabIndex = 45;
			this.PalTLPLabel_DateScale.Text = "Date Scale";
			// 
			// PalTLPLabel_StartRange
			// 
			this.PalTLPLabel_StartRange.Appearance.Options.UseTextOptions = true;
			this.PalTLPLabel_StartRange.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.PalTLPLabel_StartRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_StartRange.Dock = System.Windows.Forms.DockStyle.Fill;
			this.PalTLPLabel_StartRange.Location = new System.Drawing.Point(122, 84);
			this.PalTLPLabel_StartRange.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_StartRange.Name = "PalTLPLabel_StartRange";
			this.PalTLPLabel_StartRange.Size = new System.Drawing.Size(105, 17);
			this.PalTLPLabel_StartRange.TabIndex = 50;
			this.PalTLPLabel_StartRange.Text = "Start";
			// 
			// PalTLPLabel_FinishRange
			// 
			this.PalTLPLabel_FinishRange.Appearance.Options.UseTextOptions = true;
			this.PalTLPLabel_FinishRange.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.PalTLPLabel_FinishRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_FinishRange.Dock = System.Windows.Forms.DockStyle.Fill;
			this.PalTLPLabel_FinishRange.Location = new System.Drawing.Point(233, 84);
			this.PalTLPLabel_FinishRange.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_FinishRange.Name = "PalTLPLabel_FinishRange";
			this.PalTLPLabel_FinishRange.Size = new System.Drawing.Size(105, 17);
			this.PalTLPLabel_FinishRange.TabIndex = 51;
			this.PalTLPLabel_FinishRange.Text = "Finish";
			// 
			// PalTextEdit_DateRangeFinish
			// 
			this.PalTextEdit_DateRangeFinish.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalTextEdit_DateRangeFinish.Location = new System.Drawing.Point(233, 107);
			this.PalTextEdit_DateRangeFinish.Name = "PalTextEdit_DateRangeFinish";
			this.PalTextEdit_DateRangeFinish.Size = new System.Drawing.Size(105, 20);
			this.PalTextEdit_DateRangeFinish.TabIndex = 54;
			// 
			// PalGroupControlPageMargins
			// 
			this.PalGroupControlPageMargins.Controls.Add(this.TableLayoutPanel4);
			this.PalGroupControlPageMargins.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
			this.PalGroupControlPageMargins.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalGroupControlPageMargins.Location = new System.Drawing.Point(3, 134);
			this.PalGroupControlPageMargins.Name = "PalGroupControlPageMargins";
			this.PalGroupControlPageMargins.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
			this.PalGroupControlPageMargins.Size = new System.Drawing.Size(359, 83);
			this.PalGroupControlPageMargins.TabIndex = 20;
			this.PalGroupControlPageMargins.Text = "Page Margins";
			// 
			// TableLayoutPanel4
			// 
			this.TableLayoutPanel4.ColumnCount = 4;
			this.TableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 119F));
			this.TableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69F));
			this.TableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.TableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69F));
			this.TableLayoutPanel4.Controls.Add(this.PalTLPLabel_MarginTop, 0, 1);
			this.TableLayoutPanel4.Controls.Add(this.PalTextEdit_MarginLeft, 1, 0);
			this.TableLayoutPanel4.Controls.Add(this.PalTextEdit_MarginRight, 3, 0);
			this.TableLayoutPanel4.Controls.Add(this.PalTextEdit_MarginTop, 1, 1);
			this.TableLayoutPanel4.Controls.Add(this.PalTextEdit_MarginBottom, 3, 1);
			this.TableLayoutPanel4.Controls.Add(this.PalTLPLabel_MarginLeft, 0, 0);
			this.TableLayoutPanel4.Controls.Add(this.PalTLPLabel_MarginRight, 2, 0);
			this.TableLayoutPanel4.Controls.Add(this.PalTLPLabel_MarginBottom, 2, 1);
			this.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Top;
			this.TableLayoutPanel4.Location = new System.Drawing.Point(9, 28);
			this.TableLayoutPanel4.Name = "TableLayoutPanel4";
			this.TableLayoutPanel4.RowCount = 2;
			this.TableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel4.Size = new System.Drawing.Size(341, 49);
			this.TableLayoutPanel4.TabIndex = 21;
			// 
			// PalTLPLabel_MarginTop
			// 
			this.PalTLPLabel_MarginTop.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_MarginTop.Location = new System.Drawing.Point(3, 32);
			this.PalTLPLabel_MarginTop.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_MarginTop.Name = "PalTLPLabel_MarginTop";
			this.PalTLPLabel_MarginTop.Size = new System.Drawing.Size(22, 13);
			this.PalTLPLabel_MarginTop.TabIndex = 28;
			this.PalTLPLabel_MarginTop.Text = "Top:";
			// 
			// PalTextEdit_MarginLeft
			// 
			this.PalTextEdit_MarginLeft.Location = new System.Drawing.Point(122, 3);
			this.PalTextEdit_MarginLeft.Name = "PalTextEdit_MarginLeft";
			this.PalTextEdit_MarginLeft.Properties.Mask.UseMaskAsDisplayFormat = true;
			this.PalTextEdit_MarginLeft.Properties.MaskSettings.Set("MaskManagerType", typeof(DevExpress.Data.Mask.NumericMaskManager));
			this.PalTextEdit_MarginLeft.Properties.MaskSettings.Set("mask", "0.00\'\'");
			this.PalTextEdit_MarginLeft.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_MarginLeft.TabIndex = 23;
			// 
			// PalTextEdit_MarginRight
			// 
			this.PalTextEdit_MarginRight.Location = new System.Drawing.Point(275, 3);
			this.PalTextEdit_MarginRight.Name = "PalTextEdit_MarginRight";
			this.PalTextEdit_MarginRight.Properties.Mask.UseMaskAsDisplayFormat = true;
			this.PalTextEdit_MarginRight.Properties.MaskSettings.Set("MaskManagerType", typeof(DevExpress.Data.Mask.NumericMaskManager));
			this.PalTextEdit_MarginRight.Properties.MaskSettings.Set("mask", "0.00\'\'");
			this.PalTextEdit_MarginRight.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_MarginRight.TabIndex = 26;
			// 
			// PalTextEdit_MarginTop
			// 
			this.PalTextEdit_MarginTop.Location = new System.Drawing.Point(122, 29);
			this.PalTextEdit_MarginTop.Name = "PalTextEdit_MarginTop";
			this.PalTextEdit_MarginTop.Properties.Mask.UseMaskAsDisplayFormat = true;
			this.PalTextEdit_MarginTop.Properties.MaskSettings.Set("MaskManagerType", typeof(DevExpress.Data.Mask.NumericMaskManager));
			this.PalTextEdit_MarginTop.Properties.MaskSettings.Set("mask", "0.00\'\'");
			this.PalTextEdit_MarginTop.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_MarginTop.TabIndex = 29;
			// 
			// PalTextEdit_MarginBottom
			// 
			this.PalTextEdit_MarginBottom.Location = new System.Drawing.Point(275, 29);
			this.PalTextEdit_MarginBottom.Name = "PalTextEdit_MarginBottom";
			this.PalTextEdit_MarginBottom.Properties.Mask.UseMaskAsDisplayFormat = true;
			this.PalTextEdit_MarginBottom.Properties.MaskSettings.Set("MaskManagerType", typeof(DevExpress.Data.Mask.NumericMaskManager));
			this.PalTextEdit_MarginBottom.Properties.MaskSettings.Set("mask", "0.00\'\'");
			this.PalTextEdit_MarginBottom.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_MarginBottom.TabIndex = 32;
			// 
			// PalTLPLabel_MarginLeft
			// 
			this.PalTLPLabel_MarginLeft.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_MarginLeft.Location = new System.Drawing.Point(3, 6);
			this.PalTLPLabel_MarginLeft.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_MarginLeft.Name = "PalTLPLabel_MarginLeft";
			this.PalTLPLabel_MarginLeft.Size = new System.Drawing.Size(23, 13);
			this.PalTLPLabel_MarginLeft.TabIndex = 22;
			this.PalTLPLabel_MarginLeft.Text = "Left:";
			// 
			// PalTLPLabel_MarginRight
			// 
			this.PalTLPLabel_MarginRight.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_MarginRight.Location = new System.Drawing.Point(191, 6);
			this.PalTLPLabel_MarginRight.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_MarginRight.Name = "PalTLPLabel_MarginRight";
			this.PalTLPLabel_MarginRight.Size = new System.Drawing.Size(29, 13);
			this.PalTLPLabel_MarginRight.TabIndex = 25;
			this.PalTLPLabel_MarginRight.Text = "Right:";
			// 
			// PalTLPLabel_MarginBottom
			// 
			this.PalTLPLabel_MarginBottom.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_MarginBottom.Location = new System.Drawing.Point(191, 32);
			this.PalTLPLabel_MarginBottom.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_MarginBottom.Name = "PalTLPLabel_MarginBottom";
			this.PalTLPLabel_MarginBottom.Size = new System.Drawing.Size(38, 13);
			this.PalTLPLabel_MarginBottom.TabIndex = 31;
			this.PalTLPLabel_MarginBottom.Text = "Bottom:";
			// 
			// PalGroupControl_PageScale
			// 
			this.PalGroupControl_PageScale.Controls.Add(this.TableLayoutPanel5);
			this.PalGroupControl_PageScale.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
			this.PalGroupControl_PageScale.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalGroupControl_PageScale.Location = new System.Drawing.Point(3, 223);
			this.PalGroupControl_PageScale.Name = "PalGroupControl_PageScale";
			this.PalGroupControl_PageScale.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
			this.PalGroupControl_PageScale.Size = new System.Drawing.Size(359, 93);
			this.PalGroupControl_PageScale.TabIndex = 34;
			this.PalGroupControl_PageScale.Text = "Scale";
			// 
			// TableLayoutPanel5
			// 
			this.TableLayoutPanel5.ColumnCount = 3;
			this.TableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 119F));
			this.TableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69F));
			this.TableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.TableLayoutPanel5.Controls.Add(this.PalTLPLabel_PagesWideDescription, 2, 1);
			this.TableLayoutPanel5.Controls.Add(this.PalTextEdit_PagesWide, 1, 1);
			this.TableLayoutPanel5.Controls.Add(this.PalTLPLabel_ScaleDescription, 2, 0);
			this.TableLayoutPanel5.Controls.Add(this.PalTextEdit_ZoomScale, 1, 0);
			this.TableLayoutPanel5.Controls.Add(this.PalRadioGroup_Scale, 0, 0);
			this.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Top;
			this.TableLayoutPanel5.Location = new System.Drawing.Point(9, 28);
			this.TableLayoutPanel5.Margin = new System.Windows.Forms.Padding(7, 3, 7, 3);
			this.TableLayoutPanel5.Name = "TableLayoutPanel5";
			this.TableLayoutPanel5.RowCount = 2;
			this.TableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 52F));
			this.TableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 48F));
			this.TableLayoutPanel5.Size = new System.Drawing.Size(341, 58);
			this.TableLayoutPanel5.TabIndex = 35;
			// 
			// PalTLPLabel_PagesWideDescription
			// 
			this.PalTLPLabel_PagesWideDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_PagesWideDescription.Location = new System.Drawing.Point(191, 36);
			this.PalTLPLabel_PagesWideDescription.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_PagesWideDescription.Name = "PalTLPLabel_PagesWideDescription";
			this.PalTLPLabel_PagesWideDescription.Size = new System.Drawing.Size(54, 13);
			this.PalTLPLabel_PagesWideDescription.TabIndex = 42;
			this.PalTLPLabel_PagesWideDescription.Text = "pages wide";
			// 
			// PalTextEdit_PagesWide
			// 
			this.PalTextEdit_PagesWide.EditValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.PalTextEdit_PagesWide.Location = new System.Drawing.Point(122, 33);
			this.PalTextEdit_PagesWide.Name = "PalTextEdit_PagesWide";
			this.PalTextEdit_PagesWide.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.PalTextEdit_PagesWide.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered;
			this.PalTextEdit_PagesWide.Properties.MaxValue = new decimal(new int[] { 20, 0, 0, 0 });
			this.PalTextEdit_PagesWide.Properties.MinValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.PalTextEdit_PagesWide.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_PagesWide.TabIndex = 40;
			// 
			// PalTLPLabel_ScaleDescription
			// 
			this.PalTLPLabel_ScaleDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_ScaleDescription.Location = new System.Drawing.Point(191, 6);
			this.PalTLPLabel_ScaleDescription.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_ScaleDescription.Name = "PalTLPLabel_ScaleDescription";
			this.PalTLPLabel_ScaleDescription.Size = new System.Drawing.Size(80, 13);
			this.PalTLPLabel_ScaleDescription.TabIndex = 39;
			this.PalTLPLabel_ScaleDescription.Text = "% of normal size";
			// 
			// PalTextEdit_ZoomScale
			// 
			this.PalTextEdit_ZoomScale.EditValue = new decimal(new int[] { 100, 0, 0, 0 });
			this.PalTextEdit_ZoomScale.Location = new System.Drawing.Point(122, 3);
			this.PalTextEdit_ZoomScale.Name = "PalTextEdit_ZoomScale";
			this.PalTextEdit_ZoomScale.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.PalTextEdit_ZoomScale.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered;
			this.PalTextEdit_ZoomScale.Properties.MaxValue = new decimal(new int[] { 300, 0, 0, 0 });
			this.PalTextEdit_ZoomScale.Properties.MinValue = new decimal(new int[] { 1, 0, 0, 0 });
			this.PalTextEdit_ZoomScale.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_ZoomScale.TabIndex = 37;
			// 
			// PalRadioGroup_Scale
			// 
			this.PalRadioGroup_Scale.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalRadioGroup_Scale.Location = new System.Drawing.Point(0, 0);
			this.PalRadioGroup_Scale.Margin = new System.Windows.Forms.Padding(0);
			this.PalRadioGroup_Scale.Name = "PalRadioGroup_Scale";
			this.PalRadioGroup_Scale.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
			this.PalRadioGroup_Scale.Properties.Appearance.Options.UseBackColor = true;
			this.PalRadioGroup_Scale.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
			this.PalRadioGroup_Scale.Properties.ColumnIndent = 0;
			this.PalRadioGroup_Scale.Properties.Columns = 1;
			this.PalRadioGroup_Scale.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
			new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "Adjust to"),
			new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "Fit to")});
			this.TableLayoutPanel5.SetRowSpan(this.PalRadioGroup_Scale, 2);
			this.PalRadioGroup_Scale.Size = new System.Drawing.Size(119, 58);
			this.PalRadioGroup_Scale.TabIndex = 36;
			// 
			// PalGroupControlPaper
			// 
			this.PalGroupControlPaper.Controls.Add(this.TableLayoutPanel3);
			this.PalGroupControlPaper.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText;
			this.PalGroupControlPaper.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalGroupControlPaper.Location = new System.Drawing.Point(3, 3);
			this.PalGroupControlPaper.Name = "PalGroupControlPaper";
			this.PalGroupControlPaper.Padding = new System.Windows.Forms.Padding(7, 5, 7, 5);
			this.PalGroupControlPaper.Size = new System.Drawing.Size(359, 125);
			this.PalGroupControlPaper.TabIndex = 5;
			this.PalGroupControlPaper.Text = "Paper";
			// 
			// TableLayoutPanel3
			// 
			this.TableLayoutPanel3.ColumnCount = 4;
			this.TableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 119F));
			this.TableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69F));
			this.TableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.TableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69F));
			this.TableLayoutPanel3.Controls.Add(this.PalTextEdit_PaperHeight, 3, 1);
			this.TableLayoutPanel3.Controls.Add(this.PalTLPLabel_PaperSize, 0, 0);
			this.TableLayoutPanel3.Controls.Add(this.PalTLPLabel_PaperWidth, 0, 1);
			this.TableLayoutPanel3.Controls.Add(this.PalTLPLabel_PaperHeight, 2, 1);
			this.TableLayoutPanel3.Controls.Add(this.PalTLPLabel_PageOrientation, 0, 2);
			this.TableLayoutPanel3.Controls.Add(this.PalEnumCombo_PaperSize, 1, 0);
			this.TableLayoutPanel3.Controls.Add(this.PalTextEdit_PaperWidth, 1, 1);
			this.TableLayoutPanel3.Controls.Add(this.TableLayoutPanel6, 1, 2);
			this.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top;
			this.TableLayoutPanel3.Location = new System.Drawing.Point(9, 28);
			this.TableLayoutPanel3.Name = "TableLayoutPanel3";
			this.TableLayoutPanel3.RowCount = 3;
			this.TableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.TableLayoutPanel3.Size = new System.Drawing.Size(341, 92);
			this.TableLayoutPanel3.TabIndex = 6;
			// 
			// PalTextEdit_PaperHeight
			// 
			this.PalTextEdit_PaperHeight.Location = new System.Drawing.Point(275, 29);
			this.PalTextEdit_PaperHeight.Name = "PalTextEdit_PaperHeight";
			this.PalTextEdit_PaperHeight.Properties.Mask.UseMaskAsDisplayFormat = true;
			this.PalTextEdit_PaperHeight.Properties.MaskSettings.Set("MaskManagerType", typeof(DevExpress.Data.Mask.NumericMaskManager));
			this.PalTextEdit_PaperHeight.Properties.MaskSettings.Set("mask", "##0\'\'");
			this.PalTextEdit_PaperHeight.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_PaperHeight.TabIndex = 14;
			// 
			// PalTLPLabel_PaperSize
			// 
			this.PalTLPLabel_PaperSize.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_PaperSize.Location = new System.Drawing.Point(3, 6);
			this.PalTLPLabel_PaperSize.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_PaperSize.Name = "PalTLPLabel_PaperSize";
			this.PalTLPLabel_PaperSize.Size = new System.Drawing.Size(23, 13);
			this.PalTLPLabel_PaperSize.TabIndex = 7;
			this.PalTLPLabel_PaperSize.Text = "Size:";
			// 
			// PalTLPLabel_PaperWidth
			// 
			this.PalTLPLabel_PaperWidth.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_PaperWidth.Location = new System.Drawing.Point(3, 32);
			this.PalTLPLabel_PaperWidth.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_PaperWidth.Name = "PalTLPLabel_PaperWidth";
			this.PalTLPLabel_PaperWidth.Size = new System.Drawing.Size(32, 13);
			this.PalTLPLabel_PaperWidth.TabIndex = 10;
			this.PalTLPLabel_PaperWidth.Text = "Width:";
			// 
			// PalTLPLabel_PaperHeight
			// 
			this.PalTLPLabel_PaperHeight.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_PaperHeight.Location = new System.Drawing.Point(191, 32);
			this.PalTLPLabel_PaperHeight.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_PaperHeight.Name = "PalTLPLabel_PaperHeight";
			this.PalTLPLabel_PaperHeight.Size = new System.Drawing.Size(35, 13);
			this.PalTLPLabel_PaperHeight.TabIndex = 13;
			this.PalTLPLabel_PaperHeight.Text = "Height:";
			// 
			// PalTLPLabel_PageOrientation
			// 
			this.PalTLPLabel_PageOrientation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.PalTLPLabel_PageOrientation.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalTLPLabel_PageOrientation.Location = new System.Drawing.Point(3, 58);
			this.PalTLPLabel_PageOrientation.Margin = new System.Windows.Forms.Padding(3, 6, 3, 3);
			this.PalTLPLabel_PageOrientation.Name = "PalTLPLabel_PageOrientation";
			this.PalTLPLabel_PageOrientation.Size = new System.Drawing.Size(58, 13);
			this.PalTLPLabel_PageOrientation.TabIndex = 16;
			this.PalTLPLabel_PageOrientation.Text = "Orientation:";
			// 
			// PalEnumCombo_PaperSize
			// 
			this.TableLayoutPanel3.SetColumnSpan(this.PalEnumCombo_PaperSize, 3);
			this.PalEnumCombo_PaperSize.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalEnumCombo_PaperSize.Location = new System.Drawing.Point(122, 3);
			this.PalEnumCombo_PaperSize.Name = "PalEnumCombo_PaperSize";
			this.PalEnumCombo_PaperSize.Properties.AutoComplete = false;
			this.PalEnumCombo_PaperSize.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
			new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.PalEnumCombo_PaperSize.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			this.PalEnumCombo_PaperSize.SelectedEnum = int.MinValue;
			this.PalEnumCombo_PaperSize.Size = new System.Drawing.Size(216, 20);
			this.PalEnumCombo_PaperSize.TabIndex = 8;
			// 
			// PalTextEdit_PaperWidth
			// 
			this.PalTextEdit_PaperWidth.Location = new System.Drawing.Point(122, 29);
			this.PalTextEdit_PaperWidth.Name = "PalTextEdit_PaperWidth";
			this.PalTextEdit_PaperWidth.Properties.Mask.UseMaskAsDisplayFormat = true;
			this.PalTextEdit_PaperWidth.Properties.MaskSettings.Set("MaskManagerType", typeof(DevExpress.Data.Mask.NumericMaskManager));
			this.PalTextEdit_PaperWidth.Properties.MaskSettings.Set("mask", "#0\'\'");
			this.PalTextEdit_PaperWidth.Size = new System.Drawing.Size(63, 20);
			this.PalTextEdit_PaperWidth.TabIndex = 11;
			// 
			// TableLayoutPanel6
			// 
			this.TableLayoutPanel6.AutoSize = true;
			this.TableLayoutPanel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.TableLayoutPanel6.ColumnCount = 2;
			this.TableLayoutPanel3.SetColumnSpan(this.TableLayoutPanel6, 3);
			this.TableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.TableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.TableLayoutPanel6.Controls.Add(this.PalTLPCheckEditLandscapeOrientation, 1, 0);
			this.TableLayoutPanel6.Controls.Add(this.PalTLPCheckEditPortraitOrientation, 0, 0);
			this.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TableLayoutPanel6.Location = new System.Drawing.Point(119, 52);
			this.TableLayoutPanel6.Margin = new System.Windows.Forms.Padding(0);
			this.TableLayoutPanel6.Name = "TableLayoutPanel6";
			this.TableLayoutPanel6.RowCount = 1;
			this.TableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.TableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.TableLayoutPanel6.Size = new System.Drawing.Size(222, 40);
			this.TableLayoutPanel6.TabIndex = 17;
			// 
			// PalTLPCheckEditLandscapeOrientation
			// 
			this.PalTLPCheckEditLandscapeOrientation.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalTLPCheckEditLandscapeOrientation.Location = new System.Drawing.Point(114, 4);
			this.PalTLPCheckEditLandscapeOrientation.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
			this.PalTLPCheckEditLandscapeOrientation.Name = "PalTLPCheckEditLandscapeOrientation";
			this.PalTLPCheckEditLandscapeOrientation.Properties.Caption = "Landscape";
			this.PalTLPCheckEditLandscapeOrientation.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio;
			this.PalTLPCheckEditLandscapeOrientation.Properties.RadioGroupIndex = 1;
			this.PalTLPCheckEditLandscapeOrientation.Size = new System.Drawing.Size(105, 20);
			this.PalTLPCheckEditLandscapeOrientation.TabIndex = 19;
			this.PalTLPCheckEditLandscapeOrientation.TabStop = false;
			// 
			// PalTLPCheckEditPortraitOrientation
			// 
			this.PalTLPCheckEditPortraitOrientation.Dock = System.Windows.Forms.DockStyle.Top;
			this.PalTLPCheckEditPortraitOrientation.Location = new System.Drawing.Point(3, 4);
			this.PalTLPCheckEditPortraitOrientation.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
			this.PalTLPCheckEditPortraitOrientation.Name = "PalTLPCheckEditPortraitOrientation";
			this.PalTLPCheckEditPortraitOrientation.Properties.Caption = "Portrait";
			this.PalTLPCheckEditPortraitOrientation.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio;
			this.PalTLPCheckEditPortraitOrientation.Properties.RadioGroupIndex = 1;
			this.PalTLPCheckEditPortraitOrientation.Size = new System.Drawing.Size(105, 20);
			this.PalTLPCheckEditPortraitOrientation.TabIndex = 18;
			this.PalTLPCheckEditPortraitOrientation.TabStop = false;
			// 
			// GanttChartExportDialog
			// 
			this.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace;
			this.Appearance.Options.UseBackColor = true;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(1240, 679);
			this.Location = new System.Drawing.Point(0, 0);
			this.MaximizeBox = true;
			this.Name = "GanttChartExportDialog";
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = " ";
			this.Controls.SetChildIndex(this.DXPanelRoot, 0);
			((System.ComponentModel.ISupportInitialize)(this.DXPanelBottom)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.DXPanelMain)).EndInit();
			this.DXPanelMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.DXPanelRoot)).EndInit();
			this.DXPanelRoot.ResumeLayout(false);
			this.TableLayoutPanel1.ResumeLayout(false);
			this.TableLayoutPanel1.PerformLayout();
			this.TableLayoutPanel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.PalGroup_PagesToExport)).EndInit();
			this.PalGroup_PagesToExport.ResumeLayout(false);
			this.tableLayoutPanel8.ResumeLayout(false);
			this.tableLayoutPanel8.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.SpinEdit_PagesFrom.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalRadioGroup_PagesToExport.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.SpinEdit_PagesTo.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControl_ScheduleOptions)).EndInit();
			this.PalGroupControl_ScheduleOptions.ResumeLayout(false);
			this.tableLayoutPanel7.ResumeLayout(false);
			this.tableLayoutPanel7.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_DateRangeStart.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalRadioGroup_DatesRange.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalEnumCombo_DateScale.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_DateRangeFinish.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControlPageMargins)).EndInit();
			this.PalGroupControlPageMargins.ResumeLayout(false);
			this.TableLayoutPanel4.ResumeLayout(false);
			this.TableLayoutPanel4.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginLeft.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginRight.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginTop.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_MarginBottom.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControl_PageScale)).EndInit();
			this.PalGroupControl_PageScale.ResumeLayout(false);
			this.TableLayoutPanel5.ResumeLayout(false);
			this.TableLayoutPanel5.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_PagesWide.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_ZoomScale.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalRadioGroup_Scale.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalGroupControlPaper)).EndInit();
			this.PalGroupControlPaper.ResumeLayout(false);
			this.TableLayoutPanel3.ResumeLayout(false);
			this.TableLayoutPanel3.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_PaperHeight.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalEnumCombo_PaperSize.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTextEdit_PaperWidth.Properties)).EndInit();
			this.TableLayoutPanel6.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.PalTLPCheckEditLandscapeOrientation.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PalTLPCheckEditPortraitOrientation.Properties)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}
}
