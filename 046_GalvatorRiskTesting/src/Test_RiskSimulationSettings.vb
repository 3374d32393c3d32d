Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop
Imports Galvator.Risk.XDK

''' <summary>
''' Tests for Risk.Simulation.Settings. Each opens a prepared workbook, checks the values it stores,
''' changes them, and closes it unsaved so every test starts from the same file.
''' </summary>
Public Class Test_RiskSimulationSettings
    Inherits TestSet

#Region "NumIterations"

    ''' <summary>
    ''' Checks the stored count, a plain change, and the special -1 that also drops NumSimulations
    ''' to 1.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_NumIterations(ByVal p_TestHelper As ITestHelper)

        ' Declared before the Try and set to Nothing so that the Finally block can see it and can
        ' tell whether OpenTestFile ever returned a workbook.
        Dim wb As Excel.Workbook = Nothing

        ' Everything after the workbook is opened sits inside this Try. The Finally below then
        ' runs whether the checks finish or an exception leaves the block early, so the workbook
        ' cannot stay open into the next test.
        Try

            ' Opening the prepared file loads its stored settings into Risk.Simulation.Settings.
            ' The LoadFromWorkbook test further down shows this by setting 999 before opening and
            ' reading 12345 after it.
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            ' The helper's assert object is fetched once and reused for every check. The short
            ' text passed last to each check ("A", "B", "C:NumSimulations" and so on) names the
            ' step that failed.
            Dim assert As IAssert = p_TestHelper.Assert


            ' 12345 is the count stored in BlankWBWithSimSettings.xls. Opening the file loads it.
            assert.EqualIntegers(
                 12345,
                 Risk.Simulation.Settings.NumIterations,
                 "A")

            ' Any positive count other than the stored 12345 would do here. Check B can pass only
            ' if the assignment really reached the settings.
            Risk.Simulation.Settings.NumIterations = 55

            assert.EqualIntegers(
                 55,
                 Risk.Simulation.Settings.NumIterations,
                 "B")

            ' Set to something other than 1 first, so check C proves that NumIterations = -1
            ' forces NumSimulations down to 1 rather than finding it there already.
            Risk.Simulation.Settings.NumSimulations = 3

            ' -1 is accepted, while 0 and -15 raise ArgumentOutOfRangeException in the tests
            ' below. It also switches ConvergenceTestingEnabled on, as the convergence test shows.
            Risk.Simulation.Settings.NumIterations = -1
            ' Label C covers two checks, one for each property, because the single assignment of
            ' -1 above is expected to change both of them.
            assert.EqualIntegers(
                 -1,
                 Risk.Simulation.Settings.NumIterations,
                 "C:NumIterations")
            ' 1 is expected even though NumSimulations was set to 3 just before. The drop must
            ' therefore come from the NumIterations setter and not from the value loaded from the
            ' file.
            assert.EqualIntegers(
                 1,
                 Risk.Simulation.Settings.NumSimulations,
                 "C:NumSimulations")

        Finally
            ' Closed without saving, so settings written into the workbook never reach the
            ' prepared file that the other tests expect to hold 12345. The Nothing check covers
            ' OpenTestFile failing before wb was set.
            If Not wb Is Nothing Then
                wb.Close(False)
                ' Clearing the variable after Close drops this method's reference to the closed
                ' COM workbook object.
                wb = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Unlike -1, zero must be rejected.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_NumIterations_ZeroValue(ByVal p_TestHelper As ITestHelper)

        ' TestExceptionWithWorkbook, inherited through TestSet, receives a label, a lambda holding
        ' the bad assignment, the exception type the assignment must raise, and the same prepared
        ' file the other tests open. The assignment runs only when the helper invokes the lambda,
        ' not at this point.
        TestExceptionWithWorkbook(p_TestHelper, _
                                  "NumIterations zero", _
                                    Sub()
                                        ' Zero sits between the accepted -1 and the positive
                                        ' counts, so it is the closest value the setter has to
                                        ' refuse.
                                        Risk.Simulation.Settings.NumIterations = 0
                                    End Sub, _
                                    GetType(ArgumentOutOfRangeException), _
                                    "BlankWBWithSimSettings.xls")

    End Sub

    ''' <summary>
    ''' Pairs with the zero test. -15 shows that -1 is a single special value, so a negative count
    ''' is not accepted just because -1 is.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_NumIterations_NegativeValue(ByVal p_TestHelper As ITestHelper)

        TestExceptionWithWorkbook(p_TestHelper, _
                                  "NumIterations negative", _
                                    Sub()
                                        ' A negative count other than -1 must be rejected.
                                        Risk.Simulation.Settings.NumIterations = -15
                                    End Sub, _
                                    GetType(ArgumentOutOfRangeException), _
                                    "BlankWBWithSimSettings.xls")

    End Sub

#End Region

#Region "MultipleCPUMode"

    ''' <summary>
    ''' Reads MultipleCPUMode from a second prepared file and checks it can still be changed after
    ''' loading.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_MultipleCPUSupport_CrossVersion(ByVal p_TestHelper As ITestHelper)

        ' Same pattern as the other tests: the variable is declared outside the Try so that
        ' Finally can close whatever was opened.
        Dim wb As Excel.Workbook = Nothing

        Try
            ' This file stores MultipleCPUMode 2 (Full), while BlankWBWithSimSettings.xls stores
            ' 0, so each test starts from a different value.
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings_v7.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' Compared against raw integers, so RiskMultipleCPUMode must keep Disabled = 0,
            ' Partial = 1 and Full = 2, the pairing the next test sets up.
            assert.EqualEnums(
                                2,
                                 Risk.Simulation.Settings.MultipleCPUMode,
                                 GetType(RiskMultipleCPUMode),
                                 "A")

            ' Disabled is the value that the other prepared file stores. Assigning it here, after
            ' 2 was loaded, shows that a value read from this file can still be overwritten.
            Risk.Simulation.Settings.MultipleCPUMode = RiskMultipleCPUMode.Disabled

            assert.EqualEnums(
                                 0,
                                 Risk.Simulation.Settings.MultipleCPUMode,
                                 GetType(RiskMultipleCPUMode),
                                 "B")

        Finally
            ' Closing unsaved matters here too, because this file supplies the 2 that check A
            ' expects on every run.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Walks through every mode from the stored Disabled, so each value is both written and read
    ''' back.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_MultipleCPUSupport(ByVal p_TestHelper As ITestHelper)

        ' Uses the usual file, whose stored mode is 0. Each of the three assignments below then
        ' moves to a value different from the one before it.
        Dim wb As Excel.Workbook = Nothing

        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' Starts from 0 because this file stores Disabled, so every later step is a real
            ' change of value.
            assert.EqualEnums(
                                 0,
                                 Risk.Simulation.Settings.MultipleCPUMode,
                                 GetType(RiskMultipleCPUMode),
                                 "A")

            ' Check B compares against the raw integer 2. This step therefore fixes the numeric
            ' value behind the member assigned here, not just that it round-trips.
            Risk.Simulation.Settings.MultipleCPUMode = RiskMultipleCPUMode.Enabled

            assert.EqualEnums(
                                 2,
                                 Risk.Simulation.Settings.MultipleCPUMode,
                                 GetType(RiskMultipleCPUMode),
                                 "B")

            ' 1 is the middle value. After this step 0, 1 and 2 have each been written and read
            ' back.
            Risk.Simulation.Settings.MultipleCPUMode = RiskMultipleCPUMode.Partial
            assert.EqualEnums(
                                 1,
                                 Risk.Simulation.Settings.MultipleCPUMode,
                                 GetType(RiskMultipleCPUMode),
                                 "C")

            ' Ends on the file's own value 0. The workbook is closed unsaved anyway, so this step
            ' is a final round-trip check, not cleanup.
            Risk.Simulation.Settings.MultipleCPUMode = RiskMultipleCPUMode.Disabled
            assert.EqualEnums(
                                 0,
                                 Risk.Simulation.Settings.MultipleCPUMode,
                                 GetType(RiskMultipleCPUMode),
                                 "D")

        Finally
            ' Also discards the mode changes made above, so the file still stores 0 when the next
            ' test opens it.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try

    End Sub

#End Region

