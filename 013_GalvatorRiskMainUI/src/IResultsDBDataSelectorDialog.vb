' Defines a dialog for choosing which simulated inputs, outputs and custom statistics to take from
' a results database. SetDialogState receives the SimulationResults ByRef. GetDialogState returns
' the three selections as ByRef sequences. Simulation and display-mode changes are raised as
' events, and UpdateDialogState refreshes the dialog.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

Imports MSO = Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Interface IResultsDBDataSelectorDialog

#Region "Events"

    Event ActiveSimulationChanged(ByVal p_SimIndex As Integer)

    Event DisplayModeChanged(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode)

    Event DisplayPercentileDefaultsDialog()

#End Region

#Region "Properties"

    ReadOnly Property DialogConfiguration() As ResultsDBDataSelectorDialogConfiguration

#End Region

#Region "Method Interface Functions"

    Sub SetDialogState(ByRef p_Filters As SimulationResults)

    Sub GetDialogState(ByRef p_SelectedInputs As IEnumerable(Of SimulatedResult), ByRef p_SelectedOutputs As IEnumerable(Of SimulatedResult), ByRef p_SelectedStatisticFunctions As IEnumerable(Of CustomStatisticModel))

    Sub UpdateDialogState()

#End Region

End Interface
