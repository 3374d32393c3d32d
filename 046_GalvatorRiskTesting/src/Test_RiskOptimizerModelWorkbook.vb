' Exercises the optimization model API over Excel workbooks: reading a model out of a workbook,
' its goal and settings, adjustable cell groups and ranges, constraints, efficient-frontier
' constraints and adjustable-cell coloring. Each public shared test opens or creates a workbook
' and gets a RiskOptimizerModelWorkbook for it through XDK.Risk.Optimization.ModelWorkbook. It
' hands that model to a private Perform… helper that asserts the expected starting values, changes
' them, and reads them back. Its Finally block then closes the workbook with SaveChanges False, so
' no test file on disk is altered. The helpers assume a particular starting state, so callers must
' bring the model into that state before handing it over.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports Galvator.Risk.XDK
Imports XL = Microsoft.Office.Interop.Excel
Imports XLUtil = Galvator.DT.XLUtil


''' <summary>
''' Holds only shared subs. Each public Test_ method takes an ITestHelper, which supplies the Excel
''' application, test files and the IAssert object. Workbook and model objects are created per call,
''' so tests share no fields. The exception is the color-cells preference, which is global and is
''' saved and restored around the coloring test.
''' </summary>
Public Class Test_RiskOptimizerModelWorkbook
    Inherits TestSet
    ''' <summary>
    ''' Lowest value of RiskOptimizerOperator that the loops cast to. Loops run From this value To
    ''' OPERATOR_MAX_ENUM_VALUE as Long, and each value is turned into the enum with CType.
    ''' </summary>
    Private Const OPERATOR_MIN_ENUM_VALUE As Long = 1
    ''' <summary>
    ''' Highest operator value checked. With the minimum of 1, the loops cover 11 operator values, 1
    ''' through 11 inclusive.
    ''' </summary>
    Private Const OPERATOR_MAX_ENUM_VALUE As Long = 11
    ''' <summary>
    ''' Operators 1 to 4 are expected to be selected after GAOperatorsSelectDefault. Values 5 to 11,
    ''' seven in all, are expected to be deselected. The split is checked in the new-model test.
    ''' </summary>
    Private Const OPERATOR_MAX_DEFAULT_ENUM_VALUE As Long = 4

    ''' <summary>
    ''' Asks ModelWorkbook for a model three times, once per test file. The lambda is the same each
    ''' time and only the file name changes, so each workbook's loading behavior is covered by its
    ''' own call.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_GettingModelWorkbook(ByVal p_TestHelper As ITestHelper)
        Dim mwb As RiskOptimizerModelWorkbook = Nothing

        ' The lambda assigns into the captured local mwb, so the call's result stays in scope for
        ' TestExceptionWithWorkbook. The fourth argument is Nothing here and in the two calls that
        ' follow.
        TestSet.TestExceptionWithWorkbook( _
            p_TestHelper, _
            "Getting RiskOptModelWorkbook from workbook without hidden sheet.", _
            Sub() mwb = XDK.Risk.Optimization.ModelWorkbook(Nothing), _
            Nothing, _
            "BlankWBWithSimSettings.xls")

        ' Same call as above, this time paired with the .xlsx file that has no settings stored in
        ' it.
        TestSet.TestExceptionWithWorkbook( _
            p_TestHelper, _
            "Getting RiskOptModelWorkbook from workbook without hidden sheet.", _
            Sub() mwb = XDK.Risk.Optimization.ModelWorkbook(Nothing), _
            Nothing, _
            "BlankWBWithoutAtRiskSettings.xlsx")

        ' Same call again, paired with the workbook whose description says its hidden sheet was
        ' made in version 8.0.
        TestSet.TestExceptionWithWorkbook( _
            p_TestHelper, _
            "Getting RiskOptModelWorkbook from workbook with hidden sheet made in version 8.0.", _
            Sub() mwb = XDK.Risk.Optimization.ModelWorkbook(Nothing), _
            Nothing, _
            "RISKOptModelCreatedWith80.xlsx")
    End Sub

    ''' <summary>
    ''' Checks that WorkbookHasModel returns True for a workbook saved with an optimization model.
    ''' The app local is read from the helper but not used again.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_WorkbookHasModel(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Dim app As XL.Application = p_TestHelper.ExcelApplication
        Try
            With p_TestHelper.Assert
                ' The workbook is opened inside the Try, so the Finally can close it even if
                ' OpenTestFile or the assertion throws partway through.
                wb = p_TestHelper.OpenTestFile("RiskOptModelSimpleOptimization.xlsx")
                .IsTrue(XDK.Risk.Optimization.WorkbookHasModel(wb), "Existing optimization model check")
            End With
        Finally
            ' Close(False) discards changes. The Nothing check covers the case where OpenTestFile
            ' failed before wb was assigned.
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a blank workbook with no stored settings. Every value should be at its default here,
    ''' which is the precondition of PerformOptimizationTestsAssumingWeStartWithDefaults.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_OptimizationSettings_BlankWB(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithoutAtRiskSettings.xlsx")
            With p_TestHelper.Assert
                ' ModelWorkbook builds the model object for a workbook that has no model yet. The
                ' helper then finds default values throughout.
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformOptimizationTestsAssumingWeStartWithDefaults(p_TestHelper.Assert, mwb)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the values stored in a model saved by 6.0, then overwrites the ones the shared helper
    ''' checks as defaults. After that it runs the helper and finally round-trips a stopping formula
    ''' in both its invariant and its local form.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_OptimizationSettings_ModelCreatedWith60(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            ' The test file holds a genetic-algorithm model whose settings differ from the
            ' defaults. That is why the values are pushed back to the defaults before the shared
            ' helper runs.
            wb = p_TestHelper.OpenTestFile("AirlineRevenueManagementGA60.xlsx")
            With p_TestHelper.Assert
                'Retrieve current model from workbook.
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)

                'Check current settings based on last model edited in @Risk 6.0 from excel.
                .EqualIntegers(2, mwb.Goal.GoalType, "Original GoalType.")

                ' The stored engine is GeneticAlgorithm. It is set to Automatic because the
                ' helper's first engine assertion expects Automatic.
                .EqualEnums(RiskOptimizerEngine.GeneticAlgorithm, mwb.OptimizationSettings.Engine.OptimizationEngine, GetType(RiskOptimizerEngine), "Original OptimizationEngine")
                mwb.OptimizationSettings.Engine.OptimizationEngine = RiskOptimizerEngine.Automatic

                ' Population 60 is read from the file, then set to 50, the value the helper's
                ' "Default population size" assertion expects.
                .EqualIntegers(60, mwb.OptimizationSettings.Engine.GAPopulationSize, "Original population size")
                mwb.OptimizationSettings.Engine.GAPopulationSize = 50

                ' The file stores 2000 trials. Setting 1000 satisfies the helper's "Default
                ' TrialCount 1000" check, which would fail with 2000.
                .EqualDoubles(2000, mwb.OptimizationSettings.Runtime.TrialCount, "Original TrialCount 1000")
                mwb.OptimizationSettings.Runtime.TrialCount = 1000

                ' Reads the stored maximum change of 0.02 and writes 0.01. The helper later sets
                ' its own value (0.22) without first asserting a default.
                .EqualDoubles(0.02, mwb.OptimizationSettings.Runtime.ProgressMaxChange, "Original ProgressMaxChange")
                mwb.OptimizationSettings.Runtime.ProgressMaxChange = 0.01

                ' Reads 200 progress trials and writes 100. The helper later overwrites this with
                ' 123.
                .EqualDoubles(200, mwb.OptimizationSettings.Runtime.ProgressTrialCount, "Original ProgressTrialCount")
                mwb.OptimizationSettings.Runtime.ProgressTrialCount = 100


                'Perform tests on current settings after settings for the model created in @Risk 6.0 were removed from excel for
                'testing of reading to memory.
                PerformOptimizationTestsAssumingWeStartWithDefaults(p_TestHelper.Assert, mwb)

                ' Runs after the helper, which left its own formula "=and(w30,w31)". This one uses
                ' a cross-sheet reference to check that a sheet-qualified cell survives the round
                ' trip through Formula.
                mwb.OptimizationSettings.Runtime.Formula = "=and(w30,Explanation!w31)"
                .EqualStrings("=and(w30,Explanation!w31)", mwb.OptimizationSettings.Runtime.Formula, _
                    "Reading stopping formula back.", False)

                ' Excel's list separator depends on the regional settings, for example a comma in
                ' US English and a semicolon in many European locales. The expected local formula
                ' is built with whatever separator this machine reports, so the test holds under
                ' any locale.
                Dim formulaSeparator = CStr(mwb.ExcelWorkbook.Application.International( _
                    XL.XlApplicationInternational.xlListSeparator))

                ' FormulaLocal takes the formula in the user's locale syntax. With a semicolon
                ' separator the string becomes "=and(w30;Explanation!w31)", and reading it back
                ' must give the same text.
                mwb.OptimizationSettings.Runtime.FormulaLocal = "=and(w30" & formulaSeparator & "Explanation!w31)"
                .EqualStrings("=and(w30" & formulaSeparator & "Explanation!w31)", mwb.OptimizationSettings.Runtime.FormulaLocal, _
                    "Reading local stopping formula back.", False)
            End With
        Finally
            ' Discards every change made to the 6.0 model so the next test opening this file sees
            ' the original values.
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' A model saved by 8.0 is expected to load with default values in every setting the helper
    ''' checks. So it goes to the helper directly, without the resets the 6.0 test needs.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_OptimizationSettings_ModelCreatedWith80(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("RISKOptModelCreatedWith80.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformOptimizationTestsAssumingWeStartWithDefaults(p_TestHelper.Assert, mwb)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Precondition: mwb must hold default values for the goal type, engine, GA rates, population,
    ''' operator selection, macros, multi-CPU, runtime stopping conditions, formula and EF time
    ''' unit. For each setting it asserts the default, assigns a new value and asserts the
    ''' read-back, so getter and setter are both covered. Setters run in sequence on one model, so
    ''' later checks see earlier changes.
    ''' </summary>
    Private Shared Sub PerformOptimizationTestsAssumingWeStartWithDefaults(ByVal assert As IAssert, ByVal mwb As RiskOptimizerModelWorkbook)
        'Goal
        assert.EqualEnums(RiskOptimizerGoalType.Maximize, mwb.Goal.GoalType, GetType(RiskOptimizerGoalType), "Default GoalType.")
        ' TargetValue is chosen so that the TargetValue property set two steps later applies to
        ' the active goal type.
        mwb.Goal.GoalType = RiskOptimizerGoalType.TargetValue
        assert.EqualEnums(RiskOptimizerGoalType.TargetValue, mwb.Goal.GoalType, GetType(RiskOptimizerGoalType), "Modified GoalType.")

        ' Cells.Item(10, 20) is row 10, column 20, which is cell T10 of the active sheet. The
        ' double CType is needed because Worksheet.Cells and Item return late-bound objects.
        Dim c As XL.Range = CType(CType(mwb.ExcelWorkbook.ActiveSheet, XL.Worksheet).Cells.Item(10, 20), XL.Range)
        mwb.Goal.CellToOptimize = c
        ' EquivalentExcelRanges is used rather than reference equality, because the range read
        ' back from the goal need not be the same COM object that was assigned.
        assert.EquivalentExcelRanges(c, mwb.Goal.CellToOptimize, "Modified CellToOptimize.")
        mwb.Goal.TargetValue = 0.123
        assert.EqualDoubles(0.123, mwb.Goal.TargetValue, "Modified TargetValue.")
        ' Median is set and read back. StatisticParameter is then given an arbitrary value, 0.234,
        ' to check that it is stored regardless of the statistic.
        mwb.Goal.StatisticToOptimize = RiskOptimizerStatistic.Median
        assert.EqualEnums(mwb.Goal.StatisticToOptimize, RiskOptimizerStatistic.Median, GetType(RiskOptimizerStatistic), "Modified StatisticToOptimize.")
        mwb.Goal.StatisticParameter = 0.234
        assert.EqualDoubles(0.234, mwb.Goal.StatisticParameter, "Modified StatisticParameter.")

        'Engine
        assert.EqualEnums(RiskOptimizerEngine.Automatic, mwb.OptimizationSettings.Engine.OptimizationEngine, GetType(RiskOptimizerEngine), "Default OptimizationEngine")
        ' Switching to GeneticAlgorithm comes before the GA-specific settings, which are then read
        ' and written under that engine.
        mwb.OptimizationSettings.Engine.OptimizationEngine = RiskOptimizerEngine.GeneticAlgorithm
        assert.EqualEnums(RiskOptimizerEngine.GeneticAlgorithm, mwb.OptimizationSettings.Engine.OptimizationEngine, GetType(RiskOptimizerEngine), "Modified OptimizationEngine")

        ' Default crossover 0.5 is changed to 0.4. Both values are checked with EqualDoubles.
        assert.EqualDoubles(0.5, mwb.OptimizationSettings.Engine.GACrossoverRate, "Default crossover rate")
        mwb.OptimizationSettings.Engine.GACrossoverRate = 0.4
        assert.EqualDoubles(0.4, mwb.OptimizationSettings.Engine.GACrossoverRate, "Modified crossover rate")

        assert.EqualDoubles(0.1, mwb.OptimizationSettings.Engine.GAMutationRate, "Default mutation rate")
        ' A mutation rate given as a number leaves GAMutationRateIsAuto False, both before and
        ' after the explicit value 0.2 is set.
        assert.EqualBooleans(False, mwb.OptimizationSettings.Engine.GAMutationRateIsAuto, "Default mutation rate is not auto")
        mwb.OptimizationSettings.Engine.GAMutationRate = 0.2
        assert.EqualDoubles(0.2, mwb.OptimizationSettings.Engine.GAMutationRate, "Modified mutation rate")
        assert.EqualBooleans(False, mwb.OptimizationSettings.Engine.GAMutationRateIsAuto, "Modified mutation rate is not auto")
        ' After GAMutationRateSelectAuto the numeric rate reads back as NaN and IsAuto becomes
        ' True. Code reading GAMutationRate must handle NaN when auto is on.
        mwb.OptimizationSettings.Engine.GAMutationRateSelectAuto()
        assert.EqualDoubles(Double.NaN, mwb.OptimizationSettings.Engine.GAMutationRate, "Error mutation rate after setting to auto")
        assert.EqualBooleans(True, mwb.OptimizationSettings.Engine.GAMutationRateIsAuto, "Modified mutation rate is auto")

        ' Population goes from the default of 50 to 100. The 6.0 test depends on 50 being asserted
        ' here.
        assert.EqualIntegers(50, mwb.OptimizationSettings.Engine.GAPopulationSize, "Default population size")
        mwb.OptimizationSettings.Engine.GAPopulationSize = 100
        assert.EqualIntegers(100, mwb.OptimizationSettings.Engine.GAPopulationSize, "Modified population size")

        ' Reproduction and DirectionMutation both start selected. The second message calls
        ' DirectionMutation non-default, so the starting state has more than the default set
        ' selected.
        assert.EqualBooleans(True, mwb.OptimizationSettings.Engine.GAOperatorIsSelected(RiskOptimizerOperator.Reproduction), _
            "Originally default operator selected")
        assert.EqualBooleans(True, mwb.OptimizationSettings.Engine.GAOperatorIsSelected(RiskOptimizerOperator.DirectionMutation), _
            "Originally non-default operator selected")

        ' After GAOperatorsSelectDefault, FeasibleDirectionLocal must read as not selected, which
        ' shows that the call also clears operators outside the default set.
        mwb.OptimizationSettings.Engine.GAOperatorsSelectDefault()
        assert.EqualBooleans(False, mwb.OptimizationSettings.Engine.GAOperatorIsSelected(RiskOptimizerOperator.FeasibleDirectionLocal), _
            "Linear not selected after selecting default")

        ' Selecting one operator on top of the default set turns it on without resetting the
        ' others.
        mwb.OptimizationSettings.Engine.GAOperatorSelect(RiskOptimizerOperator.DirectionMutation)
        assert.EqualBooleans(True, mwb.OptimizationSettings.Engine.GAOperatorIsSelected(RiskOptimizerOperator.DirectionMutation), _
            "Non-default operator got selected")

        ' GAOperatorsSelectAll turns FeasibleDirectionLocal back on. Together with the previous
        ' step this covers both directions of the selection toggles.
        mwb.OptimizationSettings.Engine.GAOperatorsSelectAll()
        assert.EqualBooleans(True, mwb.OptimizationSettings.Engine.GAOperatorIsSelected(RiskOptimizerOperator.FeasibleDirectionLocal), _
            "Linear selected after selecting all")

        'Macro
        assert.EqualBooleans(False, mwb.OptimizationSettings.Macro.StartMacroEnabled, "By Default StartMacro disabled.")
        assert.EqualBooleans(False, mwb.OptimizationSettings.Macro.AfterStorageMacroEnabled, "By Default AfterStorage disabled.")
        assert.EqualBooleans(False, mwb.OptimizationSettings.Macro.FinishMacroEnabled, "By Default FinishMacro disabled.")
        assert.EqualStrings("", mwb.OptimizationSettings.Macro.StartMacro, "By Default StartMacro blank.")

        ' The enabled flag and the macro name are separate properties, and each is asserted
        ' independently after being set.
        mwb.OptimizationSettings.Macro.AfterStorageMacroEnabled = True
        mwb.OptimizationSettings.Macro.AfterStorageMacro = "xyz"
        assert.EqualBooleans(True, mwb.OptimizationSettings.Macro.AfterStorageMacroEnabled, "AfterStorage enabled.")
        assert.EqualStrings("xyz", mwb.OptimizationSettings.Macro.AfterStorageMacro, "AfterStorage macro set.")

        'MultiCPU
        assert.EqualEnums(RiskOptimizerMultiCPUMode.Enabled, mwb.OptimizationSettings.Runtime.MultiCPUMode, GetType(RiskOptimizerMultiCPUMode), "Default MultiCPUMode enabled.")
        assert.EqualIntegers(-1, mwb.OptimizationSettings.Runtime.MultiCPUCount, "Default MultiCPUCount automatic.")
        mwb.OptimizationSettings.Runtime.MultiCPUCount = 3
        assert.EqualIntegers(3, mwb.OptimizationSettings.Runtime.MultiCPUCount, "Modified MultiCPUCount.")
        mwb.OptimizationSettings.Runtime.MultiCPUMode = RiskOptimizerMultiCPUMode.Disabled
        assert.EqualEnums(RiskOptimizerMultiCPUMode.Disabled, mwb.OptimizationSettings.Runtime.MultiCPUMode, GetType(RiskOptimizerMultiCPUMode), "Modified MultiCPUMode disabled.")

        'Runtime
        assert.EqualBooleans(True, mwb.OptimizationSettings.Runtime.SimulationsStopOnProjectedConvergence, _
            "Default SimulationsStopOnProjectedConvergence true")
        mwb.OptimizationSettings.Runtime.SimulationsStopOnProjectedConvergence = False
        assert.EqualBooleans(False, mwb.OptimizationSettings.Runtime.SimulationsStopOnProjectedConvergence, _
            "Modified SimulationsStopOnProjectedConvergence false")

        ' Trial count
        assert.EqualBooleans(True, mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition, _
            "Default TrialCountStoppingCondition true")
        mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = False
        assert.EqualBooleans(False, mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition, _
            "Modified TrialCountStoppingCondition false")

        ' TrialCount is a Double, so EqualDoubles is used: 1000 by default and 1234 after
        ' assignment.
        assert.EqualDoubles(1000, mwb.OptimizationSettings.Runtime.TrialCount, "Default TrialCount 1000")
        mwb.OptimizationSettings.Runtime.TrialCount = 1234
        assert.EqualDoubles(1234, mwb.OptimizationSettings.Runtime.TrialCount, "Modified TrialCount 1234")

        'Time span
        assert.EqualBooleans(False, mwb.OptimizationSettings.Runtime.TimeSpanStoppingCondition, _
            "Default TimeSpanStoppingCondition false")
        mwb.OptimizationSettings.Runtime.TimeSpanStoppingCondition = True
        assert.EqualBooleans(True, mwb.OptimizationSettings.Runtime.TimeSpanStoppingCondition, _
            "Modified TimeSpanStoppingCondition true")

        mwb.OptimizationSettings.Runtime.TimeSpan = 1.5
        assert.EqualDoubles(1.5, mwb.OptimizationSettings.Runtime.TimeSpan, "Modified TimeSpan 1.5")
        mwb.OptimizationSettings.Runtime.TimeSpanUnit = RiskOptimizerTimeSpanUnit.Hours
        assert.EqualEnums(RiskOptimizerTimeSpanUnit.Hours, mwb.OptimizationSettings.Runtime.TimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), "Modified TimeSpanUnit")

        'Maximum change (progress)
        mwb.OptimizationSettings.Runtime.ProgressStoppingCondition = True
        assert.EqualBooleans(True, mwb.OptimizationSettings.Runtime.ProgressStoppingCondition, _
            "Modified ProgressStoppingCondition true")
        mwb.OptimizationSettings.Runtime.ProgressMaxChange = 0.22
        assert.EqualDoubles(0.22, mwb.OptimizationSettings.Runtime.ProgressMaxChange, "Modified ProgressMaxChange")
        mwb.OptimizationSettings.Runtime.ProgressTrialCount = 123
        assert.EqualDoubles(123, mwb.OptimizationSettings.Runtime.ProgressTrialCount, "Modified ProgressTrialCount")

        'Formula
        assert.EqualStrings("", mwb.OptimizationSettings.Runtime.Formula, "No stopping formula to begin with.")
        mwb.OptimizationSettings.Runtime.Formula = "=and(w30,w31)"
        assert.EqualStrings("=and(w30,w31)", mwb.OptimizationSettings.Runtime.Formula, _
            "Reading stopping formula back.", False)

        'EfficientFrontierRuntime
        assert.EqualEnums(RiskOptimizerTimeSpanUnit.Minutes, mwb.OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), "Default EFTimeSpanUnit")
        mwb.OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanUnit = RiskOptimizerTimeSpanUnit.Days
        assert.EqualEnums(RiskOptimizerTimeSpanUnit.Days, mwb.OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), "Modified TimeSpanUnit")
    End Sub

    ''' <summary>
    ''' Opens the 8.0 model and calls ResetToFactoryDefaults before checking. The assertions
    ''' therefore test the reset, not whatever the file happened to store.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_OptimizationSettings_ModelCreatedWith80_FactoryDefaults(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("RISKOptModelCreatedWith80.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                ' Reset optimization settings to factory default.
                mwb.ResetToFactoryDefaults()
                ' Runs read-only checks of every factory default. Unlike the helper above, it
                ' changes nothing.
                PerformOptimizationTests_FactoryDefaults(p_TestHelper.Assert, mwb)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the state left by ResetToFactoryDefaults, group by group, through With blocks over
    ''' Runtime, EfficientFrontierRuntime, Engine and Macro. These values agree with the defaults
    ''' seen by the new-model test: 1000 trials, 5 minutes, 0.01 percent change over 100 trials, 250
    ''' EF trials, 15 EF minutes.
    ''' </summary>
    Private Shared Sub PerformOptimizationTests_FactoryDefaults(ByVal assert As IAssert, ByVal mwb As RiskOptimizerModelWorkbook)
        With mwb.OptimizationSettings.Runtime
            ' Trial count
            assert.EqualBooleans(True, .TrialCountStoppingCondition, _
                "Trial Stopping Condition Enabled")
            ' TrialCount is a Double. CType to Integer rounds to the nearest whole number
            ' (banker's rounding on .5), so 1000.0 compares as 1000 in EqualIntegers.
            assert.EqualIntegers(1000, CType(.TrialCount, Integer), _
                "Trial Count is 1000")

            ' Time span
            assert.EqualBooleans(False, .TimeSpanStoppingCondition, _
                "Time Stopping Condition Disabled")
            ' The time span is 5 and the unit is Minutes, while the time condition itself is off.
            ' Values are kept even when their condition is disabled.
            assert.EqualIntegers(5, CType(.TimeSpan, Integer), _
                "Time Span is 5")
            assert.EqualEnums(RiskOptimizerTimeSpanUnit.Minutes, .TimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), _
                "Time Unit is set to Minutes")

            ' Maximum change (progress) stopping condition
            assert.EqualBooleans(False, .ProgressStoppingCondition, _
                "Progress Stopping Condition Disabled")
            ' A max change of 0.01 together with ProgressMaxChangeIsPercent True means the value
            ' is read as a percentage, so these two properties must be changed together.
            assert.EqualDoubles(0.01, .ProgressMaxChange, _
                "Maximum Change is 0.01")
            assert.EqualBooleans(True, .ProgressMaxChangeIsPercent, _
                "Progress Max Change is Percentage")
            assert.EqualIntegers(100, CType(.ProgressTrialCount, Integer), _
                "Progress Number of Trials is 100")

            ' Formula stopping condition
            assert.EqualBooleans(False, .FormulaStoppingCondition, _
                "Formula Stopping Condition Disabled")
            ' FormulaLocal is checked here instead of Formula. For an empty formula the two forms
            ' agree, whatever the locale.
            assert.EqualStrings("", .FormulaLocal, _
                "Formula is empty")

            ' Stop on Error
            assert.EqualBooleans(False, .StopOnErrors, _
                "Stop on Error Stopping Condition Disabled")

            ' Multiple CPUs Count
            assert.EqualEnums(RiskOptimizerMultiCPUMode.Enabled, .MultiCPUMode, GetType(RiskOptimizerMultiCPUMode), _
                "Optimization with Multiple CPUs is Enabled")
            ' MultiCPUCount is compared with EqualDoubles here, while the other tests use
            ' EqualIntegers. The expected value is -1 in both cases.
            assert.EqualDoubles(-1, .MultiCPUCount, _
                "Multiple CPUs Count is set to Automatic (-1)")
        End With

        With mwb.OptimizationSettings.EfficientFrontierRuntime
            ' EF Trials per Constraining Value 
            assert.EqualBooleans(True, .EFTrialCountStoppingConditionEnabled, _
                "EF Trials per Constraining Value is Enabled")
            assert.EqualIntegers(250, CType(.EFTrialCountPerConstrainingValue, Integer), _
                "EF Trials Count is 250")

            ' EF Time span
            assert.EqualBooleans(False, .EFTimeSpanStoppingConditionEnabled, _
                "EF Time Stopping Condition Disabled")
            ' The EF time span default is 15 Minutes, distinct from the 5 Minutes of the ordinary
            ' runtime time span.
            assert.EqualDoubles(15, .EFTimeSpan, _
                "EF Time Span is 15")
            assert.EqualEnums(RiskOptimizerTimeSpanUnit.Minutes, .EFTimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), _
                "EF Time Unit is set to Minutes")

            ' EF Maximum change (progress) stopping condition
            assert.EqualBooleans(False, .EFProgressStoppingConditionEnabled, _
                "EF Progress Stopping Condition is Disabled")
            ' The EF progress settings mirror the runtime ones: 0.01 as a percentage over 100
            ' trials, disabled.
            assert.EqualDoubles(0.01, .EFProgressMaxChange, _
                "EF Progress Maximum Change is 0.01")
            assert.EqualBooleans(True, .EFProgressMaxChangeIsPercent, _
                "EF Progress Max Change is Percentage")
            assert.EqualIntegers(100, CType(.EFProgressTrialCount, Integer), _
                "EF Progress Trials Count is 100")
        End With

        With mwb.OptimizationSettings.Engine
            ' Optimization Engine
            assert.EqualEnums(RiskOptimizerEngine.Automatic, .OptimizationEngine, GetType(RiskOptimizerEngine), _
                "Optimization Engine is set to Automatic")

            ' Genetic Algorithm Population Size
            assert.EqualIntegers(50, .GAPopulationSize, _
                "Genetic Algorithm Population Size is 50")

            ' Genetic Algorithm Crossover Rate
            assert.EqualDoubles(0.5, .GACrossoverRate, _
                "Genetic Algorithm Crossover Rate is 0.5")

            ' Genetic Algorithm Mutation Rate
            assert.EqualDoubles(0.1, .GAMutationRate, _
                "Genetic Algorithm Mutation Rate is 0.1")
        End With

        With mwb.OptimizationSettings.Macro
            ' Only the three enabled flags are checked here. The macro names are not asserted
            ' after the reset.
            assert.EqualBooleans(False, .StartMacroEnabled, "Start Macro Disabled")
            assert.EqualBooleans(False, .AfterStorageMacroEnabled, "After Storage Macro Disabled")
            assert.EqualBooleans(False, .FinishMacroEnabled, "Finish Macro Disabled")
        End With

    End Sub


    ''' <summary>
    ''' Builds a workbook from scratch with Workbooks.Add and adds a worksheet to it. The model
    ''' therefore starts with nothing stored, and the test walks through the goal, engine,
    ''' operators, runtime, EF runtime, macros and adjustable cell groups.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_OptimizationSettings_NewModel(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            With p_TestHelper.Assert
                wb = p_TestHelper.ExcelApplication.Workbooks.Add()
                Dim ws As XL.Worksheet = CType(wb.Worksheets.Add(), XL.Worksheet)
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)

                ' A fresh model has no cell to optimize, and the getter returns Nothing rather
                ' than throwing.
                .IsTrue(mwb.Goal.CellToOptimize Is Nothing, "Assert.IsTrue .CellToOptimize is Nothing")
                ' B3:B4 spans two cells. The helper expects assigning it to CellToOptimize to
                ' raise ArgumentException, while the single cell B3 assigned next is accepted.
                Dim r As XL.Range = ws.Range("B3:B4")
                AssertCellToOptimizeException(p_TestHelper, p_TestHelper.Assert, r, mwb.Goal)
                mwb.Goal.CellToOptimize = CType(ws.Range("B3"), XL.Range)
                .EquivalentExcelRanges(ws.Range("B3"), mwb.Goal.CellToOptimize, _
                    "Assert.EquivalentExcelRanges Ws.Range(""B3""), .CellToOptimize")
                ' Maximize is the default goal type. TargetValue is then chosen and 12.2 stored as
                ' the target.
                .IsTrue(mwb.Goal.GoalType = RiskOptimizerGoalType.Maximize, "Assert.IsTrue .GoalType = RiskOptimizerGoalType.Maximize")
                mwb.Goal.GoalType = RiskOptimizerGoalType.TargetValue
                mwb.Goal.TargetValue = 12.2
                .EqualEnums(RiskOptimizerGoalType.TargetValue, mwb.Goal.GoalType, GetType(RiskOptimizerGoalType), "Assert.EqualEnums RiskOptimizerGoalType.TargetValue, .GoalType")
                .EqualDoubles(12.2, mwb.Goal.TargetValue, "Assert.EqualDoubles 12.2, .TargetValue")
                ' Mean is the default statistic. Kurtosis is set and a parameter of 33.3 stored
                ' with it.
                .IsTrue(mwb.Goal.StatisticToOptimize = RiskOptimizerStatistic.Mean, "Assert.IsTrue .StatisticToOptimize = RiskOptimizerStatistic.Mean")
                mwb.Goal.StatisticToOptimize = RiskOptimizerStatistic.Kurtosis
                .IsTrue(mwb.Goal.StatisticToOptimize = RiskOptimizerStatistic.Kurtosis, "Assert.IsTrue .StatisticToOptimize = RiskOptimizerStatistic.Kurtosis")
                mwb.Goal.StatisticParameter = 33.3
                .EqualDoubles(33.3, mwb.Goal.StatisticParameter, "Assert.EqualDoubles 33.3, .StatisticParameter")

                ' Keeps the engine settings object in a local so the following checks work on one
                ' instance. The local is set to Nothing when the engine section ends.
                Dim engineSettings As RiskOptimizerEngineSettings = mwb.OptimizationSettings.Engine
                ' Enum values are passed to EqualIntegers here, relying on VB's implicit widening
                ' of the enum to an integer.
                .EqualIntegers(RiskOptimizerEngine.Automatic, engineSettings.OptimizationEngine, "Assert.EqualInteger RiskOptimizerEngine.Automatic, .OptimizationEngine")
                .EqualIntegers(50, engineSettings.GAPopulationSize, "Assert.EqualIntegers 50, .GAPopulationSize")
                engineSettings.GAPopulationSize = 51
                .EqualIntegers(51, engineSettings.GAPopulationSize, "Assert.EqualIntegers 51, .GAPopulationSize")
                .EqualDoubles(0.5, engineSettings.GACrossoverRate, "Assert.EqualDoubles 0.5, .GACrossoverRate")
                .IsFalse(engineSettings.GAMutationRateIsAuto, "Assert.IsFalse .GAMutationRAteIsAuto")
                engineSettings.GACrossoverRate = 0.7
                .EqualDoubles(0.7, engineSettings.GACrossoverRate, "Assert.EqualDoubles 0.7, .GACrossoverRate")
                ' Sequence: explicit 0.6, then auto (IsAuto True, rate NaN), then explicit 0.2,
                ' which must clear auto again (IsAuto False, rate not NaN). Assigning a number is
                ' how auto mode is left.
                engineSettings.GAMutationRate = 0.6
                .EqualDoubles(0.6, engineSettings.GAMutationRate, "Assert.EqualDoubles 0.6, .GAMutationRate")
                engineSettings.GAMutationRateSelectAuto()
                .IsTrue(engineSettings.GAMutationRateIsAuto, "Assert.IsTrue .GAMutationRAteIsAuto")
                .IsTrue(Double.IsNaN(engineSettings.GAMutationRate), "Assert.IsTrue Double.IsNaN(.GAMutationRate)")
                engineSettings.GAMutationRate = 0.2
                .EqualDoubles(0.2, engineSettings.GAMutationRate, "Assert.EqualDoubles 0.2, .GAMutationRate")
                .IsFalse(engineSettings.GAMutationRateIsAuto, "Assert.IsFalse .GAMutationRAteIsAuto")
                .IsFalse(Double.IsNaN(engineSettings.GAMutationRate), "Assert.IsFalse Double.IsNaN(.GAMutationRate)")

                ' In a brand-new model every operator from 1 to 11 is selected. For i = 5, for
                ' example, CType(5, RiskOptimizerOperator) is checked and its name goes into the
                ' message through ToString.
                For i As Long = OPERATOR_MIN_ENUM_VALUE To OPERATOR_MAX_ENUM_VALUE
                    .IsTrue(engineSettings.GAOperatorIsSelected(CType(i, RiskOptimizerOperator)), _
                        "Testing if all operators  selected, GAOperatorIsSelected for operator " & CType(i, RiskOptimizerOperator).ToString())
                Next

                ' Deselecting a single operator turns it off. The SelectDefault that follows must
                ' then produce the default split regardless of that change.
                engineSettings.GAOperatorDeselect(RiskOptimizerOperator.OptOperatorBoundaryMutation)
                .IsFalse(engineSettings.GAOperatorIsSelected(RiskOptimizerOperator.OptOperatorBoundaryMutation), _
                    "Assert.IsFalse .GAOperatorIsSelected(RiskOptimizerOperator.OptOperatorBoundaryMutation)")
                engineSettings.GAOperatorsSelectDefault()
                ' Operators 1 through 4 must be on after GAOperatorsSelectDefault.
                For i As Long = OPERATOR_MIN_ENUM_VALUE To OPERATOR_MAX_DEFAULT_ENUM_VALUE
                    .IsTrue(engineSettings.GAOperatorIsSelected(CType(i, RiskOptimizerOperator)), _
                        "Testing if default operators selected, GAOperatorIsSelected for operator " & CType(i, RiskOptimizerOperator).ToString())
                Next
                ' Operators 5 through 11 (OPERATOR_MAX_DEFAULT_ENUM_VALUE + 1 up to the maximum)
                ' must be off after GAOperatorsSelectDefault.
                For i As Long = OPERATOR_MAX_DEFAULT_ENUM_VALUE + 1 To OPERATOR_MAX_ENUM_VALUE
                    .IsFalse(engineSettings.GAOperatorIsSelected(CType(i, RiskOptimizerOperator)), _
                        "Testing if non-default operators selected, GAOperatorIsSelected for operator " & CType(i, RiskOptimizerOperator).ToString())
                Next
                ' GAOperatorsSelectAll must turn all 11 back on, restoring the state the test
                ' started with.
                engineSettings.GAOperatorsSelectAll()
                For i As Long = OPERATOR_MIN_ENUM_VALUE To OPERATOR_MAX_ENUM_VALUE
                    .IsTrue(engineSettings.GAOperatorIsSelected(CType(i, RiskOptimizerOperator)), _
                       "Testing again if all operators selected, GAOperatorIsSelected for operator " & CType(i, RiskOptimizerOperator).ToString())
                Next
                engineSettings = Nothing

                ' Formula stopping starts disabled with an empty formula. The condition is enabled
                ' before the formula is assigned, and both are read back.
                Dim runtimeSettings As RiskOptimizerRuntimeSettings = mwb.OptimizationSettings.Runtime
                .EqualStrings("", runtimeSettings.Formula, "Assert.EqualStrings """", .Formula")
                .IsFalse(runtimeSettings.FormulaStoppingCondition, "Assert.IsFalse .FormulaStoppingCondition")
                runtimeSettings.FormulaStoppingCondition = True
                runtimeSettings.Formula = "=$A$1"
                .IsTrue(runtimeSettings.FormulaStoppingCondition, "Assert.IsTrue .FormulaStoppingCondition")
                .EqualStrings("=$A$1", runtimeSettings.Formula, "Assert.EqualStrings ""=$A$1"", .Formula")

                ' Progress stopping defaults are 100 trials and 0.01 as a percentage. All four
                ' values are then changed; with IsPercent False, 2 is an absolute change rather
                ' than 2 percent.
                runtimeSettings.ProgressStoppingCondition = True
                .IsTrue(runtimeSettings.ProgressStoppingCondition, "Assert.IsTrue .ProgressStoppingCondition")
                .EqualDoubles(100, runtimeSettings.ProgressTrialCount, "Assert.EqualDoubles 100, .ProgressTrialCount")
                .EqualDoubles(0.01, runtimeSettings.ProgressMaxChange, "Assert.EqualDoubles 0.01, .ProgressMaxChange")
                .IsTrue(runtimeSettings.ProgressMaxChangeIsPercent, "Assert.IsTrue .ProgressMaxChangeIsPercent")
                runtimeSettings.ProgressStoppingCondition = True
                runtimeSettings.ProgressTrialCount = 101
                runtimeSettings.ProgressMaxChange = 2
                runtimeSettings.ProgressMaxChangeIsPercent = False
                .IsTrue(runtimeSettings.ProgressStoppingCondition, "Assert.IsTrue .ProgressStoppingCondition")
                .EqualDoubles(101, runtimeSettings.ProgressTrialCount, "Assert.EqualDoubles 101, .ProgressTrialCount")
                .EqualDoubles(2, runtimeSettings.ProgressMaxChange, "Assert.EqualDoubles 2, .ProgressMaxChange")
                .IsFalse(runtimeSettings.ProgressMaxChangeIsPercent, "Assert.IsFalse .ProgressMaxChangeIsPercent")

                ' Time-span stopping defaults to off, 5 Minutes. After the change it is on, 6.5
                ' Hours.
                .IsFalse(runtimeSettings.TimeSpanStoppingCondition, "Assert.IsFalse .TimeSpanStoppingcondition")
                .EqualDoubles(5, runtimeSettings.TimeSpan, "Assert.EqualDoubles 5, .TimeSpan")
                .EqualIntegers(RiskOptimizerTimeSpanUnit.Minutes, runtimeSettings.TimeSpanUnit, "Assert.EqualIntegers RiskOptimizerTimeSpanUnit.Minutes, .TimeSpanUnit")
                runtimeSettings.TimeSpanStoppingCondition = True
                runtimeSettings.TimeSpanUnit = RiskOptimizerTimeSpanUnit.Hours
                runtimeSettings.TimeSpan = 6.5
                .IsTrue(runtimeSettings.TimeSpanStoppingCondition, "Assert.IsTrue .TimeSpanStoppingCondition")
                .EqualDoubles(6.5, runtimeSettings.TimeSpan, "Assert.EqualDoubles 6.5, .TimeSpan")
                .EqualEnums(RiskOptimizerTimeSpanUnit.Hours, runtimeSettings.TimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), "Assert.EqualIntegers RiskOptimizerTimeSpanUnit_Hours, .TimeSpanUnit")
                ' The trial-count condition is already on by default. Setting it True again shows
                ' that re-assigning the same value keeps the 1001 trials stored next to it.
                .IsTrue(runtimeSettings.TrialCountStoppingCondition, "Assert.IsTrue .TrialCountStoppingCondition")
                .EqualDoubles(1000, runtimeSettings.TrialCount, "Assert.EqualDoubles 1000, .TrialCount")
                runtimeSettings.TrialCountStoppingCondition = True
                runtimeSettings.TrialCount = 1001
                .IsTrue(runtimeSettings.TrialCountStoppingCondition, "Assert.IsTrue .TrialCountStoppingCondition")
                .EqualDoubles(1001, runtimeSettings.TrialCount, "Assert.EqualDoubles 1001, .TrialCount")

                ' StopOnErrors defaults to False and can be turned on.
                .IsFalse(runtimeSettings.StopOnErrors, "Assert.IsFalse .StopOnErrors")
                runtimeSettings.StopOnErrors = True
                .IsTrue(runtimeSettings.StopOnErrors, "Assert.IsTrue .StopOnErrors")

                runtimeSettings = Nothing

                'EfficientFrontierRuntimeSettings
                Dim efruntimeSettings As RiskOptimizerEFRuntimeSettings = mwb.OptimizationSettings.EfficientFrontierRuntime
                ' EF progress stopping is off by default, with 100 trials and 0.01 as a
                ' percentage.
                .IsFalse(efruntimeSettings.EFProgressStoppingConditionEnabled, "Assert.IsTrue .EFProgressStoppingConditionEnabled")
                .EqualDoubles(100, efruntimeSettings.EFProgressTrialCount, "Assert.EqualDoubles 100, .EFProgressTrialCount")
                .EqualDoubles(0.01, efruntimeSettings.EFProgressMaxChange, "Assert.EqualDoubles 0.01, .EFProgressMaxChange")
                .IsTrue(efruntimeSettings.EFProgressMaxChangeIsPercent, "Assert.IsTrue .EFProgressMaxChangeIsPercent")
                efruntimeSettings.EFProgressStoppingConditionEnabled = True
                efruntimeSettings.EFProgressTrialCount = 101
                efruntimeSettings.EFProgressMaxChange = 2
                efruntimeSettings.EFProgressMaxChangeIsPercent = False

                ''@ EFTimeSpan
                .IsFalse(efruntimeSettings.EFTimeSpanStoppingConditionEnabled, "Assert.IsFalse .EFTimeSpanStoppingConditionEnabled")
                .EqualDoubles(15, efruntimeSettings.EFTimeSpan, "Assert.EqualDoubles 15, .EFTimeSpan")
                .EqualEnums(RiskOptimizerTimeSpanUnit.Minutes, efruntimeSettings.EFTimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), "Assert.EqualIntegers RiskOptimizerTimeSpanUnit_Minutes, .EFTimeSpanUnit")
                efruntimeSettings.EFTimeSpanStoppingConditionEnabled = True
                efruntimeSettings.EFTimeSpanUnit = RiskOptimizerTimeSpanUnit.Hours
                efruntimeSettings.EFTimeSpan = 6.5

                ''@ EFTrialCount
                .IsTrue(efruntimeSettings.EFTrialCountStoppingConditionEnabled, "Assert.IsTrue .EFTrialCountStoppingConditionEnabled")
                .EqualDoubles(250, efruntimeSettings.EFTrialCountPerConstrainingValue, "Assert.EqualDoubles 250, .EFTrialCount")
                efruntimeSettings.EFTrialCountStoppingConditionEnabled = True

                ''@ Check values has been set from above
                .IsTrue(efruntimeSettings.EFProgressStoppingConditionEnabled, "Assert.IsTrue .EFProgressStoppingConditionEnabled")
                .EqualDoubles(101, efruntimeSettings.EFProgressTrialCount, "Assert.EqualDoubles 101, .EFProgressTrialCount")
                .EqualDoubles(2, efruntimeSettings.EFProgressMaxChange, "Assert.EqualDoubles 2, .EFProgressMaxChange")
                .IsFalse(efruntimeSettings.EFProgressMaxChangeIsPercent, "Assert.IsFalse .EFProgressMaxChangeIsPercent")

                .IsTrue(efruntimeSettings.EFTimeSpanStoppingConditionEnabled, "Assert.IsTrue .EFTimeSpanStoppingConditionEnabled")
                .EqualDoubles(6.5, efruntimeSettings.EFTimeSpan, "Assert.EqualDoubles 6.5, .EFTimeSpan")
                .EqualEnums(RiskOptimizerTimeSpanUnit.Hours, efruntimeSettings.EFTimeSpanUnit, GetType(RiskOptimizerTimeSpanUnit), "Assert.EqualIntegers RiskOptimizerTimeSpanUnit_Hours, .EFTimeSpanUnit")

                ' Setting the count to 1001 must leave the condition enabled.
                efruntimeSettings.EFTrialCountPerConstrainingValue = 1001
                .IsTrue(efruntimeSettings.EFTrialCountStoppingConditionEnabled, "Assert.IsTrue .EFTrialCountStoppingCondition")
                .EqualDoubles(1001, efruntimeSettings.EFTrialCountPerConstrainingValue, "Assert.EqualDoubles 1001, .EFTrialCount")

                efruntimeSettings = Nothing

                ' All three macro hooks start disabled. Each is enabled and given a distinct name
                ' ("as", "f", "s") so that a mix-up between hooks would show in the read-back.
                Dim macroSettings As RiskOptimizerMacroSettings = mwb.OptimizationSettings.Macro
                .IsFalse(macroSettings.AfterStorageMacroEnabled, "Assert.IsFalse .AfterStorageMacroEnabled")
                .IsFalse(macroSettings.FinishMacroEnabled, "Assert.IsFalse .FinishMacroEnabled")
                .IsFalse(macroSettings.StartMacroEnabled, "Assert.IsFalse .StartMacroEnabled")
                macroSettings.AfterStorageMacroEnabled = True
                macroSettings.FinishMacroEnabled = True
                macroSettings.StartMacroEnabled = True
                macroSettings.AfterStorageMacro = "as"
                macroSettings.FinishMacro = "f"
                macroSettings.StartMacro = "s"
                .IsTrue(macroSettings.AfterStorageMacro = "as", "Assert.IsTrue .AfterStorageMacro = ""as""")
                .IsTrue(macroSettings.FinishMacro = "f", "Assert.IsTrue .FinishMacro = ""f""")
                .IsTrue(macroSettings.StartMacro = "s", "Assert.IsTrue .StartMacro = ""s""")
                .IsTrue(macroSettings.AfterStorageMacroEnabled, "Assert.IsTrue .AfterStorageMacroEnabled")
                .IsTrue(macroSettings.FinishMacroEnabled, "Assert.IsTrue .FinishMacroEnabled")
                .IsTrue(macroSettings.StartMacroEnabled, "Assert.IsTrue .StartMacroEnabled")
                macroSettings = Nothing

                ''@ Adding groups and such
                .EqualIntegers(0, mwb.AdjustableCellGroups.Count, "Assert.EqualIntegers 0, p_MW.AdjustableCellGroups.Count")
                Dim g1, g2, g3 As RiskOptimizerAdjustableCellGroup

                ''@ Add with recipe solving method (so that we don't have to add ranges)
                g1 = mwb.AdjustableCellGroups.AddWithRecipeSolvingMethod(False)
                .IsTrue(g1.SolvingMethod = RiskOptimizerSolvingMethod.Recipe, "Assert.IsTrue .SolvingMethod = RiskOptimizerSolvingMethod.Recipe")
                g1 = Nothing

                ''@ Default description
                .EqualIntegers(1, mwb.AdjustableCellGroups.Count, "Assert.EqualIntegers 0, p_MW.AdjustableCellGroups.Count")
                Dim g As RiskOptimizerAdjustableCellGroup = mwb.AdjustableCellGroups(0)
                .EqualStrings("", g.Description, "Assert.EqualStrings "", .Description")
                g.Description = "blah"
                .EqualStrings("blah", g.Description, "Assert.EqualStrings ""blah"", .Description")
                ' Setting the description back to an empty string must read back empty, not the
                ' previous "blah".
                g.Description = ""
                .EqualStrings("", g.Description, "Assert.EqualStrings "", .Description")
                g = Nothing

                ''@ AddWithBudget solving method
                Dim g4 As RiskOptimizerAdjustableCellGroup = mwb.AdjustableCellGroups.AddWithBudgetSolvingMethod(False)
                .IsTrue(g4.SolvingMethod = RiskOptimizerSolvingMethod.Budget, "Assert.IsTrue .SolvingMethod = RiskOptimizerSolvingMethod.Budget")
                g4.Description = "blah blah"
                .EqualStrings("blah blah", g4.Description, "Assert.EqualStrings ""blah blah"", .Description")
                g4 = Nothing

                ''@ Lets try to delete a group
                g1 = mwb.AdjustableCellGroups(0)
                g2 = mwb.AdjustableCellGroups(1)
                g3 = mwb.AdjustableCellGroups.AddWithRecipeSolvingMethod(False)
                g1.Description = "g1"
                g3.Description = "g3"
                mwb.AdjustableCellGroups.Remove(1)
                .EqualIntegers(2, mwb.AdjustableCellGroups.Count, "Assert.EqualIntegers 2, p_MW.AdjustableCellGroups.Count")
                ' References held in g1 and g3 still report their own descriptions after another
                ' group is removed, so removal must not shift data between surviving group
                ' objects.
                .EqualStrings("g1", g1.Description, " Assert.EqualStrings g1, g1.Description")
                .EqualStrings("g3", g3.Description, "Assert.EqualStrings g3, g3.Description")

                ' After Remove(0) only g3 is left, and it becomes index 0 of the collection.
                mwb.AdjustableCellGroups.Remove(0)
                .EqualIntegers(1, mwb.AdjustableCellGroups.Count, "Assert.EqualIntegers 1, p_MW.AdjustableCellGroups.Count")
                .EqualStrings("g3", g3.Description, "Assert.EqualStrings g3, g3.Description")

                ' Removing the last group brings the count back to 0.
                mwb.AdjustableCellGroups.Remove(0)
                .EqualIntegers(0, mwb.AdjustableCellGroups.Count, "Assert.EqualIntegers 0, p_MW.AdjustableCellGroups.Count")

                ''@ Again default description, but this time make sure previous strings didn't hide.
                Dim g5 As RiskOptimizerAdjustableCellGroup = mwb.AdjustableCellGroups.AddWithRecipeSolvingMethod(False)
                g5.Description = "abc"
                .EqualStrings("abc", g5.Description, "Assert.EqualStrings abc, .Description")
                g5 = Nothing

            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns p_Range to the goal inside a Try and keeps any exception. TestException is called
    ''' after the Try, so if no exception is raised it receives Nothing and can report that the
    ''' ArgumentException was missing.
    ''' </summary>
    Private Shared Sub AssertCellToOptimizeException(ByVal p_TestHelper As ITestHelper, ByVal assert As IAssert, ByVal p_Range As XL.Range, ByVal p_Goal As RiskOptimizerGoal)
        Dim p_Exception As Exception = Nothing
        Try
            p_Goal.CellToOptimize = p_Range
        Catch ex As Exception
            p_Exception = ex
        End Try
        assert.TestException(GetType(ArgumentException), p_Exception, "Assert ArgumentException for CellToOptimizeException")
    End Sub

    ''' <summary>
    ''' Sets MultiCPUCount to an explicit 2, then to -1 (automatic), and checks that each value
    ''' reads back unchanged.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_OptimizationSettings_AutomaticNumberCPUs(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithoutAtRiskSettings.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)

                mwb.OptimizationSettings.Runtime.MultiCPUCount = 2
                .EqualIntegers(2, mwb.OptimizationSettings.Runtime.MultiCPUCount, "Assert.EqualIntegers 2, mwb.OptimizationSettings.Runtime.MultiCPUCount")
                mwb.OptimizationSettings.Runtime.MultiCPUCount = -1
                .EqualIntegers(-1, mwb.OptimizationSettings.Runtime.MultiCPUCount, String.Format("Assert.EqualIntegers {0}, mwb.OptimizationSettings.Runtime.MultiCPUCount", CInt(-1)))
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' A blank workbook has no adjustable cell groups, so False tells the helper to expect a count
    ''' of zero.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_AdjustableCellSettings_BlankWB(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithoutAtRiskSettings.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformAdjustableCellTests(p_TestHelper.Assert, mwb, False)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' The 6.0 model has at least one group with ranges, so True makes the helper check for groups
    ''' and ranges and add and remove one temporarily.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_AdjustableCellSettings_ModelCreatedWith60(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("AirlineRevenueManagementGA60.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformAdjustableCellTests(p_TestHelper.Assert, mwb, True)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' The 8.0 model is also expected to contain adjustable cell groups with ranges.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_AdjustableCellSettings_ModelCreatedWith80(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("RISKOptModelCreatedWith80.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformAdjustableCellTests(p_TestHelper.Assert, mwb, True)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the existing ranges in the given group and adds ranges so that 
    ''' the total number of ranges in the group is p_HowMany.
    ''' </summary>
    Private Shared Sub Test_Settings_AdjustableRangesAndOperators_ClearAndAddRanges( _
        ByVal mwb As RiskOptimizerModelWorkbook, _
        ByVal p_Group As RiskOptimizerAdjustableCellGroup, _
        ByVal p_HowMany As Integer)

        ' RemoveAll empties the group first, so the count afterwards is exactly p_HowMany,
        ' whatever it held before.
        p_Group.AdjustableCellRanges.RemoveAll()
        ' The ranges are anchored at A1 of the first worksheet. AssertRanges uses the same anchor
        ' to rebuild the expected cells.
        Dim r As XL.Range = CType(mwb.ExcelWorkbook.Worksheets(1), XL.Worksheet).Range("A1")
        ' For i = 1 to p_HowMany the cell is XLRange.Offset(A1, i, 0), with minimum i and maximum
        ' i + 1. For p_HowMany = 6 this adds ranges with bounds (1,2) up to (6,7), each at offset
        ' i.
        For i As Integer = 1 To p_HowMany
            p_Group.AdjustableCellRanges.AddForRecipeSolvingMethod( _
                XLUtil.XLRange.Offset(r, i, 0), i, i + 1, False)
        Next
    End Sub

    ''' <summary>
    ''' Checks which cells were added to the given group
    ''' by the above sub.
    ''' </summary>
    Private Shared Sub Test_Settings_AdjustableRangesAndOperators_AssertRanges( _
        ByVal mwb As RiskOptimizerModelWorkbook, _
        ByVal p_Group As RiskOptimizerAdjustableCellGroup, _
        ByVal p_HowMany As Integer, _
        ByVal assert As IAssert)
        ' Checks the count and then each range in creation order. Zero-based index i matches loop
        ' value i + 1 from ClearAndAddRanges: index 0 expects min 1, max 2 and offset 1.
        assert.EqualIntegers(p_HowMany, p_Group.AdjustableCellRanges.Count, _
            "Assert.EqualLongs p_HowMany, p_Group.AdjustableCellRanges.Count")
        Dim r As XL.Range = CType(mwb.ExcelWorkbook.Worksheets(1), XL.Worksheet).Range("A1")
        For i As Integer = 0 To p_HowMany - 1
            ' MinValue and MaxValue are converted with CInt before comparison, so the stored
            ' whole-number bounds compare as integers.
            assert.EqualIntegers(i + 1, CInt(p_Group.AdjustableCellRanges(i).MinValue), _
                "Assert.EqualLongs i + 1, p_Group.AdjustableCellRanges(i).MinValue: " & (i + 1))
            assert.EqualIntegers(i + 2, CInt(p_Group.AdjustableCellRanges(i).MaxValue), _
                "Assert.EqualLongs i + 2, p_Group.AdjustableCellRanges(i).MaxValue: " & (i + 2))
            assert.EquivalentExcelRanges(XLUtil.XLRange.Offset(r, i + 1, 0), _
                p_Group.AdjustableCellRanges(i).AdjustableCells, _
                "Assert.EquivalentExcelRanges PalUtil.Excel.RangeOffset(r, i), p_Group.AdjustableCellRanges(i).AdjustableCells: " & (i + 1))
        Next
    End Sub

    ''' <summary>
    ''' Performs whitebox tests of all ModelWorkbook functionality
    ''' that having to do with adjustable cell groups and ranges/cells.
    ''' </summary>
    Private Shared Sub PerformAdjustableCellTests( _
        ByVal assert As IAssert, _
        ByVal mwb As RiskOptimizerModelWorkbook, _
        ByVal p_SomeAdjustableCellsDefined As Boolean)
        'Part  1: Checking if existing adjustable cell groups and ranges are there
        'as they should be.
        Dim origACGCount As Integer = mwb.AdjustableCellGroups.Count
        ' With stored cells, part 1 checks that groups and ranges exist and, for a recipe-method
        ' first group, adds a range and then removes it. Without stored cells, it checks only that
        ' there are no groups.
        If p_SomeAdjustableCellsDefined Then
            assert.EqualBooleans(origACGCount > 0, True, _
                "There are supposed to be adjustable cell groups.")

            ' Reads the range count of group 0. This count is the baseline the temporary add and
            ' remove must return to.
            Dim origRangeCount As Integer = mwb.AdjustableCellGroups(0).AdjustableCellRanges.Count
            assert.EqualBooleans(origRangeCount > 0, True, _
                "There are supposed to be adjustable cell ranges.")
            ' Add a range to a group.
            ' Note: we are not erasing any existing ranges here, so we can
            ' just restore the group to the original state by removing the
            ' newly added range.
            If mwb.AdjustableCellGroups(0).SolvingMethod = RiskOptimizerSolvingMethod.Recipe Then
                ' Adds the cell at (100, 100) on the active sheet with bounds 5 and 10, which
                ' increases the first group's range count by one.
                mwb.AdjustableCellGroups(0).AdjustableCellRanges.AddForRecipeSolvingMethod( _
                    Galvator.DT.XLUtil.XLRange.Cell(CType(mwb.ExcelWorkbook.ActiveSheet, XL.Worksheet), 100, 100), 5, 10, False)
                assert.EqualIntegers(mwb.AdjustableCellGroups(0).AdjustableCellRanges.Count, origRangeCount + 1, _
                    "Range count after adding range to first group.")
                ' New ranges are appended, so index Count - 1 is the range just added. Removing it
                ' restores the original count without touching the stored ranges.
                mwb.AdjustableCellGroups(0).AdjustableCellRanges.Remove(mwb.AdjustableCellGroups(0).AdjustableCellRanges.Count - 1)
                assert.EqualIntegers(mwb.AdjustableCellGroups(0).AdjustableCellRanges.Count, origRangeCount, _
                    "Range count after removing range from the 1st group.")
            End If
        Else
            assert.EqualIntegers(origACGCount, 0, _
                "There are supposed to be no adjustable cell groups.")
        End If

        'Part 2: Try to add and remove a new adjustable cell
        Dim ag As RiskOptimizerAdjustableCellGroup

        ' Adds an order-method group, which is appended at index Count - 1 and raises the group
        ' count by one.
        ag = mwb.AdjustableCellGroups.AddWithOrderSolvingMethod(False)
        assert.EqualIntegers(mwb.AdjustableCellGroups.Count, origACGCount + 1, _
            "Group count after adding adjustable group.")
        ' Resize(3, 3) turns the single cell at (50, 50) into a 3-by-3 block, which is added as
        ' one order-method range, so the range count is 1.
        ag.AdjustableCellRanges.AddForOrderSolvingMethod(XLUtil.XLRange.Cell(CType(mwb.ExcelWorkbook.ActiveSheet, XL.Worksheet), 50, 50).Resize(3, 3))
        assert.EqualIntegers(ag.AdjustableCellRanges.Count, 1, _
            "One range in new group.")
        ' Removes the group just appended, bringing the count back to origACGCount before part 3
        ' starts.
        mwb.AdjustableCellGroups.Remove(mwb.AdjustableCellGroups.Count - 1)
        assert.EqualIntegers(mwb.AdjustableCellGroups.Count, origACGCount, _
            "Group count after removing adjustable group.")

        'Part 3: Try to add more adjustable ranges to the existing 
        'groups or remove them.
        Dim arng1 As RiskOptimizerAdjustableCellRange

        ' First create three groups so that we don't have to add ranges first.
        Dim g1 As RiskOptimizerAdjustableCellGroup = _
            mwb.AdjustableCellGroups.AddWithRecipeSolvingMethod(False)

        Dim g2 As RiskOptimizerAdjustableCellGroup = _
            mwb.AdjustableCellGroups.AddWithRecipeSolvingMethod(False)

        Dim g3 As RiskOptimizerAdjustableCellGroup = _
            mwb.AdjustableCellGroups.AddWithRecipeSolvingMethod(False)

        ' Now create two ranges in a new sheet.
        Dim w4 As XL.Worksheet = CType(mwb.ExcelWorkbook.Worksheets.Add(), XL.Worksheet)
        Dim r1 As XL.Range = w4.Range("B5:B6")
        Dim r2 As XL.Range = w4.Range("C5:C6")

        ' Add a range to the first adjustable cell group that has zero adjustable ranges.
        assert.EqualIntegers(0, g1.AdjustableCellRanges.Count, _
            "Assert.EqualLongs 0, g1.AdjustableCellRanges.Count")
        ' Uses the overload that takes a numeric minimum (2.2) and a range maximum (r2). The
        ' assertions below expect IsInteger True, ExcludeMinValue False and ExcludeMaxValue True
        ' for the stored range.
        g1.AdjustableCellRanges.AddForRecipeSolvingMethod(r1, 2.2, r2, True, False, True)
        assert.EqualIntegers(1, g1.AdjustableCellRanges.Count, _
            "Assert.EqualLongs 1, g1.AdjustableCellRanges.Count")
        arng1 = g1.AdjustableCellRanges(0)
        assert.EquivalentExcelRanges(r1, arng1.AdjustableCells, _
            "Assert.EquivalentExcelRanges r1, a1.AdjustableCells")
        assert.EqualDoubles(2.2, arng1.MinValue, _
            "Assert.EqualDoubles 2.2, a1.MinValueOrRange")
        ' The maximum given as a range is read back through MaxRange and compared cell for cell
        ' with r2.
        assert.EquivalentExcelRanges(r2, arng1.MaxRange, _
            "Assert.EquivalentExcelRanges r2, a1.MaxValueOrRange")
        assert.IsTrue(arng1.IsInteger, "Assert.IsTrue a1.IsInteger")
        assert.IsFalse(arng1.ExcludeMinValue, "Assert.IsFalse a1.ExcludeMinValue")
        assert.IsTrue(arng1.ExcludeMaxValue, "Assert.IsTrue a1.ExcludeMaxValue")

        ' Replaces g1's ranges with 6 generated ranges. Remove(5) deletes the sixth, and checking
        ' 5 confirms that the first five keep their cells and bounds. The same pattern runs for g2
        ' and g3.
        Test_Settings_AdjustableRangesAndOperators_ClearAndAddRanges(mwb, g1, 6)
        Test_Settings_AdjustableRangesAndOperators_AssertRanges(mwb, g1, 6, assert)
        g1.AdjustableCellRanges.Remove(5)
        Test_Settings_AdjustableRangesAndOperators_AssertRanges(mwb, g1, 5, assert)
        Test_Settings_AdjustableRangesAndOperators_ClearAndAddRanges(mwb, g2, 6)
        Test_Settings_AdjustableRangesAndOperators_AssertRanges(mwb, g2, 6, assert)
        g2.AdjustableCellRanges.Remove(5)
        Test_Settings_AdjustableRangesAndOperators_AssertRanges(mwb, g2, 5, assert)
        Test_Settings_AdjustableRangesAndOperators_ClearAndAddRanges(mwb, g3, 6)
        Test_Settings_AdjustableRangesAndOperators_AssertRanges(mwb, g3, 6, assert)
        g3.AdjustableCellRanges.Remove(5)
        Test_Settings_AdjustableRangesAndOperators_AssertRanges(mwb, g3, 5, assert)
    End Sub

#Region "Constraint methods"

    ''' <summary>
    ''' A blank workbook starts with no constraints, so both helpers are told False.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_Constraints_BlankWB(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithoutAtRiskSettings.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformConstraintTests(p_TestHelper.Assert, mwb, False)
                ' Runs after PerformConstraintTests, which ends with RemoveAll. The EF helper
                ' therefore finds zero constraints, as its False argument expects.
                PerformEfficientFrontierConstraints_Test(p_TestHelper.Assert, mwb, False)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' The 6.0 model has constraints, so True is passed to PerformConstraintTests. The EF helper
    ''' still receives False because the first helper has cleared everything by then.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_Constraints_ModelCreatedWith60(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("AirlineRevenueManagementGA60.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformConstraintTests(p_TestHelper.Assert, mwb, True)
                PerformEfficientFrontierConstraints_Test(p_TestHelper.Assert, mwb, False)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Same arrangement for the 8.0 model: True for the first helper, False for the EF helper,
    ''' which runs after RemoveAll.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_Constraints_ModelCreatedWith80(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("RISKOptModelCreatedWith80.xlsx")
            With p_TestHelper.Assert
                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformConstraintTests(p_TestHelper.Assert, mwb, True)
                PerformEfficientFrontierConstraints_Test(p_TestHelper.Assert, mwb, False)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Performs whitebox tests on all constraint methods that work on the allowed constraint types. 
    ''' </summary>
    Private Shared Sub PerformConstraintTests(ByVal assert As IAssert, ByVal mwb As RiskOptimizerModelWorkbook, ByVal p_SomeConstraintsDefined As Boolean)
        ' New constraints are appended after any stored ones. oldCount is the index of the first
        ' new one, and the removal checks are computed from it.
        Dim oldCount As Integer = mwb.Constraints.Count
        If p_SomeConstraintsDefined Then
            assert.EqualBooleans(oldCount > 0, True, "There are supposed to be constraints.")
        Else
            assert.EqualIntegers(oldCount, 0, "There are supposed to be no constraints.")
        End If

        ' Worksheets.Add makes the new sheet active in Excel, so a1 is activated again. The
        ' constraint on a1!W102 is then expected without a sheet prefix in Formula(True) and with
        ' a1's name in Formula(False).
        Dim a1 As XL.Worksheet = CType(mwb.ExcelWorkbook.ActiveSheet, XL.Worksheet)
        Dim a2 As XL.Worksheet = CType(mwb.ExcelWorkbook.Worksheets.Add(), XL.Worksheet)
        a1.Activate()

        ' f1 to f3 are sheet-qualified comparison formulas. f4 and f5 are penalty formulas, used
        ' only for the soft constraints.
        Dim f1 As String = "=" & a2.Name & "!$A$1 < 0"
        Dim f2 As String = "=" & a2.Name & "!$A$2 < 0"
        Dim f3 As String = "=" & a2.Name & "!$A$3 < 0"
        Dim f4 As String = "=deviation*2"
        Dim f5 As String = "=deviation*3"

        Dim r1 As XL.Range = a2.Range("B1")
        Dim r2 As XL.Range = a2.Range("A1")
        Dim r3 As XL.Range = a1.Range("W102")

        Dim c As RiskOptimizerConstraints = mwb.Constraints

        'Adding in formula mode

        c.AddHardInFormulaMode( _
            RiskOptimizerConstraintEvaluationTime.EachSimulation, _
            f2, False, "d2", True)
        ' Item(Count - 1) is the constraint just appended, so the checks do not depend on how many
        ' were stored beforehand.
        Dim co As RiskOptimizerConstraint = c.Item(c.Count - 1)
        assert.EqualEnums(RiskOptimizerConstraintEvaluationTime.EachSimulation, co.EvaluationTime, GetType(RiskOptimizerConstraintEvaluationTime), "Hard formula constraint: check evaluation time")
        assert.EqualStrings("d2", co.Description, "Hard formula constraint: check description")
        assert.EqualStrings(f2, co.Formula(True), _
            "Hard formula constraint: check formula", False)
        assert.EqualEnums(RiskOptimizerConstraintType.Hard, co.ConstraintType, GetType(RiskOptimizerConstraintType),  _
            "Hard formula constraint: check constraint type")
        assert.EqualEnums(RiskOptimizerConstraintEntryMode.Formula, co.EntryMode, GetType(RiskOptimizerConstraintEntryMode), _
            "Hard formula constraint: check entry mode")
        assert.EqualStrings("", co.PenaltyFunctionFormula, _
            "Hard formula constraint: check penalty function formula", False)

        ' Soft formula-mode constraint with f1 as its formula and f4 as its penalty. A soft
        ' constraint keeps its penalty formula, while the hard ones report an empty string.
        c.AddSoftInFormulaMode(f1, f4, False, False, "d1")
        Dim co2 As RiskOptimizerConstraint = c.Item(c.Count - 1)
        assert.EqualEnums(RiskOptimizerConstraintEntryMode.Formula, co2.EntryMode, GetType(RiskOptimizerConstraintEntryMode), _
            "Soft formula constraint: check entry mode")
        assert.EqualEnums(RiskOptimizerConstraintType.Soft, co2.ConstraintType, GetType(RiskOptimizerConstraintType), _
            "Soft formula constraint: check constraint type")
        assert.EqualStrings("d1", co2.Description, _
            "Soft formula constraint: check description")
        assert.EqualStrings(f1, co2.Formula(True), _
            "Soft formula constraint: check formula")
        assert.EqualStrings(f4, co2.PenaltyFunctionFormula, _
            "Soft formula constraint: check penalty function formula", False)

        'Adding in simple mode
        c.AddHardInSimpleMode(RiskOptimizerConstraintEvaluationTime.EachIteration, 2.5, RiskOptimizerConstraintOperator.Less, r1, _
            RiskOptimizerStatistic.Percentile, 0.3, RiskOptimizerConstraintOperator.LessOrEqual, 3.5, _
            "d3")
        Dim co3 As RiskOptimizerConstraint = c.Item(c.Count - 1)
        assert.EqualEnums(RiskOptimizerConstraintEvaluationTime.EachIteration, co3.EvaluationTime, GetType(RiskOptimizerConstraintEvaluationTime), "Hard simple constraint: check evaluation time")
        assert.EqualEnums(RiskOptimizerConstraintEntryMode.Simple, co3.EntryMode, GetType(RiskOptimizerConstraintEntryMode), _
            "Hard simple constraint: check entry mode")
        assert.EqualEnums(RiskOptimizerConstraintType.Hard, co3.ConstraintType, GetType(RiskOptimizerConstraintType), _
            "Hard simple constraint: check type")
        assert.EqualStrings("d3", co3.Description, _
            "Hard simple constraint: check description")
        assert.EqualStrings("", co3.PenaltyFunctionFormula, _
            "Hard simple constraint: check penalty function formula", False)

        assert.EqualStrings("= 2.5 < RiskPercentile(" & a2.Name & "!B1, .3) <=  3.5", _
            co3.Formula(False), _
            "Hard simple constraint: Formula(False)")
        assert.EqualStrings("= 2.5 < RiskPercentile(" & a2.Name & "!B1, .3) <=  3.5", _
            co3.Formula(True), _
            "Hard simple constraint: Formula(True)")

        ' The soft simple constraint uses ranges on both sides: A1 on a2 on the left, W102 on a1
        ' on the right, RiskMean over B1 in the middle. Mean takes no parameter, so the 0 does not
        ' show up in the formula.
        c.AddSoftInSimpleMode(r2, RiskOptimizerConstraintOperator.Greater, r1, RiskOptimizerStatistic.Mean, 0, _
            RiskOptimizerConstraintOperator.GreaterOrEqual, r3, f5, False, "d4")
        Dim co4 As RiskOptimizerConstraint = c.Item(c.Count - 1)
        assert.EqualEnums(RiskOptimizerConstraintEntryMode.Simple, co4.EntryMode, GetType(RiskOptimizerConstraintEntryMode), _
            "Soft simple constraint: check entry mode.")
        assert.EqualEnums(RiskOptimizerConstraintType.Soft, co4.ConstraintType, GetType(RiskOptimizerConstraintType), _
            "Soft simple constraint: check type.")
        assert.EqualStrings("d4", co4.Description, _
            "Soft simple constraint: compare description")
        assert.EqualStrings(f5, co4.PenaltyFunctionFormula, _
            "Soft simple constraint: compare penalty function.", False)
        ' Formula(False) qualifies every reference with its sheet name. Formula(True) drops the
        ' prefix only for W102 on the active sheet a1, and FormulaLocal matches the qualified
        ' form.
        assert.EqualStrings("=" & a2.Name & "!A1 > RiskMean(" & a2.Name & "!B1) >= " & a1.Name & "!W102", _
            co4.Formula(False), "Soft simple constraint: Formula(False)")
        assert.EqualStrings("=" & a2.Name & "!A1 > RiskMean(" & a2.Name & "!B1) >= W102", _
            co4.Formula(True), "Soft simple constraint: Formula(True)")
        assert.EqualStrings("=" & a2.Name & "!A1 > RiskMean(" & a2.Name & "!B1) >= " & a1.Name & "!W102", _
            co4.FormulaLocal, "Soft simple constraint: FormulaLocal")

        'Removing constraint
        c.Remove(oldCount + 2)
        assert.EqualIntegers(oldCount + 3, c.Count, "Count after deleting 3rd of the new ones.")
        assert.EqualEnums(RiskOptimizerConstraintEvaluationTime.EachSimulation, c.Item(oldCount).EvaluationTime, GetType(RiskOptimizerConstraintEvaluationTime), "Hard formula constraint: check evaluation time")
        assert.EqualStrings("d2", c.Item(oldCount).Description, _
            "Hard formula constraint: check description")
        assert.EqualStrings(f2, c.Item(oldCount).Formula(True), _
            "Hard formula constraint: check formula", False)
        assert.EqualEnums(RiskOptimizerConstraintType.Hard, c.Item(oldCount).ConstraintType, GetType(RiskOptimizerConstraintType), _
            "Hard formula constraint: check constraint type")
        assert.EqualEnums(RiskOptimizerConstraintEntryMode.Formula, c.Item(oldCount).EntryMode, GetType(RiskOptimizerConstraintEntryMode), _
            "Hard formula constraint: check entry mode")
        assert.EqualStrings("", c.Item(oldCount).PenaltyFunctionFormula, _
            "Hard formula constraint: check penalty function formula", False)

        ' Removing the first new one (d2) shifts the rest down. The count drops to oldCount + 2,
        ' and the last item is still the soft simple constraint d4 with penalty f5.
        c.Remove(oldCount)
        assert.EqualIntegers(oldCount + 2, c.Count, "Count after deleting 1st of the new ones.")
        Dim co5 As RiskOptimizerConstraint = c.Item(c.Count - 1)
        assert.EqualEnums(RiskOptimizerConstraintEntryMode.Simple, co5.EntryMode, GetType(RiskOptimizerConstraintEntryMode), _
            "Soft simple constraint: check entry mode.")
        assert.EqualEnums(RiskOptimizerConstraintType.Soft, co5.ConstraintType, GetType(RiskOptimizerConstraintType), _
            "Soft simple constraint: check type.")
        assert.EqualStrings("d4", co5.Description, _
            "Soft simple constraint: compare description")
        assert.EqualStrings(f5, co5.PenaltyFunctionFormula, _
            "Soft simple constraint: compare penalty function.", False)

        ' RemoveAll also clears constraints that were stored in the file. The count must be 0,
        ' which the EF helper relies on.
        c.RemoveAll()
        assert.EqualIntegers(0, c.Count, "Count after RemoveAll.")
    End Sub


    ''' <summary>
    ''' Adds one ordinary constraint and one efficient-frontier constraint of each kind (min/max
    ''' range, listed values, Excel range). It then removes the ordinary one and checks that the EF
    ''' data survives the shift in indices. The hard-coded indices 0 to 3 assume the collection
    ''' starts empty.
    ''' </summary>
    Private Shared Sub PerformEfficientFrontierConstraints_Test(ByVal assert As IAssert, _
        ByVal mwb As RiskOptimizerModelWorkbook, ByVal p_SomeConstraintsDefined As Boolean)
        ' Create worksheets first.
        Dim td As XL.Worksheet = CType(mwb.ExcelWorkbook.Worksheets.Add(), XL.Worksheet)
        Dim r0 As XL.Range = td.Range("B1")
        Dim r1 As XL.Range = td.Range("A1")
        Dim r2 As XL.Range = td.Range("C1")
        Dim r3 As XL.Range = td.Range("D3:D4")

        With mwb.Constraints
            If p_SomeConstraintsDefined = False Then
                assert.EqualIntegers(0, .Count, "Assert.EqualLongs 0, .Count")
            Else
                assert.IsTrue(.Count > 0, "Assert.IsTrue .Count>0")
            End If

            ' An ordinary hard simple-mode constraint goes to index 0, and UseForEfficientFrontier
            ' must be False for it.
            .AddHardInSimpleMode(RiskOptimizerConstraintEvaluationTime.EachIteration, 2.5, _
                RiskOptimizerConstraintOperator.Less, r0, _
                RiskOptimizerStatistic.Percentile, 0.3, _
                RiskOptimizerConstraintOperator.LessOrEqual, 3.5, _
                "d3")
            assert.IsFalse(.Item(0).UseForEfficientFrontier, _
                "Assert.IsFalse .Item(1).UseForEfficientFrontier")
            ' The EF constraint goes from 10 to 20.5 in 13 steps between the bounds. It is created
            ' as a hard constraint, and the final True goes with PrecisionIsAutomatic reading
            ' True.
            .AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(r1, _
                RiskOptimizerStatistic.Percentile, 0.55, RiskOptimizerConstraintOperator.GreaterOrEqual, _
                10, 20.5, 13, "ef min max constraint", True)
            assert.IsTrue(.Item(1).UseForEfficientFrontier, _
                "Assert.IsFalse .Item(2).UseForEfficientFrontier")
            assert.IsTrue(.Item(1).ConstraintType = RiskOptimizerConstraintType.Hard, _
                "Assert.IsTrue .Item(1).ConstraintType = RiskOptimizerConstraintType.Hard")
            assert.EquivalentExcelRanges(r1, .Item(1).SimpleEntry_ConstrainedRange, _
                "Assert.EquivalentExcelRanges r1, .Item(1).SimpleEntry_ConstrainedRange")
            assert.EqualEnums(RiskOptimizerConstraintOperator.GreaterOrEqual, .Item(1).SimpleEntry_RightOperator, GetType(RiskOptimizerConstraintOperator), _
                "Assert.EqualEnums RiskOptimizerConstraintOperator.GreaterOrEqual, .Item(1).SimpleEntry_RightOperator")
            assert.EqualDoubles(10, .Item(1).EF_MinimumConstrainingValue, _
                "Assert.EqualDoubles 10, .Item(1).EF_MinimumConstrainingValue")
            assert.EqualDoubles(20.5, .Item(1).EF_MaximumConstrainingValue, _
                "Assert.EqualDoubles 20.5, .Item(1).EF_MaximumConstrainingValue")
            assert.EqualIntegers(13, .Item(1).EF_NumberOfConstrainingValuesBetweenMinAndMax, _
                "Assert.EqualLongs 13, .Item(1).EF_NumberOfConstrainingValuesBetweenMinAndMax")
            assert.EqualStrings("ef min max constraint", .Item(1).Description, _
                "Assert.EqualStrings ef min max constraint, .Item(1).Description")
            assert.IsTrue(.Item(1).PrecisionIsAutomatic, _
                "Assert.IsTrue .Item(1).PrecisionIsAutomatic")

            ' Dim listValues(32) declares 33 elements in VB, indices 0 to 32. (i + 1) / 2 is
            ' floating-point division, giving 0.5, 1.0, 1.5 and so on up to 16.5.
            Dim listValues(32) As Double
            For i As Integer = 0 To 32
                listValues(i) = (i + 1) / 2
            Next

            ' Listed-values EF constraint on C1 with StdDeviation and LessOrEqual. The list is
            ' read back as 33 values and compared element by element with (i + 1) / 2.
            .AddForEfficientFrontier_ConstrainingValuesListed(r2, _
                RiskOptimizerStatistic.StdDeviation, 0, RiskOptimizerConstraintOperator.LessOrEqual, _
                listValues, "", True)
            assert.IsTrue(.Item(2).UseForEfficientFrontier, _
                "Assert.IsFalse .Item(2).UseForEfficientFrontier")
            assert.IsTrue(.Item(2).ConstraintType = RiskOptimizerConstraintType.Hard, _
                "Assert.IsTrue .Item(3).ConstraintType = RiskOptimizerConstraintType.Hard")
            assert.EquivalentExcelRanges(r2, .Item(2).SimpleEntry_ConstrainedRange, _
                "Assert.EquivalentExcelRanges r2, .Item(3).SimpleEntry_ConstrainedRange")
            assert.EqualEnums(RiskOptimizerConstraintOperator.LessOrEqual, .Item(2).SimpleEntry_RightOperator, GetType(RiskOptimizerConstraintOperator), _
                "Assert.EqualLongs RiskOptimizerConstraintOperator.LessOrEqual, .Item(2).SimpleEntry_RightOperator")
            assert.IsTrue(.Item(2).PrecisionIsAutomatic, _
                "Assert.IsTrue .Item(3).PrecisionIsAutomatic")
            assert.EqualIntegers(33, .Item(2).EF_ListOfConstrainingValues.Count, _
                "Assert.EqualLongs 33, .Item(2).EF_ListOfConstrainingValues.Length")
            Dim a3 As Double() = .Item(2).EF_ListOfConstrainingValues.ToArray()
            For i As Integer = 0 To a3.Length - 1
                assert.EqualDoubles((i + 1) / 2, a3(i), _
                    "Assert.EqualDoubles (i+1)/2#, listValues.ElementAt(i) for i = " & i)
            Next
            ' Range-sourced EF constraint on the same cell C1, with the values coming from D3:D4.
            ' The range is read back through EF_ExcelRangeWithConstrainingValues.
            .AddForEfficientFrontier_ConstrainingValuesInExcelRange(r2, _
                RiskOptimizerStatistic.StdDeviation, 0, RiskOptimizerConstraintOperator.LessOrEqual, _
                r3, "", True)
            assert.IsTrue(.Item(3).UseForEfficientFrontier, _
                "Assert.IsFalse .Item(3).UseForEfficientFrontier")
            assert.IsTrue(.Item(3).ConstraintType = RiskOptimizerConstraintType.Hard, _
                "Assert.IsTrue .Item(3).ConstraintType = RiskOptimizerConstraintType.Hard")
            assert.EquivalentExcelRanges(r2, .Item(3).SimpleEntry_ConstrainedRange, _
                "Assert.EquivalentExcelRanges r2, .Item(3).SimpleEntry_ConstrainedRange")
            assert.EquivalentExcelRanges(r3, .Item(3).EF_ExcelRangeWithConstrainingValues, _
                "Assert.EquivalentExcelRanges r3, .Item(3).EF_ExcelRangeWithConstrainingValues")
            assert.EqualEnums(RiskOptimizerConstraintOperator.LessOrEqual, .Item(3).SimpleEntry_RightOperator, GetType(RiskOptimizerConstraintOperator), _
                "Assert.EqualLongs RiskOptimizerConstraintOperator.LessOrEqual, .Item(3).SimpleEntry_RightOperator")
            assert.IsTrue(.Item(3).PrecisionIsAutomatic, _
                "Assert.IsTrue .Item(3).PrecisionIsAutomatic")

            ' Removing the ordinary constraint at index 0 shifts the three EF constraints to
            ' indices 0 to 2, and each must still report UseForEfficientFrontier True.
            .Remove(0)

            assert.EqualIntegers(3, .Count, "Assert.EqualLongs 3, .Count")

            For i As Integer = 0 To 2
                assert.IsTrue(.Item(i).UseForEfficientFrontier, _
                "Assert.IsFalse .Item(i).UseForEfficientFrontier, for i = " & i)
            Next
            ' After the shift, the listed-values constraint is at index 1. Its 33 values must
            ' match 0.5 through 16.5 exactly as before the removal.
            Dim a2 As Double() = .Item(1).EF_ListOfConstrainingValues.ToArray()
            assert.EqualIntegers(33, a2.Count, "*Assert.EqualLongs 33, listValues.Count")
            For i As Integer = 0 To a2.Length - 1
                assert.EqualDoubles((i + 1) / 2, a2(i), _
                "*Assert.EqualDoubles (i+1)/2#, listValues(i) for i = " & i)
            Next

            ' Clears all constraints, leaving the workbook with none before it is closed without
            ' saving.
            .RemoveAll()
            assert.EqualIntegers(0, .Count, "Assert.EqualLongs 0, .Count")
        End With
    End Sub

#End Region

#Region " Adjustable Cells colors tests "

    ''' <summary>
    ''' The color-cells preference is global, not per workbook. Its value is read before the Try so
    ''' the Finally can put it back even if the test fails.
    ''' </summary>
    Public Shared Sub Test_RiskOptModelWorkbook_AdjustableCells_Coloring(ByVal p_TestHelper As ITestHelper)
        Dim wb As XL.Workbook = Nothing
        Dim colorCellsPreferences As Boolean = XDK.Risk.Preferences.ColorCellsPreferences.Enabled
        Try
            wb = p_TestHelper.OpenTestFile("BlankWBWithSimSettings.xls")
            With p_TestHelper.Assert
                ' The preference is enabled and ApplyChanges is called before the model is built,
                ' so the conditional format is added when the range is created.
                XDK.Risk.Preferences.ColorCellsPreferences.Enabled = True
                XDK.Risk.Preferences.ColorCellsPreferences.ApplyChanges()

                Dim mwb As RiskOptimizerModelWorkbook = XDK.Risk.Optimization.ModelWorkbook(wb)
                PerformAdjustableCellsColoringTests(p_TestHelper.Assert, mwb, True)
            End With
        Finally
            ' Restore preferences.
            XDK.Risk.Preferences.ColorCellsPreferences.Enabled = colorCellsPreferences
            XDK.Risk.Preferences.ColorCellsPreferences.ApplyChanges()
            If wb IsNot Nothing Then wb.Close(False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one recipe group to a workbook without groups and a range covering A2:C15. It then
    ''' looks for the conditional format that the coloring preference attaches, and clears the
    ''' groups afterwards.
    ''' </summary>
    Private Shared Sub PerformAdjustableCellsColoringTests( _
                         ByVal assert As IAssert, _
                         ByVal mwb As RiskOptimizerModelWorkbook, _
                         ByVal value As Boolean)
        Dim ws As XL.Worksheet = CType(mwb.ExcelWorkbook.ActiveSheet, XL.Worksheet)
        ' The address is parsed as US-English text, so "A2:C15" resolves the same way under any
        ' regional setting.
        Dim r As XL.Range = XLUtil.XLRange.FromUSEnglishString("A2:C15", ws)
        mwb.AdjustableCellGroups.AddWithRecipeSolvingMethod(True)
        ' The count must be exactly 1, which assumes the test workbook holds no adjustable cell
        ' groups before this call.
        assert.EqualIntegers(1, mwb.AdjustableCellGroups.Count, "Adjustable cell group created")
        Dim ar As RiskOptimizerAdjustableCellRanges = mwb.AdjustableCellGroups(0).AdjustableCellRanges
        ' Adds A2:C15 as a recipe range with bounds 0 and 15. Adding the range is the step that
        ' should create the coloring format.
        ar.AddForRecipeSolvingMethod(r, 0, 15, True, True, True)
        Dim found As Boolean = False
        ' Items in FormatConditions may be other format types, so TryCast skips anything that is
        ' not a FormatCondition. The loop exits on the first one whose Formula1 equals
        ' "=RiskColorCellsOptimization".
        For Each item As Object In r.FormatConditions
            Dim fc As XL.FormatCondition = TryCast(item, XL.FormatCondition)
            If fc IsNot Nothing Then
                found = found Or fc.Formula1.CompareTo("=RiskColorCellsOptimization") = 0
                If found Then Exit For
            End If
        Next
        assert.EqualBooleans(True, found, "Check the conditional format existence.")
        ' RemoveAll drops the group added for this test before the workbook is closed.
        mwb.AdjustableCellGroups.RemoveAll()
    End Sub

#End Region

End Class