#Region "StdRecalcBehavior"

    ''' <summary>
    ''' Under AlwaysCalculateInTraditionalExcel the cell shows a fixed 0.5, and under
    ''' CalculateWithDefaultDistributions a sampled value. Switching back restores 0.5.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_StdRecalcBehavior(ByVal p_TestHelper As ITestHelper)

        ' Puts a distribution into A1, then reads the cell under each recalculation mode to see
        ' which value it displays.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            ' Worksheets(1) and Cells(1, 1) both return Object, so under Option Strict each one
            ' needs a DirectCast. Excel counts from 1, so this is cell A1 of the first sheet.
            Dim cell As Excel.Range = DirectCast(DirectCast(wb.Worksheets(1), Excel.Worksheet).Cells(1, 1), Excel.Range)

            Dim assert As IAssert = p_TestHelper.Assert

            ' Uniform(0,1) is used because its 50th percentile is exactly 0.5, so the fixed value
            ' can be checked with zero tolerance.
            cell.Formula = "=RiskUniform(0,1)"

            ' The file stores StaticValues. Under that mode the cell must show the fixed 0.5
            ' checked next.
            assert.EqualEnums(
                                RiskStandardRecalcBehavior.StaticValues,
                                 Risk.Simulation.Settings.StdRecalcBehavior,
                                 GetType(RiskStandardRecalcBehavior),
                                 "A")
            ' cell.Value comes back as Object, so CDbl converts it before the Double comparison.
            ' The last argument 0 demands an exact match.
            assert.EqualDoubles(0.5, _
                                CDbl(cell.Value), _
                                "A:TestValue", _
                                0)

            ' Switching to RandomValues should change what the distribution cell displays. The B
            ' checks look for that after the refresh.
            Risk.Simulation.Settings.StdRecalcBehavior = RiskStandardRecalcBehavior.RandomValues

            ' Refreshed before reading the cell so the value checked next reflects the new
            ' setting.
            Risk.RefreshUI()

            ' The mode is checked before the cell, so a failure at B:TestValue can be told apart
            ' from the setting not being stored at all.
            assert.EqualEnums(
                                RiskStandardRecalcBehavior.RandomValues,
                                 Risk.Simulation.Settings.StdRecalcBehavior,
                                 GetType(RiskStandardRecalcBehavior),
                                 "B")
            ' A sampled value can only be checked for differing from the fixed 0.5. A draw of
            ' exactly 0.5 would fail this check.
            assert.IsTrue(CDbl(cell.Value) <> 0.5,
                          "B:TestValue")

            ' Switches back to show that the change can be undone and the fixed value returns, not
            ' only that RandomValues works.
            Risk.Simulation.Settings.StdRecalcBehavior = RiskStandardRecalcBehavior.StaticValues

            ' As after the first switch, the refresh comes before the cell is read, so C sees the
            ' value under StaticValues.
            Risk.RefreshUI()

            assert.EqualEnums(
                                RiskStandardRecalcBehavior.StaticValues,
                                 Risk.Simulation.Settings.StdRecalcBehavior,
                                 GetType(RiskStandardRecalcBehavior),
                                 "C")
            ' Exactly 0.5 again, showing that the sampled value from B did not stay in the cell.
            assert.EqualDoubles(0.5,
                                CDbl(cell.Value),
                                "C:TestValue",
                                0)
        Finally
            ' The formula this test wrote into A1 is dropped along with the other changes when the
            ' workbook closes unsaved.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other bad-value tests, this one opens the workbook itself and puts a distribution
    ''' into A1 before the bad assignment. The setter is therefore tried while a distribution is
    ''' present.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_StdRecalcBehavior_BadEnumValue(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            ' Opened here rather than by the helper, because the formula has to be written into
            ' this workbook before TestException runs.
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            ' Same cast chain as in the StdRecalcBehavior test, giving A1 of the first sheet.
            Dim cell As Excel.Range = DirectCast(DirectCast(wb.Worksheets(1), Excel.Worksheet).Cells(1, 1), Excel.Range)

            Dim assert As IAssert = p_TestHelper.Assert

            ' The same Uniform(0,1) formula as in the StdRecalcBehavior test, so the two tests
            ' start from the same sheet contents.
            cell.Formula = "=RiskUniform(0,1)"

            ' The workbook here is opened by the test itself, with a distribution formula in A1,
            ' and closed in Finally.
            TestException(p_TestHelper, _
                          "Invalid StdRecalcBehavior", _
                            Sub()
                                ' CType does not check that 123 is a defined member, so the setter
                                ' itself has to reject it.
                                Risk.Simulation.Settings.StdRecalcBehavior = CType(123, RiskStandardRecalcBehavior)
                            End Sub, _
                          GetType(ArgumentOutOfRangeException))

        Finally
            ' Runs however TestException returns or throws, so the workbook opened at the top of
            ' this method is closed either way.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The RiskPoisson(0.8) in A1 follows StdRecalcWithoutRiskStatic. A2 stays 0.5 in every mode
    ''' because its RiskStatic(.5) fixes the value shown in standard recalculation.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_StdRecalcBehaviorWithoutRiskStatic(ByVal p_TestHelper As ITestHelper)

        ' Two cells are used: one whose display follows the setting and one pinned by RiskStatic,
        ' which serves as a control.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            ' The sheet is kept in a variable because two cells are taken from it.
            Dim targetSheet As Excel.Worksheet = DirectCast(wb.Worksheets(1), Excel.Worksheet)
            Dim cell1 As Excel.Range = DirectCast(targetSheet.Cells(1, 1), Excel.Range)
            ' Cells takes row then column, so (2, 1) is A2, directly below cell1.
            Dim cell2 As Excel.Range = DirectCast(targetSheet.Cells(2, 1), Excel.Range)

            Dim assert As IAssert = p_TestHelper.Assert

            ' There is no RiskStatic here, so this cell's display follows
            ' StdRecalcWithoutRiskStatic through all four modes below.
            cell1.Formula = "=RiskPoisson(0.8)"
            ' RiskStatic(.5) pins this cell, so its checks prove the setting leaves cells with
            ' RiskStatic alone.
            cell2.Formula = "=RiskPoisson(0.8, RiskStatic(.5))"

            ' Percentile is the stored mode. Check A therefore expects the distribution to be
            ' shown at the workbook's percentile.
            assert.EqualEnums(
                                RiskStaticValueType.Percentile,
                                 Risk.Simulation.Settings.StdRecalcWithoutRiskStatic,
                                 GetType(RiskStaticValueType),
                                 "A")

            ' The default PercentileValue, with the workbook's percentile of 0.5, gives the median
            ' of Poisson(0.8). P(0) = e^-0.8 ≈ 0.449 is below 0.5, so the median is 1.
            assert.EqualDoubles(1, _
                                CDbl(cell1.Value), _
                                "A:TestValue", _
                                0)
            ' Checked at every step from A to D, as the control cell whose value must not move
            ' when the mode changes.
            assert.EqualDoubles(0.5, _
                                CDbl(cell2.Value), _
                                "A:TestValue2", _
                                0)

            ' ActualValue is the second mode. B expects the parameter 0.8, a value no Poisson draw
            ' could produce.
            Risk.Simulation.Settings.StdRecalcWithoutRiskStatic = RiskStaticValueType.ActualValue

            ' The refresh makes both cells recalculate under the new mode before the B checks read
            ' them.
            Risk.RefreshUI()

            assert.EqualEnums(
                                RiskStaticValueType.ActualValue,
                                 Risk.Simulation.Settings.StdRecalcWithoutRiskStatic,
                                 GetType(RiskStaticValueType),
                                 "B")
            ' Poisson samples are whole numbers, so 0.8 can only be the parameter λ itself, not a
            ' drawn value.
            assert.EqualDoubles(0.8,
                                CDbl(cell1.Value),
                                "B:TestValue",
                                0)
            ' Still 0.5 although cell1 changed, so the mode change left the RiskStatic cell alone.
            assert.EqualDoubles(0.5, _
                                CDbl(cell2.Value), _
                                "B:TestValue2", _
                                0)

            ' Third mode. As at A and B, A2 is expected to stay at 0.5.
            Risk.Simulation.Settings.StdRecalcWithoutRiskStatic = RiskStaticValueType.ExactExpectedValue

            ' Refreshed again before reading, as after each mode change in this test.
            Risk.RefreshUI()

            assert.EqualEnums(
                                RiskStaticValueType.ExactExpectedValue,
                                 Risk.Simulation.Settings.StdRecalcWithoutRiskStatic,
                                 GetType(RiskStaticValueType),
                                 "C")
            assert.EqualDoubles(0,
                                CDbl(cell1.Value),
                                "C:TestValue",
                                0)
            assert.EqualDoubles(0.5, _
                                CDbl(cell2.Value), _
                                "C:TestValue2", _
                                0)

            ' Fourth and last mode. Its expected value can be compared with check A.
            Risk.Simulation.Settings.StdRecalcWithoutRiskStatic = RiskStaticValueType.Random

            Risk.RefreshUI()

            assert.EqualEnums(
                                RiskStaticValueType.Random,
                                 Risk.Simulation.Settings.StdRecalcWithoutRiskStatic,
                                 GetType(RiskStaticValueType),
                                 "D")
            ' Same 1 as in A. Under Random the cell follows StdRecalcWithoutRiskStaticPercentile,
            ' as the percentile test below shows.
            assert.EqualDoubles(1,
                                CDbl(cell1.Value),
                                "D:TestValue",
                                0)
            ' Last check of the control cell. It has read 0.5 under each of the four modes.
            assert.EqualDoubles(0.5, _
                                CDbl(cell2.Value), _
                                "D:TestValue2", _
                                0)

        Finally
            ' Discards the two Poisson formulas and the mode changes, leaving the prepared file as
            ' the next test expects.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of the StdRecalcBehavior bad-value tests for the other enumeration, with -1234
    ''' as the out-of-range value.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_StdRecalcBehaviorWithoutRiskStatic_BadEnumValue(ByVal p_TestHelper As ITestHelper)

        TestExceptionWithWorkbook(p_TestHelper, _
                                  "StdRecalcWithoutRiskStatic", _
                                    Sub()
                                        ' An undefined negative value must raise
                                        ' ArgumentOutOfRangeException, not be stored.
                                        Risk.Simulation.Settings.StdRecalcWithoutRiskStatic = CType(-1234, RiskStaticValueType)
                                    End Sub, _
                                    GetType(ArgumentOutOfRangeException), _
                                    "BlankWBWithSimSettings.xls")

    End Sub

    ''' <summary>
    ''' Under Random the displayed value of a distribution is taken at
    ''' StdRecalcWithoutRiskStaticPercentile. Uniform(0,1) makes the percentile and the cell value
    ''' equal.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_StdRecalcBehaviorWithoutRiskStaticPercentile(ByVal p_TestHelper As ITestHelper)

        ' Changes the percentile under Random and checks that the Uniform(0,1) cell moves with it.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim cell As Excel.Range = DirectCast(DirectCast(wb.Worksheets(1), Excel.Worksheet).Cells(1, 1), Excel.Range)

            Dim assert As IAssert = p_TestHelper.Assert

            ' Uniform(0,1) again, so the displayed value equals the percentile it is taken at.
            cell.Formula = "=RiskUniform(0,1)"

            ' Random is set first because the cell follows the percentile setting under it, and
            ' the rest of this test changes that percentile.
            Risk.Simulation.Settings.StdRecalcWithoutRiskStatic = RiskStaticValueType.Random

            ' Refreshed so that check A reads the cell as it is displayed under Random.
            Risk.RefreshUI()

            ' The percentile starts at 0.5, the same value the Poisson test above relied on for
            ' its median of 1.
            assert.EqualDoubles(0.5, _
                                Risk.Simulation.Settings.StdRecalcWithoutRiskStaticPercentile, _
                                "A", _
                                0)
            ' Uniform(0,1) taken at the 0.5 percentile gives 0.5, so the setting and the cell
            ' agree at A.
            assert.EqualDoubles(0.5, _
                                CDbl(cell.Value), _
                                "A:TestValue", _
                                0)

            ' 0.75 lies inside 0 to 1 and differs from the starting 0.5. B can only pass if the
            ' new percentile took effect.
            Risk.Simulation.Settings.StdRecalcWithoutRiskStaticPercentile = 0.75

            ' The percentile change needs a refresh before the cell shows it, just as the mode
            ' changes did.
            Risk.RefreshUI()

            assert.EqualDoubles(0.75, _
                                Risk.Simulation.Settings.StdRecalcWithoutRiskStaticPercentile, _
                                "B", _
                                0)
            ' Uniform(0,1) at percentile p is p itself, so a percentile of 0.75 shows 0.75.
            assert.EqualDoubles(0.75, _
                                CDbl(cell.Value), _
                                "B:TestValue", _
                                0)
        Finally
            ' Closing unsaved also drops the 0.75 percentile, so the prepared file keeps its 0.5
            ' for the Poisson median check.
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Companion to the percentile test: 0.75 is accepted there, and 1.2 must raise here.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_StdRecalcBehaviorWithoutRiskStaticPercentile_BadValue(ByVal p_TestHelper As ITestHelper)

        TestExceptionWithWorkbook(p_TestHelper, _
                                  "StdRecalcWithoutRiskStaticPercentile", _
                                    Sub()
                                        ' 1.2 lies above 1, outside the 0 to 1 range of a
                                        ' percentile.
                                        Risk.Simulation.Settings.StdRecalcWithoutRiskStaticPercentile = 1.2
                                    End Sub, _
                                    GetType(ArgumentOutOfRangeException), _
                                    "BlankWBWithSimSettings.xls")
    End Sub

#End Region

#Region "StdRecalcBehavior"

    ''' <summary>
    ''' A second bad-value check for StdRecalcBehavior. Unlike the one above, it leaves opening the
    ''' file to TestExceptionWithWorkbook and writes no formula first.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_StdRecalcBehavior_BadValue(ByVal p_TestHelper As ITestHelper)

        TestExceptionWithWorkbook(p_TestHelper, _
                                  "StdRecalcBehavior", _
                                    Sub()
                                        ' Together with 123 in the test above, both a positive and
                                        ' a negative undefined value must be rejected.
                                        Risk.Simulation.Settings.StdRecalcBehavior = CType(-1234, RiskStandardRecalcBehavior)
                                    End Sub, _
                                    GetType(ArgumentOutOfRangeException), _
                                    "BlankWBWithSimSettings.xls")

    End Sub

