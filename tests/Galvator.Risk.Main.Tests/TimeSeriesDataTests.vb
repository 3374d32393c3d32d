''' <summary>The data checks a time-series fit runs on the cells the user selected.</summary>
Public Class TimeSeriesDataTests

    <Fact>
    Public Sub DataIsReadFromTheRangeAndCheckedForSize()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Sheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        For i As Integer = 1 To 5
            ' A1:A5 receive i * 1.5: 1.5, 3, 4.5, 6 and 7.5.
            l_Sheet.Range("A" & i).Value = i * 1.5
        Next
        Dim l_Data() As Double = Nothing, l_Message As String = Nothing
        Assert.True(TSUtil.GetInputDataFromRange(l_Sheet.Range("A1:A5"), l_Data, l_Message, l_Context))
        Assert.Equal(New Double() {1.5, 3, 4.5, 6, 7.5}, l_Data)
        ' Five values fail the lower size limit and leave a message. Six pass and reset the
        ' message to "", so six is the smallest size accepted here.
        Assert.False(TSUtil.ValidateDataSizeLowerLimit(l_Data, l_Message, l_Context))
        Assert.NotEmpty(l_Message)
        Assert.True(TSUtil.ValidateDataSizeLowerLimit(l_Data.Concat({9.0}).ToArray(), l_Message, l_Context))
        Assert.Equal("", l_Message)
    End Sub

    <Fact>
    Public Sub BlankOrTextCellsStopTheRead()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Sheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        l_Sheet.Range("A1").Value = 1
        l_Sheet.Range("A3").Value = 3
        Dim l_Data() As Double = Nothing, l_Message As String = Nothing
        ' With A2 blank, the read fails and l_Data stays Nothing, so no partial array is handed
        ' back. Text in A2 also fails, and it leaves a message.
        Assert.False(TSUtil.GetInputDataFromRange(l_Sheet.Range("A1:A3"), l_Data, l_Message, l_Context))
        Assert.Null(l_Data)
        l_Sheet.Range("A2").Value = "x"
        Assert.False(TSUtil.GetInputDataFromRange(l_Sheet.Range("A1:A3"), l_Data, l_Message, l_Context))
        Assert.NotEmpty(l_Message)
    End Sub

    <Fact>
    Public Sub SynchronizationIndexMustLieInTheData()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Message As String = Nothing
        ' (1, 0, 10) passes and (0, 0, 10) fails. With the final True, failures throw instead: 11
        ' against 10 throws ErrorSyncIndexOutOfRange, and (1, 5, 4) throws ErrorSyncDataTooShort.
        Assert.True(TSUtil.ValidateSynchronizationLimits(1, 0, 10, l_Message, l_Context))
        Assert.False(TSUtil.ValidateSynchronizationLimits(0, 0, 10, l_Message, l_Context))
        Assert.Throws(Of ErrorSyncIndexOutOfRange)(Function() TSUtil.ValidateSynchronizationLimits(11, 1, 10, l_Message, l_Context, True))
        Assert.Throws(Of Galvator.DT.TimeSeries.ErrorSyncDataTooShort)(Function() TSUtil.ValidateSynchronizationLimits(1, 5, 4, l_Message, l_Context, True))
    End Sub

End Class
