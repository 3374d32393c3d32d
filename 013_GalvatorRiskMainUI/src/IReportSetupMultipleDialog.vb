Option Explicit On
Option Strict On

Imports Galvator.Risk.Main


Public Interface IReportSetupMultipleDialog

#Region "Event interfaces"

    ''' <summary>
    ''' p_Settings is ByRef, so a handler showing options for p_ReportType may hand back a
    ''' different ReportSetup. The dialog continues with whatever the variable holds after
    ''' raising.
    ''' </summary>
    Event ShowReportOptions(ByVal p_ReportType As ReportType, ByRef p_Settings As ReportSetup, ByVal p_SimulationResults As SimulationResults)

    Event ResetSettingsToDefault(ByVal settings As ReportSetup)

    Event SetSettingsToDefault(ByVal settings As ReportSetup)

#End Region

#Region "Method Interface"


    ''' <summary>
    ''' Set the dialog's current state according to the Report Setup object provided.
    ''' </summary>
    ''' <param name="p_Settings">The Report Setup object</param>
    Sub SetDialogState(ByVal p_Settings As ReportSetup)

    ''' <summary>
    ''' Retrieve the dialog's current state in a Report Setup object.
    ''' </summary>
    ''' <param name="p_Settings">The Report Setup object into which current state is copied.</param>
    Sub GetDialogState(ByVal p_Settings As ReportSetup)

    ''' <summary>
    ''' The range arrives as a String, the same form returned through
    ''' IReportSetupDialog.GetDialogState.
    ''' </summary>
    Sub UpdateReportRangeReferences(ByVal p_ReportType As ReportType, ByVal p_ReportSettings As ReportSetup, ByVal p_ExcelSelectedRange As String)

#End Region

End Interface
