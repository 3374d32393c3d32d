' Declares the controls, events and shared state of a report setup dialog that derives from
' GalvatorDialog and implements IReportSetupDialog, and overrides disposal so its component
' container is released. The four events are tied to the interface's events, so code holding the
' dialog only as IReportSetupDialog can subscribe to them. The private fields carry state across
' the class's methods and start at their type defaults: Nothing, zero or False.
Option Explicit On
Option Infer On

Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ReportsSetupDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IReportSetupDialog

    'The form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose (disposing True) and only if the
        ' container was created; a call with disposing False leaves managed components alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base dispose runs on every path, after the components, so base cleanup always
        ' follows component cleanup.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are declared WithEvents, methods of this class can bind to the controls
    ''' with Handles clauses, and assigning a new control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents TLPanelOuter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupDestination As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelDestination As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckOpenInApplication As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLabelApplicationType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalEnumComboApplicationType As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents DXGroupOptionsScenarios As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelPreview As System.Windows.Forms.Panel
    Friend WithEvents DocumentViewerPreview As DevExpress.XtraPrinting.Preview.DocumentViewer
    Friend WithEvents DXButtonPreview As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveFileDialogPlacement As System.Windows.Forms.SaveFileDialog
    Friend WithEvents DXGroupSelection As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DXButtonDefineScenarios As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXLabelScenario3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelScenario2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelScenario1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TileBarReportGallery As DevExpress.XtraBars.Navigation.TileBar
    Friend WithEvents TileBarGroupReportsGallery As DevExpress.XtraBars.Navigation.TileBarGroup
    Friend WithEvents TLPanelOptionsScenarios As TableLayoutPanel
    Friend WithEvents TLPanelWidth As TableLayoutPanel
    Friend WithEvents TLPanelSelection As TableLayoutPanel
    Friend WithEvents PalTLPSimulationSelectorLabel As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalRadioGroupSelectionModeAllItems As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalRadioGroupSelectionModeSomeItems As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalComboEditSimulationSelector As CustomEditSimulationSelector

    ''' <summary>
    ''' Raising any of these events reaches subscribers attached through IReportSetupDialog, because
    ''' each one is bound to its interface event by Implements.
    ''' </summary>
    Public Event DisplayScenarioAnalysisSettingsDialog As IReportSetupDialog.DisplayScenarioAnalysisSettingsDialogEventHandler Implements IReportSetupDialog.DisplayScenarioAnalysisSettingsDialog
    Public Event DisplaySensitivitySettingsDialogForOutputReport As IReportSetupDialog.DisplaySensitivitySettingsDialogForOutputReportEventHandler Implements IReportSetupDialog.DisplaySensitivitySettingsDialogForOutputReport
    Public Event DisplaySensitivitySettingsDialogForSensitivityReport As IReportSetupDialog.DisplaySensitivitySettingsDialogForSensitivityReportEventHandler Implements IReportSetupDialog.DisplaySensitivitySettingsDialogForSensitivityReport
    Public Event TileBarSelectionChanged As IReportSetupDialog.TileBarSelectionChangedEventHandler Implements IReportSetupDialog.TileBarSelectionChanged

    Dim m_RiskContext As Risk.Main.RiskContext
    ''' <summary>
    ''' Two separate ReportSetup references are held, and either can point to a different object
    ''' than the other.
    ''' </summary>
    Dim m_ReportSetup As Risk.Main.ReportSetup
    Dim m_ReportSetupUpdate As Risk.Main.ReportSetup
    Dim m_SimulatedResults As Risk.Main.SimulationResults
    Dim m_ExcelRangeSelectorValidationCallback As DT.XLUtil.ExcelRangeSelectorValidationCallback

    Dim m_NumberOfInputs As Integer
    Dim m_NumberOfOutputs As Integer
    ''' <summary>
    ''' A CheckState holds Checked, Unchecked or Indeterminate, so this field can keep a three-way
    ''' state rather than a Boolean; it starts as Unchecked, the zero value.
    ''' </summary>
    Dim m_SavedDestination As System.Windows.Forms.CheckState

    ''' <summary>
    ''' These Boolean flags start False, and being plain fields they are seen by every method of the
    ''' class.
    ''' </summary>
    Dim m_DisableUpdates As Boolean
    Dim m_MultipleReportSetup As Boolean
    Dim m_PreviewMode As Boolean
    Dim m_SelectedReportType As Risk.Main.ReportType
    ' Selection Type ( Input / Output ) 
    Dim m_SelectionType As SelectionInputOutputType
    ' For simulation Data
    Dim m_TileIsChanged As Boolean
    Dim m_CurrentWorkbook As Microsoft.Office.Interop.Excel.Workbook

    ' Simulation Selector
    Dim m_AllSimulationsSelected As Boolean
    ''' <summary>
    ''' Starts False; as a field it keeps its value between event handler calls rather than being
    ''' reset on each call.
    ''' </summary>
    Dim m_ProcessingSimulationCheck As Boolean
    Dim m_DisableSimulationListEvents As Boolean
    Dim m_SimulationListBox As DevExpress.XtraEditors.CheckedListBoxControl

    ' Number of Fixed inputs outputs 
    Dim m_ReportMaximumNumberInputsOutputs As Integer
    ' Last Report 
    Dim m_CurrentReportType As Main.ReportType
    ''' <summary>
    ''' Starts as Nothing, so any member read through it before assignment raises a
    ''' NullReferenceException.
    ''' </summary>
    Dim _DialogConfiguration As ReportSetupDialogConfiguration

End Class
