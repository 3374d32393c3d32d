' Declares the time-series definition dialog's contract, which switches between a
' function-selector view and a panel-edit view through UIMode. The handler pushes a TSDefinition
' in through the write-only Definition property and a series range through UpdateSeriesRange.
' Events report selections, parameter edits, range requests, animation ticks and graph commands
' back out.
Option Explicit On
Option Strict on

Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports MSExcel = Microsoft.Office.Interop.Excel

Public Interface IDefineTSDialog
    ''' <summary>
    ''' The members take the values 0 and 1 in order, so an InterfaceMode value that was never set
    ''' reads as FunctionSelector.
    ''' </summary>
    Enum InterfaceMode
        FunctionSelector
        PanelEdit
    End Enum

#Region "Accessors"
    Property Redraw As Boolean
    Property UIMode As InterfaceMode
    ''' <summary>
    ''' The property is WriteOnly, so callers can assign a definition but cannot read it back
    ''' through this interface.
    ''' </summary>
    WriteOnly Property Definition As TSDefinition
    Property Graph As Galvator.DT.Graphing.Graph
    Property GraphRedraw As Boolean
    Property FormulaText As String
#End Region


#Region "Events"
    Event DistributionSelected(ByVal p_DistFunctionName As String)
    Event DistributionParametersUpdated()
    Event SeriesRangeUpdateRequested(ByVal p_SeriesRange As MSExcel.Range)
    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)
    Event GraphAnimationTick()
    Event ChartInExcel(ByVal p_Graph As Galvator.DT.Graphing.Graph)
    Event DisplayHelp(ByVal p_HelpContext As HelpContext)
    Event CurrentDistributionHelpRequest()
    ''' <summary>
    ''' As in the other dialogs, the handler assigns the ByRef close flag, and the raiser reads it
    ''' after RaiseEvent.
    ''' </summary>
    Event HandleDialogOK(ByRef p_ActuallyCloseWindow As Boolean)

    'These methods replace access to the distribution panel
    Event DisplayGraphFormattingOptions(ByVal p_GraphControl As DT.Graphing.GraphControl)
    Event ResetGraphToDefaults()
    Event ShowSamplePath(ByVal p_Show As Boolean)
    Event SwitchedAnimation(ByVal p_TurnedOn As Boolean)


#End Region

#Region "Methods"
    Sub UpdateDialogState()
    Sub UpdateSeriesRange(ByVal p_SeriesRange As MSExcel.Range)
#End Region
End Interface
