Imports Galvator.Risk.XDK
Imports Galvator.DT.XLUtil

Imports A = Microsoft.Office.Interop.Excel

''' <summary>The test set class for testing all General RiskMakeInputRemove tests.</summary>
Public Class Test_RiskMakeInputRemove
    Inherits TestSet

#Region " Utility Functions "

#End Region

#Region " Test Functions "
    ''' <summary>
    ''' Runs a set of tests to verify various RiskMakeInputRemove functions from the model 
    ''' interface. Compares RiskMakeInputRemove values for its locale sets data is set up
    ''' for testing with to check that RiskMakeInputRemove is returning the values expected. 
    ''' </summary>
    ''' <param name="p_TestHelper">The current test helper</param>
    Public Shared Sub Test_RiskMakeInputRemove_DotNET_Test(ByVal p_TestHelper As ITestHelper)

        ' Get useful objects
        Dim s_Assert As IAssert = p_TestHelper.Assert

        Dim Count As Integer
        Dim s_Row As Integer

        Dim s_ResultsRange As A.Range = Nothing
        Dim s_FunctionRange As A.Range = Nothing

        Dim s_Workbook As A.Workbook = Nothing

        Try
            ' Open the workbook with the scenario
            s_Workbook = p_TestHelper.OpenTestFile("RiskMakeInputRemoveScenarios.xlsx", False)
            Dim s_Sheet As A.Worksheet = s_Workbook.Worksheets("Sheet1")

            'Get range contains the functions to test
            s_FunctionRange = s_Sheet.Range("FunctionsOrigin")

            'Get range contains the expected results
            s_ResultsRange = s_Sheet.Range("NET_Results")

            ' get the ranges exact size 
            Count = s_Sheet.UsedRange.Rows.Count()

            ' The range is stretched from its first row down to the used row count. For example,
            ' with Count = 50 and a start at row 5, RowSize = 50 - 5 + 1 = 46. This assumes the
            ' used range begins at row 1.
            s_FunctionRange = s_FunctionRange.Resize(RowSize:=Count - s_FunctionRange.Row + 1, _
                                                     ColumnSize:=s_FunctionRange.Columns.Count())

            ' It ends on the same row as the function range, so every function row has an expected
            ' row.
            s_ResultsRange = s_ResultsRange.Resize(RowSize:=Count - s_ResultsRange.Row + 1, _
                                                   ColumnSize:=s_ResultsRange.Columns.Count())

            ' Distributions are removed from the cells in place, so the formulas read below are
            ' the results after removal.
            XDK.Risk.Model.RemoveDistributions(s_FunctionRange)

            ' Test Results Have The Expected Values
            For Each cell As A.Range In s_FunctionRange
                ' The sheet row becomes a 1-based offset into the results range. For example, row
                ' 7 with results starting at row 5 gives Cells(3, 1).
                s_Row = cell.Row - s_ResultsRange.Row + 1
                Dim a_Expect As String = CType(s_ResultsRange.Cells(s_Row, 1), A.Range).Formula
                Dim a_Actual As String = cell.Formula
                s_Assert.EqualStrings(a_Expect, a_Actual, "Distribution removal formula check at row " + cell.Row.ToString, True)
                ' A matching formula is not enough; the recalculated value must also not be an
                ' Excel error.
                s_Assert.IsFalse( _
                    XLApplication.IsExcelErrorValue(cell.Value()), _
                    "Distribution removal value is not a number at row " + cell.Row.ToString)
            Next

        Finally
            ' Close the Workbook so the next test starts with a clean slate
            If (Not s_Workbook Is Nothing) Then s_Workbook.Close(False)
        End Try

    End Sub

#End Region

End Class
