''' <summary>The Predict link kept in a worksheet: sheet-level names holding the addresses of the cells with the login and upload data.</summary>
Public Class PredictSheetTests

    ''' <summary>
    ''' Builds a two-sheet workbook with the link names on the second sheet, so finding it needs
    ''' more than the first sheet. Each name holds a quoted text constant with a cell address, not a
    ''' reference. B1 and B2 hold the host and the user.
    ''' </summary>
    Private Shared Function NewCostAnalysisSheet(p_Context As RiskContext) As Microsoft.Office.Interop.Excel.Worksheet
        Dim l_Workbook = p_Context.ExcelApplication.Workbooks.Add()
        l_Workbook.Worksheets.Add()
        Dim l_Sheet = l_Workbook.Worksheets(2)
        l_Sheet.Names.Add(PredictExcelHelper.PREDICT_SHEET, "=""CostAnalysis""")
        l_Sheet.Names.Add(PredictExcelHelper.PREDICT_DATASOURCE_HOST, "=""B1""")
        l_Sheet.Names.Add(PredictExcelHelper.PREDICT_DATASOURCE_USERNAME, "=""B2""")
        l_Sheet.Names.Add(PredictExcelHelper.PREDICT_DATASOURCE_ETAG, "=""B3""")
        l_Sheet.Range("B1").Value = "predict.example"
        l_Sheet.Range("B2").Value = "analyst"
        Return l_Sheet
    End Function

    <Fact>
    Public Sub LoginAndUploadDataAreReadAndWrittenThroughTheSheetNames()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Sheet = NewCostAnalysisSheet(l_Context)
        ' GetXLSheet finds the sheet through its PREDICT_SHEET name and returns that same
        ' worksheet object.
        Dim l_Found = PredictExcelHelper.GetXLSheet(l_Sheet.Parent, PredictIntegrationSheet.CostAnalysis)
        Assert.Same(l_Sheet, l_Found)
        Dim l_Helper As New PredictExcelHelper()
        ' Host and user come from the cells whose addresses the names hold, B1 and B2.
        Dim l_Login = l_Helper.ReadLoginData(l_Found, "secret")
        Assert.Equal("predict.example", l_Login.Host)
        Assert.Equal("analyst", l_Login.User)
        ' Writing through the ETAG name puts "v7" into B3, the cell the name points to; the name
        ' itself is left as it was.
        l_Helper.WriteXLNameValue(l_Found, PredictExcelHelper.PREDICT_DATASOURCE_ETAG, "v7")
        Assert.Equal("v7", l_Sheet.Range("B3").Value)
    End Sub

    <Fact>
    Public Sub MissingNamesReadAsNothingButCannotBeWritten()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Sheet = NewCostAnalysisSheet(l_Context)
        Dim l_Helper As New PredictExcelHelper()
        ' FOLDERID was never defined, so reading it gives Nothing and writing it throws
        ' InvalidOperationException. No sheet is marked for what-if analysis, so that lookup gives
        ' Nothing.
        Assert.Null(l_Helper.ReadXLNameValue(l_Sheet, PredictExcelHelper.PREDICT_DATASOURCE_FOLDERID))
        Assert.Throws(Of InvalidOperationException)(Sub() l_Helper.WriteXLNameValue(l_Sheet, PredictExcelHelper.PREDICT_DATASOURCE_FOLDERID, "1"))
        Assert.Null(PredictExcelHelper.GetXLSheet(l_Sheet.Parent, PredictIntegrationSheet.WhatIfAnalysis))
    End Sub

End Class
