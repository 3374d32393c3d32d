' Declares, for ScannedModelInput, the field that holds the native simulation Input object.
Imports System.Reflection
Imports Galvator.Risk.Main.FunctionUtilities
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Native
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.ParseExcelFormula

Partial Public Class ScannedModelInput
    Inherits ModelInput

#Region " ModelInput Implementation "

#Region " Basic Properties "

#End Region

#Region " Extended Properties "

#End Region

#Region " Distribution properties "

#End Region

#Region " Time series-related properties "

#End Region

#Region " Correlation-related properties "

#End Region

#End Region

#Region " Private Member Variables "

    ''' <summary>
    ''' Typed as DT.Simulation.Excel.Input, the simulation library's Excel input object.
    ''' </summary>
    Private m_NativeInput As DT.Simulation.Excel.Input

#End Region

End Class
