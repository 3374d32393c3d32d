' Opens the budget allocation test file, checks that its Evolver model starts with the expected
' goal, then writes a new goal and reads each part back. Everything runs inside one Try so the
' workbook is closed without saving even when an assertion or a step throws.
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.XDK

Public Class Test_Evolver_ModelGoal
    Inherits TestSet

    Public Shared Sub Test_ModelWorkbook_Goal(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try
            Dim assert As IAssert = p_TestHelper.Assert

            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsx")

            ' wb is used only for this check; ModelWorkbook below is called with Nothing, not with
            ' wb.
            assert.IsTrue(XDK.Evolver.WorkbookHasModel(wb), "Opened test file has a defined Evolver model")

            'Get the Evolver model workbook associated with the workbook
            Dim wbModel As OptModelWorkbook = XDK.Evolver.ModelWorkbook(Nothing, False)

            '================ Model's Default Goal ================================================================
            With wbModel.Goal

                ' Defaults expected from the test file: maximize Model!C24, with a target value of
                ' 0.
                assert.EquivalentExcelRanges(XLRange.FromFullyQualifiedString("Model!C24", p_TestHelper.ExcelApplication), .CellToOptimize, "Check equal cell to optimize definition - Model!C4")
                assert.EqualEnums(OptGoalType.GoalTypeMaximum, .GoalType, GetType(OptGoalType), "Check Goal Type set to maximize")
                assert.EqualDoubles(0, .TargetValue, "Check target value set to 0", 0)

            End With

            '================ Change Model Goal ===================================================================
            With wbModel.Goal
                ' Cell, goal type and target are all assigned before any check, so the read-backs
                ' also show that a later assignment did not overwrite an earlier one.
                .CellToOptimize = XLRange.FromFullyQualifiedString("Model!C28", p_TestHelper.ExcelApplication)
                .GoalType = OptGoalType.GoalTypeTarget
                .TargetValue = 0.758

                assert.EquivalentExcelRanges(XLRange.FromFullyQualifiedString("Model!C28", p_TestHelper.ExcelApplication), .CellToOptimize, "Check equal cell to optimize definition - Model!C4")
                assert.EqualEnums(OptGoalType.GoalTypeTarget, .GoalType, GetType(OptGoalType), "Check Goal Type set to use a target value")
                assert.EqualDoubles(0.758, .TargetValue, "Check target value set to 0.758", 0)
            End With

        Finally
            If wb IsNot Nothing Then wb.Close(False)
            ' Runs after the close on every path, whether or not the test failed.
            GCUtil.CollectAndRunFinalizers()
        End Try
    End Sub
End Class
