' Holds what the optimizer does once it stops: whether to show options to the user, which summary
' and logs to write, which solution to keep and where reports go. The constructor sets the
' defaults: show options, keep the best solution, reports in a new workbook, no summary or logs.
Imports Galvator.DT

Public Class OptStoppingOptions
    Public Sub New()
        AtEndShowOptionsToUser = True
        AtEndGenerateOptimizationSummary = False
        AtEndWriteLogOfAllTrials = False
        AtEndWriteLogOfProgressSteps = False
        SolutionToKeep = OptimizerWhichSolution.Best
        ReportsGenerateIn = Reporting.ReportExcelWorkbookType.NewWorkbook
    End Sub

    Public Property AtEndShowOptionsToUser As Boolean
    Public Property AtEndGenerateOptimizationSummary As Boolean
    Public Property AtEndWriteLogOfAllTrials As Boolean
    Public Property AtEndWriteLogOfProgressSteps As Boolean

    Public Property SolutionToKeep As OptimizerWhichSolution

    Public Property ReportsGenerateIn As Reporting.ReportExcelWorkbookType

    ''' <summary>
    ''' The constructor leaves this unset, so it starts False.
    ''' </summary>
    Public Property StopConstraintSolver_FixedSeed As Boolean
End Class