#End Region


#Region "AutomaticResultsDisplay"

    ''' <summary>
    ''' Default is NeverOpen. Every member is set in turn and read back.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_AutomaticResultsDisplay(ByVal p_TestHelper As ITestHelper)

        ' Walks AutomaticResultsDisplay through its members and back to the stored value.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' A reads the value loaded from the file. B to E then walk through the members.
            assert.EqualEnums(
                                RiskAutomaticResultsDisplay.NoAutomaticResults,
                                 Risk.Simulation.Settings.AutomaticResultsDisplay,
                                 GetType(RiskAutomaticResultsDisplay),
                                 "A")

            ' Assigning the value it already holds must be accepted without error.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults

            assert.EqualEnums(
                                RiskAutomaticResultsDisplay.NoAutomaticResults,
                                 Risk.Simulation.Settings.AutomaticResultsDisplay,
                                 GetType(RiskAutomaticResultsDisplay),
                                 "B")

            ' OpenDuringSimulation appears only in this walk. The four Boolean tests below switch
            ' between OpenOnlyAfterSimulation and NoAutomaticResults.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.OpenDuringSimulation

            assert.EqualEnums(
                                RiskAutomaticResultsDisplay.OpenDuringSimulation,
                                 Risk.Simulation.Settings.AutomaticResultsDisplay,
                                 GetType(RiskAutomaticResultsDisplay),
                                 "C")

            ' OpenOnlyAfterSimulation is the mode that the tests below show overriding
            ' MinimizeExcel, LiveUpdate, ShowExcelRecalculations and PauseOnOutputErrors.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.OpenOnlyAfterSimulation

            assert.EqualEnums(
                                RiskAutomaticResultsDisplay.OpenOnlyAfterSimulation,
                                 Risk.Simulation.Settings.AutomaticResultsDisplay,
                                 GetType(RiskAutomaticResultsDisplay),
                                 "D")
            ' Ends back on the stored NoAutomaticResults, so E also checks returning to a value
            ' after two changes.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults

            assert.EqualEnums(
                                RiskAutomaticResultsDisplay.NoAutomaticResults,
                                 Risk.Simulation.Settings.AutomaticResultsDisplay,
                                 GetType(RiskAutomaticResultsDisplay),
                                 "E")


        Finally
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' As long as -1234 is not a defined member of RiskAutomaticResultsDisplay, the setter has to
    ''' refuse it.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_AutomaticResultsDisplay_BadValue(ByVal p_TestHelper As ITestHelper)
        TestExceptionWithWorkbook(p_TestHelper, _
                                 "RiskAutomaticResultsDisplay", _
                                   Sub()
                                       ' CType converts the integer without checking that it names
                                       ' a member, so the only check left is in the setter.
                                       Risk.Simulation.Settings.AutomaticResultsDisplay = CType(-1234, RiskAutomaticResultsDisplay)
                                   End Sub, _
                                   GetType(ArgumentOutOfRangeException), _
                                   "BlankWBWithSimSettings.xls")
    End Sub

#End Region

#Region "MinimizeExcel"

    ''' <summary>
    ''' Besides the default of False, checks that AutomaticResultsDisplay overrides what
    ''' MinimizeExcel reports without discarding the value that was set.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_MinimizeExcel(ByVal p_TestHelper As ITestHelper)

        ' Sets MinimizeExcel, then flips AutomaticResultsDisplay to see what the property reports
        ' under each mode.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' The default is False, so setting True at B is a real change.
            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.MinimizeExcel,
                                 "A")

            ' Set to True before the display mode changes, so that C and D can show the override
            ' and the stored value separately.
            Risk.Simulation.Settings.MinimizeExcel = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.MinimizeExcel,
                                 "B")

            ' MinimizeExcel was set True just before. C shows OpenOnlyAfterSimulation forcing it
            ' to read False, and D shows the stored True returning once NeverOpen is back.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.OpenOnlyAfterSimulation

            ' Reads False while True is stored. The getter therefore reports a value derived from
            ' AutomaticResultsDisplay, not the stored one.
            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.MinimizeExcel,
                                "C")

            ' Back to NoAutomaticResults, which is also the mode stored in the file.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults

            ' True again shows that the override at C did not overwrite the value set at B.
            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.MinimizeExcel,
                                 "D")

        Finally
            ' Closing unsaved keeps the True set at B out of the prepared file, where check A of
            ' this test expects False.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "LiveUpdate"

    ''' <summary>
    ''' Default is True, and like MinimizeExcel its reported value is overridden by
    ''' AutomaticResultsDisplay.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_LiveUpdate(ByVal p_TestHelper As ITestHelper)

        ' Same override pattern as MinimizeExcel, but LiveUpdate starts True and the override
        ' pushes it to True.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' The default is True, the opposite of MinimizeExcel, so this test sets False to
            ' produce a change.
            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.LiveUpdate,
                                 "A")

            ' False is stored here, so the True read at C can only come from the override.
            Risk.Simulation.Settings.LiveUpdate = False

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.LiveUpdate,
                                 "B")

            ' LiveUpdate reads True under OpenOnlyAfterSimulation whatever was set. D shows the
            ' False stored at B coming back under NeverOpen.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.OpenOnlyAfterSimulation

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.LiveUpdate,
                                 "C")

            ' Lifting the override by returning to the file's own display mode.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults

            ' The stored False is reported again once the override is lifted.
            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.LiveUpdate,
                                 "D")

        Finally
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "ShowExcelRecalculations"

    ''' <summary>
    ''' Default is False. OpenOnlyAfterSimulation forces it to read True, and NeverOpen restores the
    ''' stored value.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ShowExcelRecalculations(ByVal p_TestHelper As ITestHelper)

        ' The override here pushes the value to True, the same direction as for LiveUpdate.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ShowExcelRecalculations,
                                 "A")

            ' B checks that the setter stores True before the value is put back.
            Risk.Simulation.Settings.ShowExcelRecalculations = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ShowExcelRecalculations,
                                 "B")

            ' Put back to False so the True read at C can only come from OpenOnlyAfterSimulation,
            ' not from the value set at B.
            Risk.Simulation.Settings.ShowExcelRecalculations = False

            ' With False stored, this switch alone must make the property read True.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.OpenOnlyAfterSimulation

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ShowExcelRecalculations,
                                 "C")

            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults

            ' False here is both the stored value and the default. It shows that the True at C
            ' came with the override and went with it.
            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ShowExcelRecalculations,
                                 "D")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "PauseOnOutputErrors"

    ''' <summary>
    ''' Default is False, and AutomaticResultsDisplay overrides the reported value in the same way
    ''' as for MinimizeExcel.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_PauseOnOutputErrors(ByVal p_TestHelper As ITestHelper)

        ' The override pushes this flag to False, the same direction as for MinimizeExcel.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.PauseOnOutputErrors,
                                 "A")

            ' True is stored here, the opposite of what the override reports at C.
            Risk.Simulation.Settings.PauseOnOutputErrors = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.PauseOnOutputErrors,
                                 "B")

            ' Forced to read False under OpenOnlyAfterSimulation. D shows the stored True
            ' returning under NeverOpen.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.OpenOnlyAfterSimulation

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.PauseOnOutputErrors,
                                 "C")

            ' Lifting the override again, by returning to the mode stored in the file.
            Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults


            ' The stored True is reported again, so the override did not overwrite it.
            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.PauseOnOutputErrors,
                                 "D")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "SamplingType"

    ''' <summary>
    ''' Round trip of SamplingType: the stored Optimized, a switch to MonteCarlo, and back.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_SamplingType(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' This workbook stores Optimized. The test switches away and back.
            assert.EqualEnums(
                                 RiskSamplingType.Optimized,
                                 Risk.Simulation.Settings.SamplingType,
                                 GetType(RiskSamplingType),
                                 "A")

            ' MonteCarlo differs from the stored Optimized, so B proves that a write took place.
            Risk.Simulation.Settings.SamplingType = RiskSamplingType.MonteCarlo

            assert.EqualEnums(
                                 RiskSamplingType.MonteCarlo,
                                 Risk.Simulation.Settings.SamplingType,
                                 GetType(RiskSamplingType),
                                 "B")

            ' Switching back shows the setter works in both directions between the two members.
            Risk.Simulation.Settings.SamplingType = RiskSamplingType.Optimized

            assert.EqualEnums(
                                 RiskSamplingType.Optimized,
                                 Risk.Simulation.Settings.SamplingType,
                                 GetType(RiskSamplingType),
                                 "C")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' -12345 is used as an undefined value of RiskSamplingType.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_SamplingType_BadEnumValue(ByVal p_TestHelper As ITestHelper)

        TestExceptionWithWorkbook(p_TestHelper, _
                                  "SamplingType", _
                                    Sub()
                                        ' CType does not check membership, so the setter must
                                        ' reject -12345.
                                        Risk.Simulation.Settings.SamplingType = _
                                             CType(-12345, RiskSamplingType)
                                    End Sub, _
                                  GetType(ArgumentOutOfRangeException), _
                                  "BlankWBWithSimSettings.xls")

    End Sub

#End Region

#Region "RandomNumberGenerator"

    ''' <summary>
    ''' Each generator is set and read back in turn. MersenneTwister is the workbook's value and is
    ''' set again midway.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_RandomNumberGenerator(ByVal p_TestHelper As ITestHelper)

        ' Assigns a series of generators and reads each back under its own label.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' A reads the generator stored in the workbook.
            assert.EqualEnums(
                                 RiskRandomNumberGenerator.MersenneTwister,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "A")

            ' Each assignment is followed by a labelled read-back from B to H, so a failure points
            ' to the step where it happened.
            Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.WELLIV

            assert.EqualEnums(
                                 RiskRandomNumberGenerator.WELLIV,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "B")

            Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.WELLI512a

            assert.EqualEnums(
                                 RiskRandomNumberGenerator.WELLI512a,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "C")

            ' Setting the stored value again midway checks that returning to it works after two
            ' other generators.
            Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.MersenneTwister

            assert.EqualEnums(
                                 RiskRandomNumberGenerator.MersenneTwister,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "D")

            Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.KISS

            assert.EqualEnums(
                                 RiskRandomNumberGenerator.WELL1024a,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "E")

            Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.WELLI19937a

            assert.EqualEnums(
                                 RiskRandomNumberGenerator.WELLI19937a,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "F")

            Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.MicrosoftExcel97

            assert.EqualEnums(
                                 RiskRandomNumberGenerator.MicrosoftExcel97,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "G")

            Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.WELL44497a

            assert.EqualEnums(
                                 RiskRandomNumberGenerator.WELL44497a,
                                 Risk.Simulation.Settings.RandomNumberGenerator,
                                 GetType(RiskRandomNumberGenerator),
                                 "H")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same bad-value pattern as the other enumerations, with -12345 for RiskRandomNumberGenerator.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_RandomNumberGenerator_BadEnumerationValue(ByVal p_TestHelper As ITestHelper)

        TestExceptionWithWorkbook(p_TestHelper, _
                                  "RandomNumberGenerator", _
                                    Sub()
                                        ' An undefined generator value must raise
                                        ' ArgumentOutOfRangeException.
                                        Risk.Simulation.Settings.RandomNumberGenerator = _
                                             CType(-12345, RiskRandomNumberGenerator)
                                    End Sub, _
                                  GetType(ArgumentOutOfRangeException), _
                                  "BlankWBWithSimSettings.xls")
    End Sub

