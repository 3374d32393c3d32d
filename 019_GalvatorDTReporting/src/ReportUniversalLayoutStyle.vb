''' -----------------------------------------------------------------------------
''' <summary>
''' A master list of all possible report layouts
''' </summary>
''' -----------------------------------------------------------------------------
''' <summary>
''' Values are implicit and run from 0, so inserting a member renumbers every later one.
''' </summary>
Public Enum ReportUniversalLayoutStyle
    None

    '' report layouts
    OutputsLargeGraphs
    ''' <summary>
    ''' These numbers do not line up with ReportLayoutStyle, so do not cast between the two enums.
    ''' </summary>
    OutputsTornadoGraphAndTable
    OutputsLegacyQuickReportV7
    OutputsOverlaidOutputs
    OutputsOverlaidSimulations
    OutputsLargeTables
    InputsLargeGraphs
    InputsDistributionGraphAndTable
    InputsLegacyQuickReportV7
    InputsOverlaidInputs
    InputsOverlaidSimulations
    InputsLargeTablesInputs
    DetailsInputsOutputs
    DetailsOutputs
    DetailsInputs
    DetailsInputsOutputsTable
    SensitivityTable
    SensitivityGraphTable
    SensitivityScatter
    SensitivityGraphScatter
    ScenariosTable
    ScenariosGraphTable
    ScenariosScatter
    ScenariosGraphScatter
    SummaryInputsOutputs
    SummaryOutputs
    SummaryInputs
    SummaryInputsOutputsTable
    InputsTimeSeries
    WarningReport
    SimulationDataOutputsInputs
    SimulationDataOutputs
    SimulationDataInputs

End Enum
