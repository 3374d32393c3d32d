' Declares, for ScannedModelOutput, the field that holds the native Excel simulation Output
' object.
Imports System.Reflection
Imports Galvator.Risk.Main.FunctionUtilities
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation.Excel

Partial Public Class ScannedModelOutput
    Inherits ModelOutput

#Region " Modeloutput Implementation "

#End Region

#Region " Private Member Variables "

    Private m_NativeOutput As Output

#End Region

End Class