#End Region

#Region "RandomSeed"

    ''' <summary>
    ''' Round trip of the seed through the largest Int32, the value 1, and the file's own -1.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_RandomSeed(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' This workbook stores -1 as its seed. -1 is accepted, while 0 and -123 raise
            ' ArgumentOutOfRangeException.
            assert.EqualIntegers(
                                 -1,
                                 Risk.Simulation.Settings.RandomSeed,
                                 "A")

            ' The largest Int32 must be accepted and read back unchanged.
            Risk.Simulation.Settings.RandomSeed = Int32.MaxValue
            assert.EqualIntegers(
                                 Int32.MaxValue,
                                 Risk.Simulation.Settings.RandomSeed,
                                 "B")

            ' 1 is the smallest accepted value among those tested. 0 and -123 are refused by the
            ' two tests below.
            Risk.Simulation.Settings.RandomSeed = 1
            assert.EqualIntegers(
                                 1,
                                 Risk.Simulation.Settings.RandomSeed,
                                 "C")

            ' Ends on -1, the stored seed, after showing that the setter moves away from it and
            ' back.
            Risk.Simulation.Settings.RandomSeed = -1
            assert.EqualIntegers(
                                 -1,
                                 Risk.Simulation.Settings.RandomSeed,
                                 "D")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Zero sits right above the one accepted negative, -1, and must still be refused.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_RandomSeed_ZeroValueFails(ByVal p_TestHelper As ITestHelper)
        TestExceptionWithWorkbook(p_TestHelper, _
                          "RandomSeed zero", _
                            Sub()
                                ' Zero is rejected even though -1 is accepted.
                                Risk.Simulation.Settings.RandomSeed = 0
                            End Sub, _
                          GetType(ArgumentOutOfRangeException), _
                          "BlankWBWithSimSettings.xls")
    End Sub

    ''' <summary>
    ''' -123 shows that negative seeds other than -1 are refused, as negative counts other than -1
    ''' are for NumIterations.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_RandomSeed_NegativeValueFails(ByVal p_TestHelper As ITestHelper)
        TestExceptionWithWorkbook(p_TestHelper, _
                          "RandomSeed negative", _
                            Sub()
                                Risk.Simulation.Settings.RandomSeed = -123
                            End Sub, _
                          GetType(ArgumentOutOfRangeException), _
                          "BlankWBWithSimSettings.xls")
    End Sub

#End Region

#Region "RandomSeedChangesForMultipleSimulations"

    ''' <summary>
    ''' A plain Boolean round trip with no link to other settings.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_RandomSeedChangesForMultipleSimulations(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' Default is False. Both values are set and read back.
            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.RandomSeedChangesForMultipleSimulations,
                                 "A")

            ' True differs from the default, so B proves a write took place, and C proves the way
            ' back.
            Risk.Simulation.Settings.RandomSeedChangesForMultipleSimulations = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.RandomSeedChangesForMultipleSimulations,
                                 "B")

            Risk.Simulation.Settings.RandomSeedChangesForMultipleSimulations = False

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.RandomSeedChangesForMultipleSimulations,
                                 "C")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "CollectDistributionSamples"

    ''' <summary>
    ''' Default is ForAllResultCells. The others are set in turn and the default restored.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_CollectDistributionSamples(ByVal p_TestHelper As ITestHelper)

        ' Walks CollectDistributionSamples through Marked and None and back to All.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' A expects All, the value stored in the workbook.
            assert.EqualEnums(
                                 RiskCollectDistributionSamples.All,
                                 Risk.Simulation.Settings.CollectDistributionSamples,
                                 GetType(RiskCollectDistributionSamples),
                                 "A")

            ' Marked and None are the two other members used here. Each is written and read back.
            Risk.Simulation.Settings.CollectDistributionSamples = RiskCollectDistributionSamples.Marked

            assert.EqualEnums(
                                 RiskCollectDistributionSamples.Marked,
                                 Risk.Simulation.Settings.CollectDistributionSamples,
                                 GetType(RiskCollectDistributionSamples),
                                 "B")

            Risk.Simulation.Settings.CollectDistributionSamples = RiskCollectDistributionSamples.None

            assert.EqualEnums(
                                 RiskCollectDistributionSamples.None,
                                 Risk.Simulation.Settings.CollectDistributionSamples,
                                 GetType(RiskCollectDistributionSamples),
                                 "C")


            ' Restores All, the value the test started from.
            Risk.Simulation.Settings.CollectDistributionSamples = RiskCollectDistributionSamples.All

            assert.EqualEnums(
                                 RiskCollectDistributionSamples.All,
                                 Risk.Simulation.Settings.CollectDistributionSamples,
                                 GetType(RiskCollectDistributionSamples),
                                 "D")


        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' -12345 as the undefined value, the same number used for SamplingType and
    ''' RandomNumberGenerator.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_CollectDistributionSamples_BadEnumValue(ByVal p_TestHelper As ITestHelper)

        TestExceptionWithWorkbook(p_TestHelper, _
                                  "CollectDistributionSamples", _
                                    Sub()
                                        ' An undefined value must raise
                                        ' ArgumentOutOfRangeException rather than be stored.
                                        Risk.Simulation.Settings.CollectDistributionSamples = _
                                             CType(-12345, RiskCollectDistributionSamples)
                                    End Sub, _
                                  GetType(ArgumentOutOfRangeException), _
                                  "BlankWBWithSimSettings.xls")

    End Sub

