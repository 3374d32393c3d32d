' Declares part of a designer-generated graphing preferences dialog: critical-path controls
' (colour, fill pattern for original and iteration tasks, Gantt display checkbox), two
' settings-dialog events exposed through IGraphingPreferencesDialog, and fields for a RiskContext
' and default sensitivity and scenario settings.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI

Imports DevExpress.XtraEditors

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class GraphingPreferencesDialog
    Inherits GalvatorDialog
    Implements IGraphingPreferencesDialog

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PalColorCriticalPathOriginalTasks As DT.CoreUI.PalColorPicker
    Friend WithEvents DXLabelCriticalPathIterationTasks As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelCriticalPathOriginalTasks As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' WithEvents lets handlers elsewhere in this partial class attach to these combos with Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents PalFillStyleOriginalTasksPattern As DT.CoreUI.PalFillStyleCombo
    Friend WithEvents PalFillStyleIterationTasksPattern As DT.CoreUI.PalFillStyleCombo
    Friend WithEvents DXCheckGanttDisplayCriticalPath As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLabelCriticalPathColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelCriticalPathPattern As DevExpress.XtraEditors.LabelControl

    ''' <summary>
    ''' Typed with the interface's own delegate so code holding only IGraphingPreferencesDialog can
    ''' subscribe.
    ''' </summary>
    Public Event ShowSensitivitySettingsDialog As IGraphingPreferencesDialog.ShowSensitivitySettingsDialogEventHandler Implements IGraphingPreferencesDialog.ShowSensitivitySettingsDialog
    Public Event ShowScenarioSettingsDialog As IGraphingPreferencesDialog.ShowScenarioSettingsDialogEventHandler Implements IGraphingPreferencesDialog.ShowScenarioSettingsDialog

    Private m_Context As RiskContext
    Private m_PreventEvents As Boolean

    ''' <summary>
    ''' Both default-settings fields stay Nothing until assigned.
    ''' </summary>
    Private m_DefaultSensitivitySettings As SensitivitySettings
    Private m_DefaultScenarioSettings As ScenarioSettings

End Class
