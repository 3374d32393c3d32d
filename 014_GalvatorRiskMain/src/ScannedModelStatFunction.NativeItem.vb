' Declares, for ScannedModelStatFunction, the field that holds the native CellRefFunc item from
' the Excel simulation library.
Imports Galvator.Risk.Main.FunctionUtilities
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Native
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula

Partial Public Class ScannedModelStatFunction
    Inherits ModelStatFunction

    Private m_NativeItem As DT.Simulation.Excel.CellRefFunc

End Class
