' Checks a simple schedule risk model workbook after simulation. It opens the test file through
' the helper, then compares the minimum, maximum and error-sample count of simulated outputs 0 to
' 5 against fixed expected values. Next it compares the critical index cells V3 to V21 on the
' Model sheet. Outputs are read by index from XDK.Risk.Simulation.Results rather than from the
' worksheet, so the expected values are tied to output order. The workbook is closed without
' saving even when an exception is raised.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core.Automation.Testing

''' <summary>
''' Tests for Galvator Simple SRA Model
''' </summary>
Public Class Test_SRA_Simple : Inherits SRATestSet


    ''' <summary>
    ''' Simple SRA Model tests.
    ''' </summary>
    ''' <param name="p_TestHelper">Microsoft Excel Automation Test Helper</param>
    Public Shared Sub Test_SRA_Simple(ByVal p_TestHelper As ITestHelper)
        ' Declared outside the Try and set to Nothing, so the Finally block closes a workbook only
        ' if the open succeeded.
        Dim l_Workbook As Workbook = Nothing
        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert
            ' If this call throws, l_Workbook stays Nothing and the Finally block skips Close.
            l_Workbook = p_TestHelper.OpenTestFile("SRA_Simple.xlsx", True)
            ' The sheet is looked up by name, and every critical index check below reads from it,
            ' so renaming the sheet breaks all of those checks.
            Dim l_Worksheet As Worksheet = l_Workbook.Worksheets("Model")
            l_Assert = p_TestHelper.Assert
                ' Each assertion fetches its output again by index. Outputs 0 and 1 share the same
                ' bounds, so swapping them would go unnoticed here, but swapping 0 and 2 would
                ' fail.
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 0, Nothing).Minimum, 44837.64444444444, "Party over / Start Minimum")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 0, Nothing).Maximum, 44872.395833333336, "PrParty over / Start Maximum ")
                ' The error count is compared with EqualDoubles like the bounds, and every output
                ' in this block expects 0.
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 0, Nothing).NumSamplesError, 0, "Party over / Start Errors ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 1, Nothing).Minimum, 44837.64444444444, "Party over / Finish Minimum")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 1, Nothing).Maximum, 44872.395833333336, "Party over / Finish Maximum ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 1, Nothing).NumSamplesError, 0, "Party over / Finish Errors ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 2, Nothing).Minimum, 44767.333333333336, "BirthdayParth / Start Minimum")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 2, Nothing).Maximum, 44767.333333333336, "BirthdayParth / Start Maximum ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 2, Nothing).NumSamplesError, 0, "BirthdayParth / Start Errors ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 3, Nothing).Minimum, 44837.64444444444, "BirthdayParth / Finish Minimum")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 3, Nothing).Maximum, 44872.395833333336, "BirthdayParth / Finishe Maximum ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 3, Nothing).NumSamplesError, 0, "BirthdayParth / Finish Errors ")
                ' Output 4 has much smaller values than the other outputs, ranging from 50.81 to
                ' 75.19, a spread of 24.38.
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 4, Nothing).Minimum, 50.81, "BirthdayParth / Duration Minimum")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 4, Nothing).Maximum, 75.19, "BirthdayParth / Duration Maximum ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 4, Nothing).NumSamplesError, 0, "BirthdayParth / Duration Errors ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 5, Nothing).Minimum, 44767.333333333336, "Planning Phase / Start Minimum")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 5, Nothing).Maximum, 44767.333333333336, "Planning Phase / Start Maximum ")
                l_Assert.EqualDoubles(XDK.Risk.Simulation.Results.GetSimulatedOutput( 5, Nothing).NumSamplesError, 0, "Planning Phase / Start Errors ")

            ' Each row from 3 to 21 is checked once, and every expected value lies between 0 and
            ' 1. Only V5 (0.492) and V8 (0.509) fall strictly between those bounds. All these
            ' checks share one label, so a failure message does not identify the row.
            l_Assert.EqualDoubles(l_Worksheet.Range("V3").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V4").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V5").Value2, 0.492, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V6").Value2, 0, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V7").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V8").Value2, 0.509, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V9").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V10").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V11").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V12").Value2, 0, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V13").Value2, 0, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V14").Value2, 0, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V15").Value2, 0, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V16").Value2, 0, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V17").Value2, 0, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V18").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V19").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V20").Value2, 1, "Critical Index")
            l_Assert.EqualDoubles(l_Worksheet.Range("V21").Value2, 1, "Critical Index")

        Finally
            ' Close(False) discards any changes, so the test file on disk stays unchanged for the
            ' next run.
            If l_Workbook IsNot Nothing Then
                l_Workbook.Close(False)
            End If
        End Try
    End Sub

End Class
