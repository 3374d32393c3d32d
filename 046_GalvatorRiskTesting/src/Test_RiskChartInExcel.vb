' Tests that risk graphs built from simulation results or model inputs can be placed as Excel
' charts in three ways: in the active workbook, in a new workbook, and at a given cell. Each test
' opens Finance.xls through the helper, builds a RiskGraph, calls ChartInExcelFormat, and passes
' the returned chart to a shared assertion routine. That routine finds the chart again through the
' Excel application and checks that it is the same object. Finally blocks close every workbook the
' test opened or created, without saving.
Imports Galvator.Risk.XDK

Public Class Test_RiskChartInExcel
    Inherits TestSet

    ''' <summary>
    ''' Graphs the distribution of the simulated input in C35 and places it in the active workbook,
    ''' where the assertion expects it as the last chart on the last worksheet.
    ''' </summary>
    Public Shared Sub Test_RiskChartInExcel_SimulatedInputInNewSheet(
         ByVal p_TestHelper As ITestHelper)

        ' Declared before Try and set to Nothing so the Finally block can tell whether opening the
        ' file succeeded.
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try

            xlBook = p_TestHelper.OpenTestFile("Finance.xls", True)
            Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet =
                xlBook.Worksheets("Sheet1")

            Dim testAssert As IAssert = p_TestHelper.Assert
            Dim xsin As RiskSimulatedResult =
                Risk.Simulation.Results.GetSimulatedInput(xlSheet.Range("C35"))

            Dim graph As RiskGraph = Risk.Simulation.Results.GraphDistribution(xsin)
            Dim chartplacement As RiskChartInExcelPlacement =
                RiskChartInExcelPlacement.ActiveWorkbook
            ' ChartInExcelFormat returns Object; it is converted to Chart when passed to the
            ' assertion routine's Chart parameter.
            Dim placedchart As Object = graph.ChartInExcelFormat(chartplacement)

            RiskChartInExcel_AssertChartExists(testAssert, placedchart, chartplacement, p_TestHelper.ExcelApplication)

        Finally
            If (xlBook IsNot Nothing) Then
                ' False discards unsaved changes, including the chart just added, so Finance.xls
                ' on disk is not altered by the test.
                xlBook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a tornado graph for the simulated output in C10 using correlation coefficients and
    ''' places it in a new workbook, which the test must also close.
    ''' </summary>
    Public Shared Sub Test_RiskChartInExcel_TornadoGraphInNewWorkbook(
        ByVal p_TestHelper As ITestHelper)

        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim xsout As RiskSimulatedResult
        Dim placedWorkBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try

            xlBook = p_TestHelper.OpenTestFile("Finance.xls", True)
            xlSheet = xlBook.Worksheets("Sheet1")

            Dim testAssert As IAssert = p_TestHelper.Assert
            xsout = Risk.Simulation.Results.GetSimulatedOutput(xlSheet.Range("C10"))

            Dim graph As RiskGraph = Risk.Simulation.Results.GraphSensitivityTornado(
                                         xsout, New RiskSensitivitySettings() With
                                         {.CalculationMethod = RiskSensitivityTornadoFormat.CorrelationCoefficients}
                                     )
            Dim chartplacement As RiskChartInExcelPlacement =
               RiskChartInExcelPlacement.NewWorkbook
            Dim placedchart As Object = graph.ChartInExcelFormat(chartplacement)

            ' Walks Chart.Parent to ChartObject, then to Worksheet, then to Workbook to find the
            ' workbook the chart was created in. It is assigned before the assertion so the
            ' Finally block can close it even if a later step throws.
            placedWorkBook = CType(CType(CType(CType(placedchart, Microsoft.Office.Interop.Excel.Chart).Parent,
                                               Microsoft.Office.Interop.Excel.ChartObject).Parent,
                                         Microsoft.Office.Interop.Excel.Worksheet).Parent,
                                   Microsoft.Office.Interop.Excel.Workbook)

            RiskChartInExcel_AssertChartExists(testAssert, placedchart, chartplacement, p_TestHelper.ExcelApplication)

        Finally
            ' The generated workbook is closed first, without saving; it stays Nothing if the
            ' chart was never created or the parent chain failed.
            If (placedWorkBook IsNot Nothing) Then
                placedWorkBook.Close(False)
            End If
            If (xlBook IsNot Nothing) Then
                xlBook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Graphs the model distributions for C35:E35 directly, with no simulation result, and anchors
    ''' the chart at B40; the same range goes to the assertion to check the position.
    ''' </summary>
    Public Shared Sub Test_RiskChartInExcel_DistributionGraphOverlayInCustomCellLocation(
            ByVal p_TestHelper As ITestHelper)

        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try

            xlBook = p_TestHelper.OpenTestFile("Finance.xls", True)
            Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet =
                xlBook.Worksheets("Sheet1")

            Dim testAssert As IAssert = p_TestHelper.Assert
            Dim graph As RiskGraph = Risk.Model.GraphDistribution(xlSheet.Range("C35:E35"))
            Dim chartplacement As RiskChartInExcelPlacement =
                RiskChartInExcelPlacement.SpecificCell
            Dim placedchart As Object = graph.ChartInExcelFormat(chartplacement,
                                                                 xlSheet.Range("B40"))

            RiskChartInExcel_AssertChartExists(testAssert, placedchart, chartplacement,
                                               p_TestHelper.ExcelApplication,
                                               xlSheet.Range("B40"))

        Finally
            If (xlBook IsNot Nothing) Then
                xlBook.Close(False)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Finds the newest chart where the given placement should have put it, then checks by
    ''' reference that it is the chart under test. For ActiveWorkbook it looks at the last worksheet
    ''' of the active workbook. For NewWorkbook it looks at the last worksheet in the application's
    ''' Worksheets collection, and for SpecificCell it looks at the active sheet. In each case the
    ''' last ChartObject is taken as the newest.
    ''' </summary>
    Private Shared Sub RiskChartInExcel_AssertChartExists(
             ByVal p_Assert As IAssert,
             ByVal p_XLChart As Microsoft.Office.Interop.Excel.Chart,
             ByVal p_ChartPlacement As RiskChartInExcelPlacement,
             ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application,
    Optional ByVal p_ChartLocation As Microsoft.Office.Interop.Excel.Range = Nothing)

        Dim xlChartFoundinExcel As Microsoft.Office.Interop.Excel.Chart = Nothing
        ' Both stay Nothing and zero when the sheet has no charts, so the reference check below
        ' then fails for any real chart.
        Dim numChartsFound As System.Int32 = 0

        Select Case p_ChartPlacement
            Case RiskChartInExcelPlacement.ActiveWorkbook
                Dim xlFoundSheet As Microsoft.Office.Interop.Excel.Worksheet =
                    p_ExcelApplication.ActiveWorkbook.Worksheets(p_ExcelApplication.ActiveWorkbook.Worksheets.Count)
                numChartsFound = xlFoundSheet.ChartObjects().Count

                If (numChartsFound > 0) Then
                    xlChartFoundinExcel =
                        xlFoundSheet.ChartObjects().Item(numChartsFound).Chart
                End If

            Case RiskChartInExcelPlacement.NewWorkbook
                Dim xlFoundBook As Microsoft.Office.Interop.Excel.Workbook =
                    p_ExcelApplication.Workbooks(p_ExcelApplication.Workbooks.Count)

                Dim xlFoundSheet As Microsoft.Office.Interop.Excel.Worksheet =
                p_ExcelApplication.Worksheets(p_ExcelApplication.Worksheets.Count)
                numChartsFound = xlFoundSheet.ChartObjects().Count

                If (numChartsFound > 0) Then
                    xlChartFoundinExcel =
                        xlFoundSheet.ChartObjects().Item(numChartsFound).Chart
                End If
            Case RiskChartInExcelPlacement.SpecificCell
                Dim xlFoundSheet As Microsoft.Office.Interop.Excel.Worksheet =
                    p_ExcelApplication.ActiveSheet
                numChartsFound = xlFoundSheet.ChartObjects().Count

                If (numChartsFound > 0) Then
                    xlChartFoundinExcel =
                        xlFoundSheet.ChartObjects().Item(numChartsFound).Chart
                End If

        End Select

        ' Is compares object references, so this passes only when both variables refer to the same
        ' chart object, not merely to similar charts.
        p_Assert.IsTrue(p_XLChart Is xlChartFoundinExcel, "Compare the created chart")

        ' Position is checked only for SpecificCell, and p_ChartLocation must then be given. The
        ' chart area's Left and Top must exactly equal the cell's Left and Top.
        If (p_ChartPlacement = RiskChartInExcelPlacement.SpecificCell) Then
            p_Assert.IsTrue((xlChartFoundinExcel.ChartArea.Left = CDbl(p_ChartLocation.Left) _
                            And xlChartFoundinExcel.ChartArea.Top = CDbl(p_ChartLocation.Top)),
                            "Check the chart location")
        End If
    End Sub

End Class
