''' <summary>A correlation matrix defined in the model: written to its cells with a defined name, as Define Correlations does.</summary>
Public Class CorrelationMatrixTests

    ''' <summary>
    ''' Builds a two-variable definition from a fixed 2x2 matrix. Row 1 is (1, 0) and row 2 is (0.5,
    ''' 1), and there are no attachments. Each test varies only the target range, the name and the
    ''' dimension count.
    ''' </summary>
    Private Shared Function NewMatrix(p_Context As RiskContext, p_Range As Object, p_Name As String, p_Dimensions As Integer) As CorrelationDefinition
        Return CorrelationDefinition.CreateNewCorrelationMatrix(p_Context, TypeOfCorrelatedFunctions.Unspecified, p_Name, False, p_Dimensions,
                                                                New CorrelationAttachmentInstanceCollection(), New Double(,) {{1, 0}, {0.5, 1}},
                                                                p_Range, p_FormatLegacyCorrelationMatrix:=False)
    End Function

    <Fact>
    Public Sub MatrixIsWrittenBelowTheDiagonalAndNamed()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Sheet = l_Workbook.Worksheets(1)
        ' Writing into C3:D4 lays matrix row i, column j onto the cell at that offset. C4 (row 2,
        ' column 1) gets 0.5 and D4 gets 1. D3, above the diagonal, is left empty even though the
        ' matrix holds 0 there.
        NewMatrix(l_Context, l_Sheet.Range("C3:D4"), "Corr1", 2).WriteToModel(Nothing)
        Assert.Equal(0.5, CDbl(l_Sheet.Range("C4").Value))
        Assert.Equal(1.0, CDbl(l_Sheet.Range("D4").Value))
        Assert.Null(l_Sheet.Range("D3").Value)
        Assert.Equal("$C$3:$D$4", l_Workbook.Names.Item("Corr1").RefersToRange.Address)
    End Sub

    <Fact>
    Public Sub IncompleteDefinitionsAreRefusedBeforeTheSheetChanges()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Sheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        ' A blank name fails with InvalidOperationException and a missing range fails with
        ' NullReferenceException. C4 is still empty afterwards, which shows that neither attempt
        ' wrote a value before failing.
        Assert.Throws(Of InvalidOperationException)(Sub() NewMatrix(l_Context, l_Sheet.Range("C3:D4"), "", 2).WriteToModel(Nothing))
        Assert.Throws(Of NullReferenceException)(Sub() NewMatrix(l_Context, Nothing, "Corr1", 2).WriteToModel(Nothing))
        Assert.Null(l_Sheet.Range("C4").Value)
    End Sub

End Class
