' Declares the designer-side part of a simulation settings dialog: a DevExpress combo box with a
' label for correlations, private state fields, and four events bound to
' ISimulationSettingsDialog. The events are Private, but the Implements clauses expose them to
' callers holding the dialog through that interface.
Imports DevExpress.XtraEditors
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Simulation
Imports Stats = Galvator.Risk.Simulation.Stats
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SimulationSettingsDialog
	Inherits GalvatorDialog
	Implements ISimulationSettingsDialog

	'Required by the Visual Basic Form Designer
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Declared WithEvents so that any method with a Handles clause naming this field is attached
	''' automatically whenever the field is assigned.
	''' </summary>
	Friend WithEvents DXComboCorrelations As DevExpress.XtraEditors.ComboBoxEdit
	Friend WithEvents PalTLPLabelCorrelations As DT.CoreUI.PalTLPLabel

#Region "Private members"

	Private m_PreventEvents As Boolean
	Private m_SimulationNames() As String
	Private m_RiskContext As RiskContext
	Private m_ReportSettingsDialogClosedWithNoSelections As Boolean

#End Region '/ Private members

#Region "Events passed to SimCore"

	''' <summary>
	''' Subscribers attach through ISimulationSettingsDialog, because Private hides this event on
	''' the class itself.
	''' </summary>
	Private Event ResetToDefaults As ISimulationSettingsDialog.ResetToDefaultsEventHandler Implements ISimulationSettingsDialog.ResetToDefaults
	Private Event SetAsDefaults As ISimulationSettingsDialog.SetAsDefaultsEventHandler Implements ISimulationSettingsDialog.SetAsDefaults
	Private Event DisplayExcelRangeSelector As ISimulationSettingsDialog.DisplayExcelRangeSelectorEventHandler Implements ISimulationSettingsDialog.DisplayExcelRangeSelector
	Private Event DisplaySimulationNamesDialog As ISimulationSettingsDialog.DisplaySimulationNamesDialogEventHandler Implements ISimulationSettingsDialog.DisplaySimulationNamesDialog

#End Region '/ Events passed to SimCore

End Class
