' Declares, for UnscannedModelStatFunction, fields holding a formula text segment, a local
' function string and a parsed Excel formula.
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation

Partial Public Class UnscannedModelStatFunction
    Inherits ModelStatFunction

    Private _FormulaSegment As TextSegment
    Private _LocalFunction As String
    Private m_ParsedFormula As ParsedExcelFormula

End Class
