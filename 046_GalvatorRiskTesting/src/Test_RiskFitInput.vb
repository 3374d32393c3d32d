' Checks the summary statistics that a fit run reports about its input data, and whether it flags
' input cells it could not use. Each test opens Fit_AllDataTypes.xls, runs PerformFit on the
' ContSampleFit definition and reads FitInput from the result. It then closes the file unsaved in
' a Finally block, so cell edits do not carry over to the next test.
Imports Galvator.DT.Core.Library.Testing

Public Class Test_RiskFitInput
    Inherits TestSet

#Region "Basic Test"

    Public Shared Sub Test_RiskFitInput_BasicTest(p_TestHelper As ITestHelper)
        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup -- open the file, perform fit, get value
            Dim x = p_TestHelper.Assert
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim fitResults = XDK.Risk.Fits("ContSampleFit").PerformFit()
            Dim fitInput = fitResults.FitInput
            ' Exercise
            x.EqualStrings("ContSampleFit", fitInput.Name, "Name", True)
            x.EqualBooleans(False, fitInput.ValuesWereIgnored, "ValuesWereIgnored")
            ' The expected values come from the saved data in the test file; a tolerance of
            ' 0.00005 demands a match to about four decimal places, while XToP below is allowed
            ' ten times that.
            x.EqualDoubles(0.0102, fitInput.Minimum, "Minimum", 0.00005)
            x.EqualDoubles(0.9863, fitInput.Maximum, "Maximum", 0.00005)
            x.EqualDoubles(0.5, fitInput.Mean, "Mean", 0.00005)
            x.EqualDoubles(0.7703, fitInput.Mode, "Mode", 0.00005)
            x.EqualDoubles(0.2686, fitInput.StdDeviation, "Std.Deviation", 0.00005)
            x.EqualDoubles(-0.05936, fitInput.Skewness, "Skewness", 0.00005)
            x.EqualDoubles(1.93236, fitInput.Kurtosis, "Kurtosis", 0.00005)
            x.EqualDoubles(0.4825, fitInput.PToX(0.5), "PtoX(.5)", 0.00005)
            x.EqualDoubles(0.507, fitInput.XToP(0.5), "XtoP(.5)", 0.0005)
        Finally
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try
    End Sub

#End Region

#Region "ValuesWereIgnored Test"

    Public Shared Sub Test_RiskFitInput_ValuesWereIgnored(p_TestHelper As ITestHelper)
        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            ' Setup -- open the file and unmodified fitinput
            Dim x = p_TestHelper.Assert
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim ws = CType(testFile.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            Dim fitResults = XDK.Risk.Fits("ContSampleFit").PerformFit()
            Dim fitInput = fitResults.FitInput
            ' Exercise
            fitInput = XDK.Risk.Fits("ContSampleFit").PerformFit().FitInput
            x.EqualBooleans(False, fitInput.ValuesWereIgnored, "A")

            ' A10 must lie inside ContSampleFit's data range; every change to it is followed by a
            ' fresh PerformFit, because the flag is read from the result of one run.
            ws("A10").Value = "FOO"

            fitInput = XDK.Risk.Fits("ContSampleFit").PerformFit().FitInput
            x.EqualBooleans(True, fitInput.ValuesWereIgnored, "B")

            ' A blank cell inside the range is also expected to be reported as ignored, not passed
            ' over silently.
            ws("A10").Value = ""

            fitInput = XDK.Risk.Fits("ContSampleFit").PerformFit().FitInput
            x.EqualBooleans(True, fitInput.ValuesWereIgnored, "C")

            ws("A10").Value = "#VALUE!"
            ' Confirms the cell now holds an error value rather than text, so case D really tests
            ' an error cell.
            x.IsTrue(
                p_TestHelper.ExcelApplication.WorksheetFunction.IsError(ws("A10")), "Pre D: Error in cell")

            fitInput = XDK.Risk.Fits("ContSampleFit").PerformFit().FitInput
            x.EqualBooleans(True, fitInput.ValuesWereIgnored, "D")

            ' Test No Ignored values

            ws("A10").Value = 1

            ' Putting a number back in A10 must clear the flag, showing it reflects the current
            ' data and is not carried over from earlier runs.
            fitInput = XDK.Risk.Fits("ContSampleFit").PerformFit().FitInput
            x.EqualBooleans(False, fitInput.ValuesWereIgnored, "E")
        Finally
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try
    End Sub

#End Region

End Class