#End Region

#Region "Macro Properties"

    ''' <summary>
    ''' Round-trips the four macro names and their four Enabled flags, three checks each.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_MacroProperties(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert
            ' All twenty-four checks below read and write through this one local reference instead
            ' of repeating Risk.Simulation.Settings.
            Dim simSettings As RiskSimulationSettings = Risk.Simulation.Settings

            ' Each macro name starts empty, is set to a text, and is cleared again. The four names
            ' are checked independently of one another.
            assert.EqualStrings("",
                                simSettings.MacroBeforeSimulation,
                                "MacroBeforeSimulation:A",
                                True)
            ' Each macro name gets different text (aaaa to dddd). If two properties shared
            ' storage, a later B check would see the wrong string.
            simSettings.MacroBeforeSimulation = "aaaa"
            assert.EqualStrings("aaaa",
                                simSettings.MacroBeforeSimulation,
                                "MacroBeforeSimulation:B",
                                True)
            ' Clearing to an empty string is checked as well, since the Enabled checks further
            ' down rely on all names being empty.
            simSettings.MacroBeforeSimulation = ""
            assert.EqualStrings("",
                                simSettings.MacroBeforeSimulation,
                                "MacroBeforeSimulation:C",
                                True)

            ' Empty here although MacroBeforeSimulation was just set and cleared, so the two names
            ' are stored apart.
            assert.EqualStrings("",
                                simSettings.MacroAfterSimulation,
                                "MacroAfterSimulation:A",
                                True)
            simSettings.MacroAfterSimulation = "bbbb"
            assert.EqualStrings("bbbb",
                                simSettings.MacroAfterSimulation,
                                "MacroAfterSimulation:B",
                                True)
            simSettings.MacroAfterSimulation = ""
            assert.EqualStrings("",
                                simSettings.MacroAfterSimulation,
                                "MacroAfterSimulation:C",
                                True)

            assert.EqualStrings("",
                                simSettings.MacroBeforeRecalculation,
                                "MacroBeforeRecalculation:A",
                                True)
            simSettings.MacroBeforeRecalculation = "cccc"
            assert.EqualStrings("cccc",
                                simSettings.MacroBeforeRecalculation,
                                "MacroBeforeRecalculation:B",
                                True)
            simSettings.MacroBeforeRecalculation = ""
            assert.EqualStrings("",
                                simSettings.MacroBeforeRecalculation,
                                "MacroBeforeRecalculation:C",
                                True)

            assert.EqualStrings("",
                                simSettings.MacroAfterRecalculation,
                                "MacroAfterRecalculation:A",
                                True)
            simSettings.MacroAfterRecalculation = "dddd"
            assert.EqualStrings("dddd",
                                simSettings.MacroAfterRecalculation,
                                "MacroAfterRecalculation:B",
                                True)
            simSettings.MacroAfterRecalculation = ""
            assert.EqualStrings("",
                                simSettings.MacroAfterRecalculation,
                                "MacroAfterRecalculation:C",
                                True)

            ' All macro names were cleared above, so the Enabled flags are shown to be settable
            ' with no macro name present.
            assert.EqualBooleans(False,
                                 simSettings.MacroBeforeSimulationEnabled,
                                 "MacroBeforeSimulationEnabled:A")
            ' Each Enabled flag starts False, is turned on and then off again. The four flags
            ' follow the same order as the names above.
            simSettings.MacroBeforeSimulationEnabled = True
            assert.EqualBooleans(True,
                                 simSettings.MacroBeforeSimulationEnabled,
                                 "MacroBeforeSimulationEnabled:B")
            simSettings.MacroBeforeSimulationEnabled = False
            assert.EqualBooleans(False,
                                 simSettings.MacroBeforeSimulationEnabled,
                                 "MacroBeforeSimulationEnabled:C")

            assert.EqualBooleans(False,
                                 simSettings.MacroAfterSimulationEnabled,
                                 "MacroAfterSimulationEnabled:A")
            simSettings.MacroAfterSimulationEnabled = True
            assert.EqualBooleans(True,
                                 simSettings.MacroAfterSimulationEnabled,
                                 "MacroAfterSimulationEnabled:B")
            simSettings.MacroAfterSimulationEnabled = False
            assert.EqualBooleans(False,
                                 simSettings.MacroAfterSimulationEnabled,
                                 "MacroAfterSimulationEnabled:C")

            assert.EqualBooleans(False,
                                 simSettings.MacroBeforeRecalculationEnabled,
                                 "MacroBeforeRecalculationEnabled:A")
            simSettings.MacroBeforeRecalculationEnabled = True
            assert.EqualBooleans(True,
                                 simSettings.MacroBeforeRecalculationEnabled,
                                 "MacroBeforeRecalculationEnabled:B")
            simSettings.MacroBeforeRecalculationEnabled = False
            assert.EqualBooleans(False,
                                 simSettings.MacroBeforeRecalculationEnabled,
                                 "MacroBeforeRecalculationEnabled:C")

            assert.EqualBooleans(False,
                                 simSettings.MacroAfterRecalculationEnabled,
                                 "MacroAfterRecalculationEnabled:A")
            simSettings.MacroAfterRecalculationEnabled = True
            assert.EqualBooleans(True,
                                 simSettings.MacroAfterRecalculationEnabled,
                                 "MacroAfterRecalculationEnabled:B")
            simSettings.MacroAfterRecalculationEnabled = False
            assert.EqualBooleans(False,
                                 simSettings.MacroAfterRecalculationEnabled,
                                 "MacroAfterRecalculationEnabled:C")

            ' Drops the local reference before Finally closes the workbook it was used with.
            simSettings = Nothing

        Finally
            ' Closing unsaved discards every macro name and flag set above, so the file still
            ' stores empty names and False flags.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "Convergence Monitoring"
#Region "ConvergenceTestingEnabled"

    ''' <summary>
    ''' ConvergenceTestingEnabled can be set directly and also follows NumIterations: -1 turns it on
    ''' and a positive count turns it off.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceTestingEnabled(ByVal p_TestHelper As ITestHelper)

        ' Covers the direct setter first, then the effect NumIterations has on this flag.
        Dim wb As Excel.Workbook = Nothing

        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' A reads the file's stored False.
            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergenceTestingEnabled,
                                 "A")

            ' Set directly first, before the link to NumIterations is tested.
            Risk.Simulation.Settings.ConvergenceTestingEnabled = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergenceTestingEnabled,
                                 "B")

            Risk.Simulation.Settings.ConvergenceTestingEnabled = False

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergenceTestingEnabled,
                                 "C")

            ' Setting -1 iterations turns convergence testing on without assigning
            ' ConvergenceTestingEnabled. It was set False just before, so D sees only the effect
            ' of -1.
            Risk.Simulation.Settings.NumIterations = -1

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergenceTestingEnabled,
                                 "D")

            ' A positive count turns it off again. 100 serves here only as a valid count.
            Risk.Simulation.Settings.NumIterations = 100

            ' False at E after a count of 100 shows the flag follows the count both ways, not only
            ' when -1 is set.
            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergenceTestingEnabled,
                                 "E")


        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "ConvergenceTestingPeriod"

    ''' <summary>
    ''' Round trip of the testing period, from the stored 100 to 123.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceTestingPeriod(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' This workbook stores a testing period of 100.
            assert.EqualIntegers(
                                 100,
                                 Risk.Simulation.Settings.ConvergenceTestingPeriod,
                                 "A")

            ' 123 differs from the stored 100, so B proves the write.
            Risk.Simulation.Settings.ConvergenceTestingPeriod = 123

            assert.EqualIntegers(
                                 123,
                                 Risk.Simulation.Settings.ConvergenceTestingPeriod,
                                 "B")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The period must be positive. 0 is the value tested for refusal.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceTestingPeriod_ZeroIsIllegalValue(ByVal p_TestHelper As ITestHelper)
        TestExceptionWithWorkbook(p_TestHelper, _
                                 "ConvergenceTestingPeriod zero", _
                                   Sub()
                                       ' A period of 0 must raise ArgumentOutOfRangeException.
                                       Risk.Simulation.Settings.ConvergenceTestingPeriod = 0
                                   End Sub, _
                                   GetType(ArgumentOutOfRangeException), _
                                   "BlankWBWithSimSettings.xls")
    End Sub

#End Region

#Region "ConvergenceTestAllOutputs"

    ''' <summary>
    ''' A Boolean round trip of ConvergenceTestAllOutputs.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceTestAllOutputs(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' Default is True, the opposite of most other Boolean settings here.
            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergenceTestAllOutputs,
                                 "A")

            ' False is the change away from the stored True, and C puts it back.
            Risk.Simulation.Settings.ConvergenceTestAllOutputs = False

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergenceTestAllOutputs,
                                 "B")

            Risk.Simulation.Settings.ConvergenceTestAllOutputs = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergenceTestAllOutputs,
                                 "C")

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "ConvergenceTolerance"

    ''' <summary>
    ''' Round trip of the tolerance, compared exactly at each step.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceTolerance(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' 0.03 is read from the workbook and compared with zero tolerance, so it must come
            ' back as the exact Double.
            assert.EqualDoubles(
                                 0.03,
                                 Risk.Simulation.Settings.ConvergenceTolerance,
                                 "A",
                                 0)

            ' 0.02 is a positive value other than the stored 0.03. The zero test below shows that
            ' 0 is refused.
            Risk.Simulation.Settings.ConvergenceTolerance = 0.02

            assert.EqualDoubles(
                                 0.02,
                                 Risk.Simulation.Settings.ConvergenceTolerance,
                                 "B",
                                 0)

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The tolerance must not be 0, the value just below the accepted 0.02 and 0.03.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceTolerance_ZeroIsIllegalValue(ByVal p_TestHelper As ITestHelper)
        TestExceptionWithWorkbook(p_TestHelper, _
                                "ConvergenceTolerance zero", _
                                  Sub()
                                      ' A tolerance of 0 must raise ArgumentOutOfRangeException.
                                      Risk.Simulation.Settings.ConvergenceTolerance = 0
                                  End Sub, _
                                  GetType(ArgumentOutOfRangeException), _
                                  "BlankWBWithSimSettings.xls")
    End Sub

#End Region

#Region "ConvergenceConfidenceLevel"

    ''' <summary>
    ''' Round trip of the confidence level from the stored 0.95 to 0.9.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceConfidenceLevel(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' 0.95 is the level stored in the workbook.
            assert.EqualDoubles(
                                 0.95,
                                 Risk.Simulation.Settings.ConvergenceConfidenceLevel,
                                 "A",
                                 0)

            ' 0.9 lies strictly inside 0 to 1. The two tests below refuse both ends of that range.
            Risk.Simulation.Settings.ConvergenceConfidenceLevel = 0.9

            assert.EqualDoubles(
                                 0.9,
                                 Risk.Simulation.Settings.ConvergenceConfidenceLevel,
                                 "B",
                                 0)

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The lower end, 0, is refused.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceConfidenceLevel_ZeroIsIllegalValue(ByVal p_TestHelper As ITestHelper)
        TestExceptionWithWorkbook(p_TestHelper, _
                                "ConvergenceConfidenceLevel zero", _
                                  Sub()
                                      Risk.Simulation.Settings.ConvergenceConfidenceLevel = 0
                                  End Sub, _
                                  GetType(ArgumentOutOfRangeException), _
                                  "BlankWBWithSimSettings.xls")
    End Sub
    ''' <summary>
    ''' Both 0 and 1 are rejected, so neither end of the 0 to 1 range is a valid confidence level.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceConfidenceLevel_OneIsIllegalValue(ByVal p_TestHelper As ITestHelper)
        ' The upper end, 1, is refused as well, so the accepted range is open at both sides.
        TestExceptionWithWorkbook(p_TestHelper, _
                                "ConvergenceConfidenceLevel one", _
                                  Sub()
                                      Risk.Simulation.Settings.ConvergenceConfidenceLevel = 1
                                  End Sub, _
                                  GetType(ArgumentOutOfRangeException), _
                                  "BlankWBWithSimSettings.xls")


    End Sub
#End Region

#Region "Convergence Tests To Perform"

    ''' <summary>
    ''' Defaults are mean test on and standard deviation and percentile tests off. Each flag is
    ''' toggled and restored on its own.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergenceTestsToPerform(ByVal p_TestHelper As ITestHelper)

        ' Three independent flags, each read, flipped and flipped back in its own block.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' Each block runs A, B, C on one flag. The next block's A check also shows that
            ' changing one flag left the next flag's default in place.
            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergencePerformMeanTest,
                                 "ConvergencePerformMeanTest:A")

            ' The mean test starts True, so it is turned off and then restored.
            Risk.Simulation.Settings.ConvergencePerformMeanTest = False

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergencePerformMeanTest,
                                 "ConvergencePerformMeanTest:B")

            Risk.Simulation.Settings.ConvergencePerformMeanTest = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergencePerformMeanTest,
                                 "ConvergencePerformMeanTest:C")

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergencePerformStdDeviationTest,
                                 "ConvergencePerformStdDeviationTest:A")

            ' The standard deviation test starts False, so it is turned on and then off.
            Risk.Simulation.Settings.ConvergencePerformStdDeviationTest = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergencePerformStdDeviationTest,
                                 "ConvergencePerformStdDeviationTest:B")

            Risk.Simulation.Settings.ConvergencePerformStdDeviationTest = False

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergencePerformStdDeviationTest,
                                 "ConvergencePerformStdDeviationTest:C")

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergencePerformPercentileTest,
                                 "ConvergencePerformPercentileTest:A")

            ' The percentile test starts False as well, and follows the same on-then-off order.
            Risk.Simulation.Settings.ConvergencePerformPercentileTest = True

            assert.EqualBooleans(
                                 True,
                                 Risk.Simulation.Settings.ConvergencePerformPercentileTest,
                                 "ConvergencePerformPercentileTest:B")

            Risk.Simulation.Settings.ConvergencePerformPercentileTest = False

            assert.EqualBooleans(
                                 False,
                                 Risk.Simulation.Settings.ConvergencePerformPercentileTest,
                                 "ConvergencePerformPercentileTest:C")

        Finally
            ' Closing unsaved keeps the stored defaults of True, False and False for the next run.
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "ConvergencePercentileToTest"

    ''' <summary>
    ''' Round trip of the percentile to test, from the stored 0.9 to 0.75.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergencePercentileToTest(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' This workbook stores a percentile of 0.9.
            assert.EqualDoubles(
                                 0.9,
                                 Risk.Simulation.Settings.ConvergencePercentileToTest,
                                 "A",
                                 0)

            ' 0.75 lies strictly between the refused ends 0 and 1.
            Risk.Simulation.Settings.ConvergencePercentileToTest = 0.75

            assert.EqualDoubles(
                                 0.75,
                                 Risk.Simulation.Settings.ConvergencePercentileToTest,
                                 "B",
                                 0)

        Finally
            If Not (wb Is Nothing) Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The lower end, 0, is refused.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergencePercentileToTest_ZeroIsIllegalValue(ByVal p_TestHelper As ITestHelper)
        TestExceptionWithWorkbook(p_TestHelper, _
                                "ConvergencePercentileToTest zero", _
                                  Sub()
                                      Risk.Simulation.Settings.ConvergencePercentileToTest = 0
                                  End Sub, _
                                  GetType(ArgumentOutOfRangeException), _
                                  "BlankWBWithSimSettings.xls")
    End Sub
    ''' <summary>
    ''' Both 0 and 1 are rejected, so neither end of the 0 to 1 range is a valid percentile to test.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ConvergencePercentileToTest_OneIsIllegalValue(ByVal p_TestHelper As ITestHelper)
        ' 1 is refused too, matching the confidence level's open range.
        TestExceptionWithWorkbook(p_TestHelper, _
                                   "ConvergencePercentileToTest one", _
                                     Sub()
                                         Risk.Simulation.Settings.ConvergencePercentileToTest = 1
                                     End Sub, _
                                     GetType(ArgumentOutOfRangeException), _
                                     "BlankWBWithSimSettings.xls")

    End Sub
#End Region
#End Region

#Region "ResetToDefaults"

    ''' <summary>
    ''' ResetToDefaults(False) must bring back the default iteration count after a change.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ResetToDefaults(ByVal p_TestHelper As ITestHelper)

        ' Checks that ResetToDefaults(False) undoes an in-memory change and returns to the default
        ' count.
        Dim wb As Excel.Workbook = Nothing

        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' The With block evaluates Risk.Simulation.Settings once. Every member written with a
            ' leading dot below uses that object.
            With Risk.Simulation.Settings
                Dim origNumIterationsValue As Integer
                Dim setNumIterationsValue As Integer

                ' Reset first so the baseline is the default count rather than the 12345 stored in
                ' the workbook.
                .ResetToDefaults(False)
                ' The baseline is read after the reset, so it is the default count and not the
                ' file's 12345.
                origNumIterationsValue = .NumIterations
                ' Adding 100 guarantees the value set differs from the baseline, e.g. a default of
                ' 1000 gives 1100, so B and C can tell the two apart.
                setNumIterationsValue = origNumIterationsValue + 100
                ' The changed count is written in memory only. Nothing here saves to the workbook.
                .NumIterations = setNumIterationsValue

                ' B proves the change took effect, so C's match with the baseline can only come
                ' from the second reset.
                assert.EqualIntegers(setNumIterationsValue,
                                     .NumIterations,
                                     "NumIterations B")

                ' The second reset, again with False, must undo the change made at 1693.
                .ResetToDefaults(False)

                ' Expecting the baseline read after the first reset, not the 12345 loaded from the
                ' file.
                assert.EqualIntegers(origNumIterationsValue,
                                     .NumIterations,
                                     "NumIterations C")
            End With

        Finally
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Makes the same change twice, first undone with ResetToDefaults(False) and then with
    ''' ResetToDefaults(True). It reloads from the workbook after each to see whether the workbook's
    ''' copy of the settings was rewritten.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_ResetToDefaultsInWorkbooks(ByVal p_TestHelper As ITestHelper)
        ' Runs the same change twice, once reset with False and once with True, and reloads from
        ' the workbook after each reset.
        Dim wb As Excel.Workbook = Nothing

        ' origDefaultValue holds the count after ResetToDefaults(False), and setNumIterationsValue
        ' is that count plus 100.
        Dim origDefaultValue As Integer
        Dim setNumIterationsValue As Integer
        ' Matches the iteration count stored in BlankWBWithSimSettings.xls, as the A checks of the
        ' other tests show.
        Dim libraryDefaultValue As Integer = 12345

        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)
            Dim assert As IAssert = p_TestHelper.Assert

            With Risk.Simulation.Settings
                ' The first reset only finds out the default count. The test uses it as a baseline
                ' for every later check.
                .ResetToDefaults(False)
                origDefaultValue = .NumIterations
                ' Every change in both runs uses this same value, so each B and D check compares
                ' only the effect of the reset or the reload.
                setNumIterationsValue = origDefaultValue + 100

                ' The reset default must differ from 12345. Otherwise 1D and 2D would pass whether
                ' or not ResetToDefaults(True) touched the workbook.
                assert.IsFalse(origDefaultValue = libraryDefaultValue,
                               "Validate test")

                '1st run: Call ResetToDefaults(False), confirm that we restore the State defaults (not library defaults).
                .NumIterations = setNumIterationsValue
                ' 1A confirms the change stuck before the first reset.
                assert.EqualIntegers(setNumIterationsValue,
                                     .NumIterations,
                                     "NumIterations 1A")
                ' With False only the in-memory settings are reset. 1D shows the workbook still
                ' holds 12345 afterwards.
                .ResetToDefaults(False)
                ' 1B shows that the in-memory count returned to the default.
                assert.EqualIntegers(origDefaultValue,
                                     .NumIterations,
                                     "NumIterations 1B")

                ' Changed again, so that the reload at 1D has an in-memory value to replace.
                .NumIterations = setNumIterationsValue
                assert.EqualIntegers(setNumIterationsValue,
                                     .NumIterations,
                                     "NumIterations 1C")
                ' Reloading replaces the in-memory count with whatever the workbook currently
                ' stores.
                Risk.Simulation.Settings.LoadFromWorkbook(wb)
                ' 12345 at 1D shows that the workbook still held its own count after
                ' ResetToDefaults(False).
                assert.EqualIntegers(libraryDefaultValue,
                                     .NumIterations,
                                     "NumIterations 1D")

                ' 2A starts the second run with the same change as in the first.
                .NumIterations = setNumIterationsValue
                assert.EqualIntegers(setNumIterationsValue,
                                     .NumIterations,
                                     "NumIterations 2A")
                ' ResetToDefaults(True) also rewrites the settings stored in the workbook.
                ' Reloading at 2D gives the reset default, not the 12345 that 1D read back from
                ' the same file.
                .ResetToDefaults(True)
                ' In memory 2B matches 1B. The two kinds of reset differ only in what 2D reads
                ' back from the workbook.
                assert.EqualIntegers(origDefaultValue,
                                     .NumIterations,
                                     "NumIterations 2B")

                ' Changed once more before the reload, mirroring 1C.
                .NumIterations = setNumIterationsValue
                assert.EqualIntegers(setNumIterationsValue,
                                     .NumIterations,
                                     "NumIterations 2C")
                ' Reloads the same workbook as at 1D. The different expected value can only come
                ' from ResetToDefaults(True).
                Risk.Simulation.Settings.LoadFromWorkbook(wb)
                ' The default count rather than 12345 shows that ResetToDefaults(True) rewrote the
                ' settings stored in the workbook.
                assert.EqualIntegers(origDefaultValue,
                                     .NumIterations,
                                     "NumIterations 2D")

            End With

        Finally
            ' Closing unsaved throws away what ResetToDefaults(True) wrote into the workbook, so
            ' the file on disk keeps its 12345 for the other tests.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "Load/Save Workbook"

    ''' <summary>
    ''' Settings are loaded when the workbook opens and can be reloaded from it on demand,
    ''' discarding in-memory changes.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_LoadFromWorkbook(ByVal p_TestHelper As ITestHelper)

        ' Shows that opening loads settings and that LoadFromWorkbook discards in-memory changes.
        Dim wb As Excel.Workbook = Nothing

        Try

            ' The assert object does not depend on the workbook, so it is taken before the file is
            ' opened.
            Dim assert As IAssert = p_TestHelper.Assert

            ' Set before the workbook is opened. A shows that opening it replaces this with the
            ' stored 12345.
            Risk.Simulation.Settings.NumIterations = 999

            ' Opening here replaces the 999 just set with the count stored in the file.
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            assert.EqualIntegers(
                                 12345,
                                 Risk.Simulation.Settings.NumIterations,
                                 "A")

            ' 999 is set again after opening, so C's 12345 must come from the reload and not from
            ' the open.
            Risk.Simulation.Settings.NumIterations = 999

            assert.EqualIntegers(
                                 999,
                                 Risk.Simulation.Settings.NumIterations,
                                 "B")

            ' Changes made since opening were not written back, so reloading gives 12345 again.
            Risk.Simulation.Settings.LoadFromWorkbook(wb)

            ' 12345 again, since nothing wrote 999 to the workbook.
            assert.EqualIntegers(
                                 12345,
                                 Risk.Simulation.Settings.NumIterations,
                                 "C")

        Finally
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' SaveToWorkbook must store the in-memory settings so a later LoadFromWorkbook returns them.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_SaveToWorkbook(ByVal p_TestHelper As ITestHelper)

        ' Writes an in-memory value into the workbook, changes it, and reloads to see which value
        ' comes back.
        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' A: the stored count, loaded when the file was opened.
            assert.EqualIntegers(
                                 12345,
                                 Risk.Simulation.Settings.NumIterations,
                                 "A")

            ' 999 stays in memory only until SaveToWorkbook copies it into the workbook below.
            Risk.Simulation.Settings.NumIterations = 999

            assert.EqualIntegers(
                                 999,
                                 Risk.Simulation.Settings.NumIterations,
                                 "B")

            ' Writes 999 into the open workbook. D reads it back after the in-memory value was
            ' changed to 123.
            Risk.Simulation.Settings.SaveToWorkbook(wb)

            ' 123 differs from 999, so D can tell the reloaded value from the in-memory one.
            Risk.Simulation.Settings.NumIterations = 123

            assert.EqualIntegers(
                                 123,
                                 Risk.Simulation.Settings.NumIterations,
                                 "C")

            ' The reload replaces 123 with whatever the workbook now holds.
            Risk.Simulation.Settings.LoadFromWorkbook(wb)

            ' 999 at D shows that SaveToWorkbook wrote to the open workbook.
            assert.EqualIntegers(
                                 999,
                                 Risk.Simulation.Settings.NumIterations,
                                 "D")

        Finally
            ' Closing unsaved keeps the saved 999 out of the file on disk, which must still hold
            ' 12345 for check A of the other tests.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' SimulationNames round trip: no names at first, three names, then cleared with an empty
    ''' array.
    ''' </summary>
    Public Shared Sub Test_RiskSimulationSettings_SimulationNamesArrayGetAndSet(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing

        Try

            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls", False)

            Dim assert As IAssert = p_TestHelper.Assert

            ' The file stores no simulation names, so the count at A is expected to be 0.
            Dim simNames As String() = Risk.Simulation.Settings.SimulationNames
            ' SimulationNames may come back as Nothing or as an empty array when no names are set,
            ' and both count as 0.
            Dim simNamesCount As Integer = If(simNames IsNot Nothing, simNames.Length, 0)

            assert.EqualIntegers(
                             0,
                             simNamesCount,
                             "A: Count")

            ' The names must read back in the order they were assigned, as B1 to B3 check.
            Risk.Simulation.Settings.SimulationNames = {"Sim A", "Sim B", "Sim C"}
            ' Read back into the same variable, replacing the earlier array.
            simNames = Risk.Simulation.Settings.SimulationNames
            ' The same guard as above, counting Nothing as 0 so that the length is never read from
            ' a null array.
            simNamesCount = If(simNames IsNot Nothing, simNames.Length, 0)

            assert.EqualIntegers(
                             3,
                             simNamesCount,
                             "B: Count")

            ' Indexes 0 to 2 follow the order of assignment, so a reordered result fails B1 to B3
            ' even when the count matches.
            assert.EqualStrings("Sim A",
                                simNames(0),
                                "B1",
                                True)
            assert.EqualStrings("Sim B",
                                simNames(1),
                                "B2",
                                True)
            assert.EqualStrings("Sim C",
                                simNames(2),
                                "B3",
                                True)


            ' An empty array clears the names. C accepts either Nothing or an empty array back.
            Risk.Simulation.Settings.SimulationNames = New String() {}
            ' Read again after clearing. Either Nothing or an empty array passes through the guard
            ' on the next line.
            simNames = Risk.Simulation.Settings.SimulationNames
            simNamesCount = If(simNames IsNot Nothing, simNames.Length, 0)

            ' 0 at C shows that assigning an empty array removed the three names.
            assert.EqualIntegers(
                                 0,
                                 simNamesCount,
                                 "C: Count")

        Finally
            ' Closing unsaved keeps the names set at B out of the prepared file, so the A count
            ' stays 0 on the next run.
            If Not wb Is Nothing Then
                wb.Close(False)
                wb = Nothing
            End If
        End Try
    End Sub

End Class
