/*
 * Builds the SRA dialog controllers and the Gantt chart window controller from a context, a view
 * and the settings or schedules they act on. Each constructor passes the context and the view,
 * cast to Form, to the base class, so a view that is not a Form throws InvalidCastException at
 * construction. Two controllers take a TaskTableSettings only to keep the names of its visible
 * columns. The Gantt controller can create its own window from the schedule's options, and it
 * fills that window with data before returning.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA
{
    // Constructors of the dialog and window controllers: each keeps its view and model and joins the view's events to
    // the controller's handlers.

    internal partial class SRASettingsDialogController
    {
        /// <summary>
        /// The schedule type is written into the view's configuration here, so the dialog knows it
        /// before it is first shown.
        /// </summary>
        private SRASettingsDialogController(RiskContext p_Context, ISRASettingsDialog p_View, SRASettings p_Settings, ScheduleType p_ScheduleType) :
            base(p_Context, (Form)p_View)
        {
            m_View = p_View;
            m_Settings = p_Settings;
            m_View.DialogConfiguration.ScheduleType = p_ScheduleType;
            m_View.SetAsDefaults += m_View_SetAsDefaults;
            m_View.ResetToDefaults += m_View_ResetToDefaults;
            m_View.ActiveTabChanged += m_View_ActiveTabChanged;
        }
    }

    internal partial class SRAScheduleAuditDialogController
    {
        /// <summary>
        /// Only report generation is wired; the view raises nothing else this controller answers.
        /// </summary>
        private SRAScheduleAuditDialogController(RiskContext p_Context, ISRAScheduleAuditDialog p_View) : base(p_Context, (Form)p_View)
        {
            m_View = p_View;
            m_View.GenerateReportRequested += View_GenerateReportRequested;
        }
    }

    internal partial class SRAReimportSettingsDialogController
    {
        /// <summary>
        /// Both the import settings and the schedule settings are kept, since the schedule settings
        /// dialog can be opened from this one.
        /// </summary>
        private SRAReimportSettingsDialogController(RiskContext p_Context, ISRAReimportSettingsDialog p_View, SRAImportSettings p_ImportSettings, SRASettings p_Settings) :
            base(p_Context, (Form)p_View)
        {
            m_View = p_View;
            m_ImportSettings = p_ImportSettings;
            m_Settings = p_Settings;
            m_View.DisplayScheduleSettingsDialog += m_View_DisplayScheduleSettingsDialog;
        }
    }

    internal partial class SRAModelDefinitionDialogController
    {
        /// <summary>
        /// The settings are kept for editing, while the table settings are used only once to list
        /// visible columns.
        /// </summary>
        private SRAModelDefinitionDialogController(RiskContext p_Context, ISRAModelDefinitionDialog p_View, TaskTemplateSettings p_Settings, TaskTableSettings p_TableSettings) :
            base(p_Context, (Form)p_View)
        {
            m_View = p_View;
            m_Settings = p_Settings;
            // A snapshot taken at construction: with columns A (visible), B (hidden) and C
            // (visible) it holds ["A", "C"], and later visibility changes do not alter it.
            m_VisibleColumns = p_TableSettings.Columns.Where(x => x.Visible).Select(x => x.ColumnName).ToList();
            m_View.SetAsDefaults += m_View_SetAsDefaults;
            m_View.ResetToDefaults += m_View_ResetToDefaults;
        }
    }

    internal partial class SRAImportTimeUnitDialogController
    {
        /// <summary>
        /// Only the view is kept; no view events are subscribed.
        /// </summary>
        private SRAImportTimeUnitDialogController(RiskContext p_Context, ISRAImportTimeUnitDialog p_View) : base(p_Context, (Form)p_View)
        {
            m_View = p_View;
        }
    }

    internal partial class SRAImportChangesPreviewDialogController
    {
        /// <summary>
        /// Both schedules are kept so that the view can ask for each task field's value on either
        /// side of the reimport.
        /// </summary>
        private SRAImportChangesPreviewDialogController(RiskContext p_Context, ISRAImportChangesPreviewDialog p_View, SRASchedule p_OldSRASchedule,
            SRASchedule p_NewSRASchedule, IEnumerable<ReimportChangeLog> p_ChangeLog) : base(p_Context, (Form)p_View)
        {
            m_View = p_View;
            m_OldSRASchedule = p_OldSRASchedule;
            m_NewSRASchedule = p_NewSRASchedule;
            m_View.DisplayModeChanged += View_DisplayModeChanged;
            m_View.GenerateReportRequested += View_GenerateReportRequested;
            // The view pulls cell values through these two events rather than being given them up
            // front, one handler for the old schedule and one for the new.
            m_View.GetOldTaskFieldValue += View_GetOldColumnValue;
            m_View.GetNewTaskFieldValue += View_GetNewColumnValue;
        }
    }

    internal partial class SRAClearModelDialogController
    {
        private SRAClearModelDialogController(RiskContext p_Context, ISRAClearModelDialog p_View, TaskTableSettings p_TableSettings) : base(p_Context, (Form)p_View)
        {
            m_View = p_View;
            // Same visible-column snapshot as in the model definition controller, taken once from
            // the table settings.
            m_VisibleColumns = p_TableSettings.Columns.Where(x => x.Visible).Select(x => x.ColumnName).ToList();
        }
    }

    public partial class GanttChartWindowController
    {
        private readonly RiskContext m_Context;

        /// <summary>
        /// Creates the window from the schedule's Gantt chart options, so p_SRASchedule must not be
        /// null; it is dereferenced before the chained constructor runs.
        /// </summary>
        internal GanttChartWindowController(RiskContext p_Context, SRAMain p_SRAMain, AddinWindowManager p_WindowManager, GanttChartMode p_GanttChartMode, SRASchedule p_SRASchedule) :
            this(p_Context, p_SRAMain, p_WindowManager, p_GanttChartMode, p_SRASchedule, new GanttChartWindow(p_Context, p_SRASchedule.Settings.GanttChartOptions))
        {
        }

        private GanttChartWindowController(RiskContext p_Context, SRAMain p_SRAMain, AddinWindowManager p_WindowManager, GanttChartMode p_GanttChartMode,
            SRASchedule p_SRASchedule, GanttChartWindow p_View) : base(p_Context, p_View, p_WindowManager, true)
        {
            m_Context = p_Context;
            m_View = p_View;
            m_SRAMainObject = p_SRAMain;
            // Schedule, mode and timescale are all stored before UpdateDataSource runs at the end
            // of the constructor.
            SRASchedule = p_SRASchedule;
            GanttChartMode = p_GanttChartMode;
            // The timescale starts from whatever unit the new view opened with.
            m_TimescaleUnit = p_View.TimescaleUnit;
            // The column and panel sizes the last Gantt window saved on closing.
            m_View.SavedDimensions = s_SavedDimensions;
            m_View.FocusedTaskChanged += Form_FocusedTaskChanged;
            m_View.ChangeChartMode += Form_ChangeChartMode;
            m_View.ChangeSimulationIndex += Form_ChangeSimulationIndex;
            m_View.GetTaskStatistics += Form_GetTaskStatistics;
            m_View.DisplayGanttChartOptions += Form_DisplayGanttChartOptions;
            m_View.DisplayExportGanttChart += Form_DisplayExportGanttChart;
            // The window opens on the schedule's tasks; a probabilistic chart without simulation results ends here with the message.
            UpdateDataSource();
        }
    }
}
