Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' GetDialogState takes the group ByRef, so the caller's variable may be replaced, not only
''' filled.
''' </summary>
Public Interface IAdvancedSensitivityInputDialog

#Region "Events"

    Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs)

#End Region

    ''' <summary>
    ''' Initializes the state of the Advanced Sensitivity Analysis Input dialog
    ''' </summary>
    ''' <param name="p_Settings">The associated input group</param>
    Sub SetDialogState(p_Settings As AdvSensitivityAnalysisSetup.InputGroup)

    ''' <summary>
    ''' Copies the state of the dialog to an instance of InputGroup
    ''' </summary>
    ''' <param name="p_Settings">The input group object onto which to copy the dialog state</param>
    Sub GetDialogState(ByRef p_Settings As AdvSensitivityAnalysisSetup.InputGroup)
End Interface

Public Interface IAdvancedSensitivityAnalysisDialog

    ''' <summary>
    ''' None is first and so 0, the value ActionToPerform holds when no other action is
    ''' recorded.
    ''' </summary>
    Enum Action
        None
        SaveAndExit
        PerformAnalysis
    End Enum

#Region "Events"

    ''' <summary>
    ''' Both group events pass the group ByRef, so the handler can replace it and the dialog
    ''' sees the replacement after RaiseEvent returns.
    ''' </summary>
    Event AddInputGroup(ByRef p_InputGroup As AdvSensitivityAnalysisSetup.InputGroup)
    Event EditInputGroup(ByRef p_InputGroup As AdvSensitivityAnalysisSetup.InputGroup)
    Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs)
    Event UpdateCallout(p_CellToMonitor As Microsoft.Office.Interop.Excel.Range)
    ''' <summary>
    ''' Groups arrive as IEnumerable, so a handler should not rely on indexing or a count.
    ''' </summary>
    Event RequestedBaseValues(p_Groups As IEnumerable(Of AdvSensitivityAnalysisSetup.InputGroup))
#End Region

    ReadOnly Property ActionToPerform As Action

    ''' <summary>
    ''' Initializes the state of the Advanced Sensitivity Analysis dialog
    ''' </summary>
    ''' <param name="p_Settings">The associated input groups</param>
    Sub SetDialogState(p_Settings As AdvSensitivityAnalysisSetup)

    ''' <summary>
    ''' Copies input groups from the dialog to the back end
    ''' </summary>
    ''' <param name="p_Settings">The settings object</param>
    Sub GetDialogState(ByRef p_Settings As AdvSensitivityAnalysisSetup)

End Interface
