Imports Microsoft.Office.Interop

''' <summary>
''' Checks rules that guard the model's inputs. The tests cover how a simple constraint becomes a
''' formula, the range checks on the goal cell and on engine settings, and how KnownWorkbooks leaves
''' out the add-in workbook and drops books that have been closed.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub ConstraintFormulasKeepOnlyTheBoundedSides()
        Dim l_Context = NewContext()
        ' Arguments run left range, left value, left operator, constrained cell, right operator,
        ' right value and right range; with both operators set, both bounds appear, spacing
        ' included.
        Assert.Equal("= 0 <= A1 <=  10", OptUtilsGeneral.SimpleConstraintToFormula(l_Context, "", 0, OptimizerConstraintOperator.LessOrEqual, "A1",
                                                                                    OptimizerConstraintOperator.LessOrEqual, 10, "", False, False))
        ' The left operator None drops the left side even though its value is 5, and the right
        ' range B1 is used instead of the right value 0.
        Assert.Equal("=A1 > B1", OptUtilsGeneral.SimpleConstraintToFormula(l_Context, "", 5, OptimizerConstraintOperator.None, "A1",
                                                                             OptimizerConstraintOperator.Greater, 0, "B1", False, False))
    End Sub

    <Fact>
    Public Sub GoalAndEngineSettingsRefuseValuesOutsideTheirRange()
        Dim l_Context = NewContext()
        Dim l_Workbook = NewUserWorkbook(l_Context)
        Dim l_Model As New OptModelInMemory(l_Context, l_Workbook, True)
        Dim l_Other As Excel.Workbook = l_Context.ExcelApplication.Workbooks.Add()
        ' A goal cell in another workbook is refused, as is a multi-cell range on the line below.
        Assert.Throws(Of ArgumentException)(Sub() l_Model.Goal.CellToOptimize = CType(l_Other.Worksheets(1), Excel.Worksheet).Range("A1"))
        Assert.Throws(Of ArgumentException)(Sub() l_Model.Goal.CellToOptimize = CType(l_Workbook.Worksheets(1), Excel.Worksheet).Range("A1:A2"))
        With l_Model.OptimizationSettings.Engine
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() .GAPopulationSize = 1)
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() .GACrossoverRate = 0)
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() .RandomNumberSeed = 0)
            .RandomNumberSeed = 7
            .RandomNumberSeedIsAuto = True
            ' Turning auto on after a seed of 7 makes the seed read -1.
            Assert.Equal(-1, .RandomNumberSeed)
        End With
    End Sub

    <Fact>
    Public Sub KnownWorkbooksLeaveOutTheAddinAndDropClosedBooks()
        Dim l_Context = NewContext()
        Dim l_Workbook = NewUserWorkbook(l_Context)
        ' The add-in workbook has no entry, so the indexer returns Nothing.
        Assert.Null(l_Context.KnownWorkbooks(l_Context.AddinWorkbook))
        Assert.Same(l_Workbook, l_Context.KnownWorkbooks(l_Workbook).Workbook)
        l_Workbook.Close(False)
        Dim l_Dead As List(Of EvolverWorkbook) = Nothing
        ' Update returns True and hands back the closed book's entry in l_Dead.
        Assert.True(l_Context.KnownWorkbooks.Update(False, l_Dead))
        Assert.Same(l_Workbook, l_Dead.Single().Workbook)
        Assert.False(l_Context.KnownWorkbooks.Contains(l_Workbook))
    End Sub

End Class
