' Tests adding and removing optimization constraints through the model workbook wrapper, against
' three Excel test files. Each public test opens a file and wraps it in an OptModelWorkbook. It
' then runs PerformConstraintTests and PerformEfficientFrontierConstraints_Test, in that order, on
' the same constraints collection, and closes the workbook without saving. The first helper ends
' with RemoveAll. So the second helper always starts from an empty collection, which its absolute
' indices 0 to 3 depend on. Both helpers add a scratch worksheet to hold the cells that
' constraints refer to.
Imports Galvator.Evolver.XDK
Imports Galvator.Evolver.XDK.ObjectModel
Imports Microsoft.Office.Interop
Imports Microsoft.Office

Public Class Test_Evolver_ModelConstraints
    Inherits TestSet


    ''' <summary>
    ''' Runs on a workbook that holds no constraints, so both helpers are told that none are
    ''' defined.
    ''' </summary>
    Public Shared Sub Test_Model_Constraints_BlankWB(ByVal p_TestHelper As ITestHelper)
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithoutSettings.xlsx")
            Dim assert As IAssert = p_TestHelper.Assert

            ' The wrapper exposes the constraints collection and the underlying Excel workbook
            ' that the helpers use to add worksheets.
            Dim _modelWorkbook As OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

            PerformConstraintTests(assert, _modelWorkbook, False)
            PerformEfficientFrontierConstraints_Test(assert, _modelWorkbook, False)
        Finally
            ' The workbook is closed without saving, so the scratch worksheets and constraint
            ' changes made by the helpers are discarded and the test file stays the same for later
            ' runs. The check covers OpenTestFile failing before wb is assigned.
            If wb IsNot Nothing Then
                wb.Close(SaveChanges:=False)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' This file is expected to already contain constraints, so only the first helper gets True.
    ''' </summary>
    Public Shared Sub Test_Model_Constraints_ModelCreated_WorkerScheduling(ByVal p_TestHelper As ITestHelper)
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("Worker Scheduling.xlsx")
            Dim assert As IAssert = p_TestHelper.Assert

            Dim _modelWorkbook As OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

            PerformConstraintTests(assert, _modelWorkbook, True)
            ' False is correct here even though the file had constraints: PerformConstraintTests
            ' finished with RemoveAll, leaving the collection empty.
            PerformEfficientFrontierConstraints_Test(assert, _modelWorkbook, False)
        Finally
            If wb IsNot Nothing Then
                wb.Close(SaveChanges:=False)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Runs against a file expected to have no constraints, so both helpers receive False.
    ''' </summary>
    Public Shared Sub Test_Model_Constraints_ModelCreated_TravelingSalesperson(ByVal p_TestHelper As ITestHelper)
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("Traveling Salesperson Variation.xlsx")
            Dim assert As IAssert = p_TestHelper.Assert

            Dim _modelWorkbook As OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

            PerformConstraintTests(assert, _modelWorkbook, False)
            PerformEfficientFrontierConstraints_Test(assert, _modelWorkbook, False)

        Finally
            If wb IsNot Nothing Then
                wb.Close(SaveChanges:=False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds one constraint of each kind (hard/soft crossed with formula/simple entry), reads each
    ''' back, then checks that removal by index shifts later items down. p_SomeConstraintsDefined
    ''' only selects the precondition check: existing constraints are left in place and new ones are
    ''' indexed from old_constraint_count. The method always ends with every constraint removed.
    ''' </summary>
    Private Shared Sub PerformConstraintTests(ByVal assert As IAssert, ByVal mwb As OptModelWorkbook, ByVal p_SomeConstraintsDefined As Boolean)

        Dim old_constraint_count = mwb.Constraints.Count
        If p_SomeConstraintsDefined Then
            assert.EqualBooleans(old_constraint_count > 0, True, "There are supposed to be constraints.")
        Else
            assert.EqualIntegers(old_constraint_count, 0, "There are supposed to be no constraints.")
        End If

        ' The active sheet is captured before adding a worksheet, because Excel activates the
        ' sheet that Worksheets.Add creates.
        Dim wsOriginal As Excel.Worksheet = mwb.ExcelWorkbook.ActiveSheet

        Dim wsNew As Excel.Worksheet = mwb.ExcelWorkbook.Worksheets.Add

        ' Restoring the original active sheet keeps the new sheet from being the active one while
        ' constraints are added.
        wsOriginal.Activate() ' goes back to original worksheet

        ' Formulas point at the scratch sheet by name. For a sheet named Sheet2 the first becomes
        ' "=Sheet2!$A$1 < 0". The hard constraint below is given softFormulaString and the soft
        ' one hardFormulaString. The asserts compare against the same variables, so only the text
        ' round-trip is tested.
        Dim hardFormulaString As String = "=" + wsNew.Name + "!$A$1 < 0"
        Dim softFormulaString As String = "=" + wsNew.Name + "!$A$2 < 0"
        Dim softFormulaTestFormulaString As String = "=" + wsNew.Name + "!$A$3 < 0"
        Dim penaltyFunction As String = "=deviation*2"
        Dim penaltyFunction2 As String = "=deviation*3"

        Dim r1 As Excel.Range = wsNew("B1")
        Dim r2 As Excel.Range = wsNew("A1")
        ' W102 is on the original sheet, so the soft simple constraint mixes cells from two
        ' worksheets.
        Dim r3 As Excel.Range = wsOriginal("W102")

        With mwb.Constraints

            ' HARD INSERT LEFT-HAND MODE
            ' InFormulaMode 
            .AddHardInFormulaMode(ConstraintFormula:=softFormulaString, Description:="d2")

            ' with(X) As OptConstraint
            With .Item(.Count - 1)
                ' Indexing is zero-based, so Item(.Count - 1) is the constraint just added. With
                ' old_constraint_count = N, the four additions land at N (d2), N+1 (d1), N+2 (d3)
                ' and N+3 (d4).
                assert.EqualStrings("d2", .Description, "Hard formula constraint: check description", True)
                assert.EqualStrings(softFormulaString, .Formula(False), "Hard formula constraint: check formula", False)
                assert.EqualEnums(OptConstraintType.soHardConstraint, .ConstraintType, GetType(XDK.OptConstraintType), "Hard formula constraint: check constraint type")
                assert.EqualEnums(OptConstraintEntryMode.soFormulaEntry, .EntryMode, GetType(XDK.OptConstraintEntryMode), "Hard formula constraint: check entry mode")
                ' A hard constraint carries no penalty, so its penalty function formula is
                ' expected to read back as an empty string.
                assert.EqualStrings("", .PenaltyFunctionFormula, "Hard formula constraint: check penalty function formula", False)
            End With

            ' SOFT
            ' InFormulaMode 
            .AddSoftInFormulaMode(ConstraintFormula:=hardFormulaString, PenaltyFunctionFormula:=penaltyFunction, Description:="d1")

            ' with(X) As OptConstraint
            With .Item(.Count - 1)
                assert.EqualEnums(OptConstraintEntryMode.soFormulaEntry, .EntryMode, GetType(XDK.OptConstraintEntryMode), "Soft formula constraint: check entry mode")
                assert.EqualEnums(OptConstraintType.soSoftConstraint, .ConstraintType, GetType(XDK.OptConstraintType), "Soft formula constraint: check constraint type")
                assert.EqualStrings("d1", .Description, "Soft formula constraint: check description", True)
                assert.EqualStrings(hardFormulaString, .Formula(False), "Soft formula constraint: check formula", True)
                ' The soft formula constraint must keep the penalty text exactly as passed,
                ' "=deviation*2".
                assert.EqualStrings(penaltyFunction, .PenaltyFunctionFormula(), "Soft formula constraint: check penalty function formula", False)
            End With

            ' HARD INSERT BOTH SIDES
            ' InSimpleMode 
            .AddHardInSimpleMode(LeftValueOrCells:=2.5, LeftOperator:=OptConstraintOperator.soLessOperator, ConstrainedRange:=r1, RightOperator:=OptConstraintOperator.soLessOrEqualOperator, RightValueOrCells:=3.5, Description:="d3")

            ' with(X) As OptConstraint
            With .Item(.Count - 1)
                ' Describes 2.5 < B1 <= 3.5 on the scratch sheet, with constant bounds on both
                ' sides.
                assert.EqualEnums(OptConstraintEntryMode.soSimpleEntry, .EntryMode, GetType(XDK.OptConstraintEntryMode), "Hard simple constraint: check entry mode")
                assert.EqualEnums(OptConstraintType.soHardConstraint, .ConstraintType, GetType(XDK.OptConstraintType), "Hard simple constraint: check type")
                assert.EqualStrings("d3", .Description, "Hard simple constraint: check description", True)
                assert.EqualStrings("", .PenaltyFunctionFormula, "Hard simple constraint: check penalty function formula", False)
            End With

            ' SOFT INSERT RIGHT-HAND MODE
            ' InSimpleMode 
            .AddSoftInSimpleMode(LeftValueOrCells:=r2, LeftOperator:=OptConstraintOperator.soGreaterOperator, ConstrainedRange:=r1, RightOperator:=OptConstraintOperator.soGreaterOrEqualOperator, RightValueOrCells:=r3, PenaltyFunctionFormula:=penaltyFunction2, Description:="d4")

            ' with(X) As OptConstraint
            With .Item(.Count - 1)
                ' Describes A1 > B1 >= W102, with cell ranges as both bounds and a penalty of
                ' "=deviation*3".
                assert.EqualEnums(OptConstraintEntryMode.soSimpleEntry, .EntryMode, GetType(XDK.OptConstraintEntryMode), "Soft simple constraint: check entry mode.")
                assert.EqualEnums(OptConstraintType.soSoftConstraint, .ConstraintType, GetType(XDK.OptConstraintType), "Soft simple constraint: check type.")
                assert.EqualStrings("d4", .Description, "Soft simple constraint: compare description", True)
                assert.EqualStrings(penaltyFunction2, .PenaltyFunctionFormula, "Soft simple constraint: compare penalty function.", False)
            End With

            ' Delete one in middle of new ones
            .Remove(old_constraint_count + 2)
            ' Removing index N+2 drops d3. The count falls from N+4 to N+3, and d4 shifts down to
            ' N+2.
            assert.EqualIntegers(old_constraint_count + 3, .Count(), "Count after deleting 3rd of the new ones.")
            ' Items before the removed index must not move, so d2 is still at N.
            With .Item(old_constraint_count)
                assert.EqualStrings("d2", .Description, "Hard formula constraint: check description", True)
                assert.EqualStrings(softFormulaString, .Formula(False), "Hard formula constraint: check formula", False)
                assert.EqualEnums(OptConstraintType.soHardConstraint, .ConstraintType, GetType(XDK.OptConstraintType), "Hard formula constraint: check constraint type")
                assert.EqualEnums(OptConstraintEntryMode.soFormulaEntry, .EntryMode, GetType(XDK.OptConstraintEntryMode), "Hard formula constraint: check entry mode")
                assert.EqualStrings("", .PenaltyFunctionFormula, "Hard formula constraint: check penalty function formula", False)
            End With
            ' Delete another constraint
            .Remove(old_constraint_count)
            ' Removing index N drops d2 and leaves d1 at N and d4 at N+1, for N+2 items in total.
            assert.EqualIntegers(old_constraint_count + 2, .Count(), "Count after deleting 1st of the new ones.")
            ' Confirm that the last one has not changed
            With .Item(.Count - 1)
                ' The last item must still be d4 with all its properties intact after two removals
                ' before it.
                assert.EqualEnums(OptConstraintEntryMode.soSimpleEntry, .EntryMode, GetType(XDK.OptConstraintEntryMode), "Soft simple constraint: check entry mode.")
                assert.EqualEnums(OptConstraintType.soSoftConstraint, .ConstraintType, GetType(XDK.OptConstraintType), "Soft simple constraint: check type.")
                assert.EqualStrings("d4", .Description, "Soft simple constraint: compare description", True)
                assert.EqualStrings(penaltyFunction2, .PenaltyFunctionFormula, "Soft simple constraint: compare penalty function.", False)
            End With

            ' Remove all
            .RemoveAll()
            ' RemoveAll also clears constraints that were in the file before the test, which the
            ' next helper relies on.
            assert.EqualIntegers(0, .Count, "Count after RemoveAll.")
        End With

    End Sub

    ''' <summary>
    ''' Adds one ordinary hard constraint and three efficient frontier constraints, one for each way
    ''' of giving the constraining values: min/max with a count, an explicit list, or an Excel
    ''' range. It checks each one as it is added, then checks that the rest survive removal of the
    ''' first. It assumes the collection is empty on entry when p_SomeConstraintsDefined is False,
    ''' because it reads items back by fixed indices 0 to 3.
    ''' </summary>
    Private Shared Sub PerformEfficientFrontierConstraints_Test(ByVal assert As IAssert, ByVal mwb As OptModelWorkbook, ByVal p_SomeConstraintsDefined As Boolean)

        ' Create a new worksheet just for constraint right sides
        Dim wsNew As Excel.Worksheet = mwb.ExcelWorkbook.Worksheets.Add

        Dim r1 As Excel.Range = wsNew("B1")
        Dim r2 As Excel.Range = wsNew("A1")
        Dim r3 As Excel.Range = wsNew("C1")
        ' D3:D4 is a two-cell range used as the source of constraining values for the range-based
        ' constraint.
        Dim r4 As Excel.Range = wsNew("D3:D4")

        With mwb.Constraints

            If p_SomeConstraintsDefined = False Then
                assert.EqualIntegers(0, .Count, "Assert.EqualLongs 0, .Count")
            Else
                assert.IsTrue(.Count > 0, "Assert.IsTrue .Count>0")
            End If

            ' first constraint is regular one 
            .AddHardInSimpleMode(LeftValueOrCells:=2.5, LeftOperator:=OptConstraintOperator.soLessOperator, _
                                 ConstrainedRange:=r1, RightOperator:=OptConstraintOperator.soLessOrEqualOperator, _
                                 RightValueOrCells:=3.5, Description:="d3")

            ' A constraint added through AddHardInSimpleMode is not marked for efficient frontier
            ' use.
            assert.IsFalse(.Item(0).UseForEfficientFrontier, "Assert.IsFalse .Item(1).UseForEfficientFrontier")
            ' second constraint is efficient frontier constraint, with min-max constrain values
            .AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(ConstrainedCell:=r2, _
                                                                        p_Operator:=OptConstraintOperator.soGreaterOrEqualOperator, _
                                                                        EF_MinimumConstrainingValue:=10.0#, EF_MaximumConstrainingValue:=20.5, EF_NumberOfConstrainingValuesBetweenMinAndMax:=13, _
                                                                        Description:="ef min max constraint")

            ' with(X) As OptConstraint
            With .Item(1)

                ' Each efficient frontier constraint is expected to come back as a hard
                ' constraint, with its cell and operator stored as simple-entry fields.
                assert.IsTrue(.UseForEfficientFrontier, "Assert.IsFalse .Item(2).UseForEfficientFrontier")
                assert.IsTrue(.ConstraintType = OptConstraintType.soHardConstraint, "Assert.IsTrue .Item(1).ConstraintType = OptConstraintType.Hard")
                assert.EquivalentExcelRanges(r2, .SimpleEntry_ConstrainedRange, "Assert.EquivalentExcelRanges r1, .Item(1).SimpleEntry_ConstrainedRange")
                assert.EqualEnums(OptConstraintOperator.soGreaterOrEqualOperator, .SimpleEntry_RightOperator, GetType(XDK.OptConstraintOperator), "Assert.EqualEnums OptConstraintOperator.GreaterOrEqual, .Item(1).SimpleEntry_RightOperator")
                ' The doubles are compared with tolerance 0, so the stored min and max must equal
                ' 10.0 and 20.5 exactly.
                assert.EqualDoubles(10.0#, .EF_MinimumConstrainingValue, "Assert.EqualDoubles 10, .Item(1).EF_MinimumConstrainingValue", 0)
                assert.EqualDoubles(20.5, .EF_MaximumConstrainingValue, "Assert.EqualDoubles 20.5, .Item(1).EF_MaximumConstrainingValue", 0)
                assert.EqualIntegers(13, .EF_NumberOfConstrainingValuesBetweenMinAndMax, "Assert.EqualLongs 13, .Item(1).EF_NumberOfConstrainingValuesBetweenMinAndMax")
                assert.EqualStrings("ef min max constraint", .Description, "Assert.EqualStrings ef min max constraint, .Item(1).Description", True)
                ' PrecisionIsAutomatic is expected to default to True after each efficient
                ' frontier add; none of these calls sets it.
                assert.IsTrue(.PrecisionIsAutomatic, "Assert.IsTrue .Item(1).PrecisionIsAutomatic")

            End With

            ' third constraint is second efficient fronter constraint,
            ' this time with listed valued for constraining values
            Dim listValues(32) As Double
            ' listValues(32) has upper bound 32, so it holds 33 elements. The / operator does
            ' floating division, giving 0.5, 1.0, 1.5 up to 16.5 at i = 32. These halves are exact
            ' in binary, which allows the zero tolerance later.
            For i As Integer = 0 To 32
                listValues(i) = ((i + 1) / 2)
            Next

            ' Uses C1 as the constrained cell with an empty description, and passes the 33-value
            ' list.
            .AddForEfficientFrontier_ConstrainingValuesListed(ConstrainedCell:=r3, _
                                                                        p_Operator:=OptConstraintOperator.soLessOrEqualOperator, _
                                                                        EF_ListOfConstrainingValues:=listValues, _
                                                                        Description:="")

            With .Item(2)

                assert.IsTrue(.UseForEfficientFrontier, "Assert.IsFalse .Item(2).UseForEfficientFrontier")
                assert.IsTrue(.ConstraintType = OptConstraintType.soHardConstraint, "Assert.IsTrue .Item(3).ConstraintType = OptConstraintType.Hard")
                assert.EquivalentExcelRanges(r3, .SimpleEntry_ConstrainedRange, "Assert.EquivalentExcelRanges r2, .Item(3).SimpleEntry_ConstrainedRange")
                assert.EqualEnums(OptConstraintOperator.soLessOrEqualOperator, .SimpleEntry_RightOperator, GetType(XDK.OptConstraintOperator), "Assert.EqualLongs OptConstraintOperator.LessOrEqual, .Item(2).SimpleEntry_RightOperator")
                assert.IsTrue(.PrecisionIsAutomatic, "Assert.IsTrue .Item(3).PrecisionIsAutomatic")
                ' All 33 values must be stored, none dropped or merged.
                assert.EqualIntegers(33, .EF_ListOfConstrainingValues.Count, "Assert.EqualLongs 33, .Item(2).EF_ListOfConstrainingValues.Length")

                ' The stored values are copied to an array and compared element by element against
                ' the same (i + 1) / 2 formula used to build them.
                Dim listValuesEntered() As Double = .EF_ListOfConstrainingValues.ToArray
                For i As Integer = 0 To listValuesEntered.Count - 1
                    assert.EqualDoubles((i + 1) / 2, listValuesEntered(i), "Assert.EqualDoubles (i+1)/2#, listValues.ElementAt(i) for i = " & i, 0)
                Next

            End With

            ' fourth constraint is third efficient frontier constraint,
            ' this time with constraining values in an Excel range
            .AddForEfficientFrontier_ConstrainingValuesInExcelRange(ConstrainedCell:=r3, _
                                                                    p_Operator:=OptConstraintOperator.soLessOrEqualOperator, _
                                                                    EF_ExcelRangeWithConstrainingValues:=r4, _
                                                                    Description:="")

            ' This constraint reuses C1 as its constrained cell, so two efficient frontier
            ' constraints share a cell and are told apart only by index.
            With .Item(3)

                assert.IsTrue(.UseForEfficientFrontier, "Assert.IsFalse .Item(3).UseForEfficientFrontier")
                assert.IsTrue(.ConstraintType = OptConstraintType.soHardConstraint, "Assert.IsTrue .Item(3).ConstraintType = OptConstraintType.Hard")
                assert.EquivalentExcelRanges(r3, .SimpleEntry_ConstrainedRange, "Assert.EquivalentExcelRanges r2, .Item(3).SimpleEntry_ConstrainedRange")
                ' The range itself is stored and read back, not the values it holds.
                assert.EquivalentExcelRanges(r4, .EF_ExcelRangeWithConstrainingValues, "Assert.EquivalentExcelRanges r3, .Item(3).EF_ExcelRangeWithConstrainingValues")
                assert.EqualEnums(OptConstraintOperator.soLessOrEqualOperator, .SimpleEntry_RightOperator, GetType(XDK.OptConstraintOperator), "Assert.EqualLongs OptConstraintOperator.LessOrEqual, .Item(3).SimpleEntry_RightOperator")
                assert.IsTrue(.PrecisionIsAutomatic, "Assert.IsTrue .Item(3).PrecisionIsAutomatic")

            End With

            ' Remove constraint 1
            .Remove(0)
            ' Removing index 0, the ordinary constraint, leaves the three efficient frontier
            ' constraints at indices 0, 1 and 2.
            assert.EqualIntegers(3, .Count, "Assert.EqualLongs 3, .Count")

            For i As Integer = 0 To 2
                assert.IsTrue(.Item(i).UseForEfficientFrontier, "Assert.IsFalse .Item(i).UseForEfficientFrontier, for i = " & i)
            Next

            ' Check constraint 1 - list values
            Dim listValues1() As Double = .Item(1).EF_ListOfConstrainingValues.ToArray
            ' The list-based constraint has moved from index 2 to index 1. Its 33 values must
            ' survive the shift unchanged.
            assert.EqualIntegers(33, listValues1.Count, "*Assert.EqualLongs 33, listValues.Count")
            For i As Integer = 0 To listValues1.Count - 1
                assert.EqualDoubles((i + 1) / 2, listValues1(i), "*Assert.EqualDoubles (i+1)/2#, listValues(i) for i = " & i, 0)
            Next

            ' Remove all
            .RemoveAll()
            ' The collection ends empty, and the calling test then closes the workbook without
            ' saving.
            assert.EqualIntegers(0, .Count, "Assert.EqualLongs 0, .Count")


        End With

    End Sub


End Class
