' Each test opens the budget allocation test file, confirms it carries an Evolver model, then
' works on one group of its optimization settings: runtime, efficient frontier runtime, engine,
' macros or view. Every test keeps the same order, first asserting the defaults stored in the file
' and then assigning new values and reading each one back. The Finally block closes the workbook
' without saving, so the values written here are not kept in the file whose defaults the other
' tests check, and then calls GCUtil.CollectAndRunFinalizers.
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop

Imports Galvator.Evolver.XDK
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Public Class Test_Evolver_ModelSettings
    Inherits TestSet

    ''' <summary>
    ''' General runtime settings. Trial count and time stopping are off and progress stopping is on
    ''' in the file, so the second half flips each of those flags, which shows that a read returns
    ''' what was written and not a fixed default.
    ''' </summary>
    Public Shared Sub Test_ModelWorkbook_RuntimeSettings(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try
            Dim assert As IAssert = p_TestHelper.Assert

            ' wb is assigned only once OpenTestFile returns, so the Finally skips Close when the
            ' open itself threw.
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsx")

            ' Only this check uses wb; the model object comes from ModelWorkbook called with
            ' Nothing.
            assert.IsTrue(XDK.Evolver.WorkbookHasModel(wb), "Opened test file has a defined Evolver model")

            'Get the Evolver model workbook associated with the workbook
            Dim wbModel As OptModelWorkbook = XDK.Evolver.ModelWorkbook(Nothing, False)

            '================ Model Rumtime Settings (default) ======================================================
            Dim optRuntime As OptRuntimeSettings = wbModel.OptimizationSettings.Runtime

            'Check the default runtime settings
            assert.EqualBooleans(False, optRuntime.TrialCountStoppingCondition, "Check trial count stopping condition set to False")
            ' Defaults: 1000 trials, 5 minutes, and a progress limit of 0.01 in percent form over
            ' 20000 trials; the formula and stop on errors are unset.
            assert.EqualDoubles(1000, optRuntime.TrialCount, "Check trial count number set to 1000", 0)
            assert.EqualBooleans(False, optRuntime.TimeSpanStoppingCondition, "Check time stopping condition set to False")
            assert.EqualDoubles(5, optRuntime.TimeSpan, "Check time span set to 5", 0)
            assert.EqualEnums(OptTimeSpanUnit.TimeSpanMinutes, optRuntime.TimeSpanUnit, GetType(OptTimeSpanUnit), "Check time span unit set to Minutes")
            assert.EqualBooleans(True, optRuntime.ProgressStoppingCondition, "Check progress stopping condition set to True")
            assert.EqualBooleans(True, optRuntime.ProgressMaxChangeIsPercent, "Check progress max change is set to True, check it as a percentage value")
            assert.EqualDoubles(0.01, optRuntime.ProgressMaxChange, "Check max chage value set to 0.01", 0)
            assert.EqualDoubles(20000, optRuntime.ProgressTrialCount, "Check progress trial count set to 20000", 0)
            assert.EqualBooleans(False, optRuntime.FormulaStoppingCondition, "Check formula stopping condition set to False")
            assert.EqualStrings(vbNullString, optRuntime.Formula, "Check Formula set to vbNullString", True)
            assert.EqualBooleans(False, optRuntime.StopOnErrors, "Check stop on errors property set to False")

            '================ Change Model Runtime Settings ======================================================
            With wbModel.OptimizationSettings.Runtime
                ' The With block evaluates OptimizationSettings.Runtime once, so every assignment
                ' and read-back below goes through that one object rather than optRuntime. Each
                ' value differs from its default, for example TrialCount 1000 to 5000 and the unit
                ' minutes to hours, so a setter that did nothing would fail its check.
                .TrialCountStoppingCondition = True
                .TrialCount = 5000
                .TimeSpanStoppingCondition = True
                .TimeSpan = 15
                .TimeSpanUnit = OptTimeSpanUnit.TimeSpanHours
                .ProgressStoppingCondition = False
                .ProgressMaxChangeIsPercent = False
                ' Read back as 5 unchanged after the percent flag turns off, so the test expects
                ' no conversion between percent and plain forms.
                .ProgressMaxChange = 5
                .ProgressTrialCount = 5000
                .FormulaStoppingCondition = True
                ' Assigned without a leading equals sign, while the read-back check below expects
                ' "=0=-2", so the setting must store the formula with that sign prefixed.
                .Formula = "0=-2"
                .StopOnErrors = True

                ' Checked only after all twelve assignments, so a setter that reset a neighbouring
                ' property would fail here as well.
                assert.EqualBooleans(True, .TrialCountStoppingCondition, "Check trial count stopping condition set to True")
                assert.EqualDoubles(5000, .TrialCount, "Check trial count number set to 5000", 0)
                assert.EqualBooleans(True, .TimeSpanStoppingCondition, "Check time stopping condition set to True")
                assert.EqualDoubles(15, .TimeSpan, "Check time span set to 15", 0)
                assert.EqualEnums(OptTimeSpanUnit.TimeSpanHours, .TimeSpanUnit, GetType(OptTimeSpanUnit), "Check time span unit set to Hours")
                assert.EqualBooleans(False, .ProgressStoppingCondition, "Check progress stopping condition set to False")
                assert.EqualBooleans(False, .ProgressMaxChangeIsPercent, "Check progress max change is set to False, check it as a regular value")
                assert.EqualDoubles(5, .ProgressMaxChange, "Check max chage value set to 5", 0)
                assert.EqualDoubles(5000, .ProgressTrialCount, "Check progress trial count set to 5000", 0)
                assert.EqualBooleans(True, .FormulaStoppingCondition, "Check formula stopping condition set to True")
                assert.EqualStrings("=0=-2", .Formula, "Check Formula set to 0=-2", True)
                assert.EqualBooleans(True, .StopOnErrors, "Check stop on errors property set to True")
            End With

        Finally
            If wb IsNot Nothing Then wb.Close(False)
            ' Called in every path of this test, after the workbook has been closed.
            GCUtil.CollectAndRunFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the efficient frontier runtime, whose defaults differ from the general
    ''' runtime: 10000 trials per constraining value, 15 minutes, and progress over 10000 trials
    ''' with a 0.01 limit in percent form.
    ''' </summary>
    Public Shared Sub Test_ModelWorkbook_EFRuntimeSettings(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try
            Dim assert As IAssert = p_TestHelper.Assert

            ' If OpenTestFile throws, wb stays Nothing and the Finally does not try to close it.
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsx")

            assert.IsTrue(XDK.Evolver.WorkbookHasModel(wb), "Opened test file has a defined Evolver model")

            'Get the Evolver model workbook associated with the workbook
            Dim wbModel As OptModelWorkbook = XDK.Evolver.ModelWorkbook(Nothing, False)

            '================ Model EF Rumtime Settings (default) =================================================
            Dim optEfRuntime As OptEFRuntimeSettings = wbModel.OptimizationSettings.EfficientFrontierRuntime

            'Check the default ef runtime settings
            assert.EqualBooleans(False, optEfRuntime.EFTrialCountStoppingConditionEnabled, "Check trial count stopping condition set to False")
            assert.EqualDoubles(10000, optEfRuntime.EFTrialCountPerConstrainingValue, "Check trial count number set to 10000", 0)
            assert.EqualBooleans(False, optEfRuntime.EFTimeSpanStoppingConditionEnabled, "Check time stopping condition set to False")
            ' There is no formula or stop-on-errors setting in this group, unlike the general
            ' runtime.
            assert.EqualDoubles(15, optEfRuntime.EFTimeSpan, "Check time span set to 15", 0)
            assert.EqualEnums(OptTimeSpanUnit.TimeSpanMinutes, optEfRuntime.EFTimeSpanUnit, GetType(OptTimeSpanUnit), "Check time span unit set to Minutes")
            assert.EqualBooleans(True, optEfRuntime.EFProgressStoppingConditionEnabled, "Check progress stopping condition set to True")
            assert.EqualBooleans(True, optEfRuntime.EFProgressMaxChangeIsPercent, "Check progress max change is set to True, check it as a percentage value")
            assert.EqualDoubles(0.01, optEfRuntime.EFProgressMaxChange, "Check max chage value set to 0.01", 0)
            assert.EqualDoubles(10000, optEfRuntime.EFProgressTrialCount, "Check progress trial count set to 10000", 0)

            '================ Change Model Runtime Settings ======================================================
            With wbModel.OptimizationSettings.EfficientFrontierRuntime
                ' Flags move opposite to their defaults: trial count and time limits turn on,
                ' progress stopping and the percent form turn off.
                .EFTrialCountStoppingConditionEnabled = True
                .EFTrialCountPerConstrainingValue = 5000
                .EFTimeSpanStoppingConditionEnabled = True
                ' 15 equals the default read above, so for the time limit only the unit moves,
                ' from minutes to hours.
                .EFTimeSpan = 15
                .EFTimeSpanUnit = OptTimeSpanUnit.TimeSpanHours
                .EFProgressStoppingConditionEnabled = False
                .EFProgressMaxChangeIsPercent = False
                .EFProgressMaxChange = 5
                .EFProgressTrialCount = 5000

                ' Read through the object the With statement evaluated once, the same one the
                ' assignments above wrote to.
                assert.EqualBooleans(True, .EFTrialCountStoppingConditionEnabled, "Check trial count stopping condition set to True")
                assert.EqualDoubles(5000, .EFTrialCountPerConstrainingValue, "Check trial count number set to 5000", 0)
                assert.EqualBooleans(True, .EFTimeSpanStoppingConditionEnabled, "Check time stopping condition set to True")
                assert.EqualDoubles(15, .EFTimeSpan, "Check time span set to 15", 0)
                assert.EqualEnums(OptTimeSpanUnit.TimeSpanHours, .EFTimeSpanUnit, GetType(OptTimeSpanUnit), "Check time span unit set Hours")
                assert.EqualBooleans(False, .EFProgressStoppingConditionEnabled, "Check progress stopping condition set to False")
                assert.EqualBooleans(False, .EFProgressMaxChangeIsPercent, "Check progress max change is set to False, check it as a regular value")
                assert.EqualDoubles(5, .EFProgressMaxChange, "Check max chage value set to 5", 0)
                assert.EqualDoubles(5000, .EFProgressTrialCount, "Check progress trial count set to 5000", 0)
            End With

        Finally
            If wb IsNot Nothing Then wb.Close(False)
            ' Runs after the close on both the passing and the failing path.
            GCUtil.CollectAndRunFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Engine settings: the file starts with the automatic engine and GA values of 0.5 crossover,
    ''' 0.1 mutation and a population of 50.
    ''' </summary>
    Public Shared Sub Test_ModelWorkbook_EngineSettings(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try
            Dim assert As IAssert = p_TestHelper.Assert

            ' wb is set only once the open succeeds, so Close in the Finally is skipped if it
            ' failed.
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsx")

            assert.IsTrue(XDK.Evolver.WorkbookHasModel(wb), "Opened test file has a defined Evolver model")

            'Get the Evolver model workbook associated with the workbook
            Dim wbModel As OptModelWorkbook = XDK.Evolver.ModelWorkbook(Nothing, False)

            '================ Model Engine Settings (default) =====================================================
            Dim optEngine As OptEngineSettings = wbModel.OptimizationSettings.Engine

            'Check the default engine settings
            assert.EqualEnums(XDK.OptEngine.Automatic, optEngine.OptimizationEngine, GetType(XDK.OptEngine), "Check the defined optimization engine set to Automatic")
            assert.EqualDoubles(0.5, optEngine.GACrossoverRate, "Check the crossover rate set to 0.5", 0)
            assert.EqualDoubles(0.1, optEngine.GAMutationRate, "Check the mutation rate set to 0.1", 0)
            assert.EqualDoubles(50, optEngine.GAPopulationSize, "Check the population size set to 50", 0)

            '================ Change Engine Settings ==============================================================
            With wbModel.OptimizationSettings.Engine
                ' The engine is switched to Gradient first and the GA values are written
                ' afterwards, so the checks require crossover, mutation and population to be
                ' stored and returned even while a non-GA engine is selected.
                .OptimizationEngine = XDK.OptEngine.Gradient
                .GACrossoverRate = 0.15
                .GAMutationRate = 0.35
                .GAPopulationSize = 100

                ' Every value here differs from its default above, so each read-back shows a
                ' change, for example population 50 to 100.
                assert.EqualEnums(XDK.OptEngine.Gradient, .OptimizationEngine, GetType(XDK.OptEngine), "Check the defined optimization engine set to GeneticAlgorithm")
                assert.EqualDoubles(0.15, .GACrossoverRate, "Check the crossover rate set to 0.15", 0)
                assert.EqualDoubles(0.35, .GAMutationRate, "Check the mutation rate set to 0.35", 0)
                assert.EqualDoubles(100, .GAPopulationSize, "Check the population size set to 100", 0)
            End With

        Finally
            If wb IsNot Nothing Then wb.Close(False)
            ' Runs whether the test passed or threw, after the workbook has been closed.
            GCUtil.CollectAndRunFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Macro settings come as five pairs of an enabled flag and a macro name: start, before
    ''' recalculation, after recalculation, after storing output, and finish.
    ''' </summary>
    Public Shared Sub Test_ModelWorkbook_MacroSettings(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try
            Dim assert As IAssert = p_TestHelper.Assert

            ' A failed open leaves wb as Nothing, which the Finally checks before closing.
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsx")

            assert.IsTrue(XDK.Evolver.WorkbookHasModel(wb), "Opened test file has a defined Evolver model")

            'Get the Evolver model workbook associated with the workbook
            Dim wbModel As OptModelWorkbook = XDK.Evolver.ModelWorkbook(Nothing, False)

            '================ Model Macro Settings (default) ======================================================
            Dim optMacro As OptMacroSettings = wbModel.OptimizationSettings.Macro

            'Check the default macro settings
            assert.EqualBooleans(False, optMacro.StartMacroEnabled, "Check start macro enabled set to False")
            ' An unset macro name is expected as vbNullString, the same value the runtime Formula
            ' default is checked against.
            assert.EqualStrings(vbNullString, optMacro.StartMacro, "Check start macro set to vbNullString", True)

            assert.EqualBooleans(False, optMacro.BeforeRecalculationMacroEnabled, "Check before recalculation macro enabled set to False")
            assert.EqualStrings(vbNullString, optMacro.BeforeRecalculationMacro, "Check before recalculation macro set to vbNullString", True)

            assert.EqualBooleans(False, optMacro.AfterRecalculationMacroEnabled, "Check after recalculation macro enabled set to False")
            assert.EqualStrings(vbNullString, optMacro.AfterRecalculationMacro, "Check after recalculation macro set to vbNullString", True)

            assert.EqualBooleans(False, optMacro.AfterStorageMacroEnabled, "Check after storing output macro enabled set to False")
            assert.EqualStrings(vbNullString, optMacro.AfterStorageMacro, "Check after storing output macro set to vbNullString", True)

            assert.EqualBooleans(False, optMacro.FinishMacroEnabled, "Check finish macro enabled set to False")
            assert.EqualStrings(vbNullString, optMacro.FinishMacro, "Check finish macro set to vbNullString", True)

            '================ Change Macro Settings ===============================================================
            With wbModel.OptimizationSettings.Macro
                ' Each pair turns its flag from False to True and gives its name a value distinct
                ' from the other four, so a mix-up between two hooks would show in the checks
                ' below.
                .StartMacroEnabled = True
                .StartMacro = "Dummy_StartMacro"
                .BeforeRecalculationMacroEnabled = True
                .BeforeRecalculationMacro = "Dummy_BeforeRecalculationMacro"
                .AfterRecalculationMacroEnabled = True
                .AfterRecalculationMacro = "Dummy_AfterRecalculationMacro"
                .AfterStorageMacroEnabled = True
                .AfterStorageMacro = "Dummy_AfterStorageMacro"
                .FinishMacroEnabled = True
                .FinishMacro = "Dummy_FinishMacro"

                ' Checks are grouped by pair, and each message names its hook, so a failure shows
                ' which flag or name did not round-trip.
                assert.EqualBooleans(True, .StartMacroEnabled, "Check start macro enabled set to True")
                assert.EqualStrings("Dummy_StartMacro", .StartMacro, "Check start macro set to Dummy_StartMacro", True)

                assert.EqualBooleans(True, .BeforeRecalculationMacroEnabled, "Check before recalculation macro enabled set to True")
                assert.EqualStrings("Dummy_BeforeRecalculationMacro", .BeforeRecalculationMacro, "Check before recalculation macro set to Dummy_BeforeRecalculationMacro", True)

                assert.EqualBooleans(True, .AfterRecalculationMacroEnabled, "Check after recalculation macro enabled set to True")
                assert.EqualStrings("Dummy_AfterRecalculationMacro", .AfterRecalculationMacro, "Check after recalculation macro set to Dummy_AfterRecalculation", True)

                assert.EqualBooleans(True, .AfterStorageMacroEnabled, "Check after storing output macro enabled set to True")
                assert.EqualStrings("Dummy_AfterStorageMacro", .AfterStorageMacro, "Check after storing output macro set to Dummy_AfterStorageMacro", True)

                assert.EqualBooleans(True, .FinishMacroEnabled, "Check finish macro enabled set to True")
                assert.EqualStrings("Dummy_FinishMacro", .FinishMacro, "Check finish macro set to Dummy_FinishMacro", True)
            End With

        Finally
            If wb IsNot Nothing Then wb.Close(False)
            ' Runs on every path of the test, after the unsaved close.
            GCUtil.CollectAndRunFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' View settings: MinimizeExcelAtStart starts False and ShowExcelRecalculations starts at
    ''' ShowRecalcMoveTo, which the assertion message reads as showing each best trial.
    ''' </summary>
    Public Shared Sub Test_ModelWorkbook_ViewSettings(ByVal p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing

        Try
            Dim assert As IAssert = p_TestHelper.Assert

            ' If this open throws, wb is still Nothing and the Finally leaves it alone.
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsx")

            assert.IsTrue(XDK.Evolver.WorkbookHasModel(wb), "Opened test file has a defined Evolver model")

            'Get the Evolver model workbook associated with the workbook
            Dim wbModel As OptModelWorkbook = XDK.Evolver.ModelWorkbook(Nothing, False)

            '================ Model View Settings (default) =======================================================
            Dim optView As OptViewSettings = wbModel.OptimizationSettings.ViewSettings

            'Check the default view settings
            assert.EqualBooleans(False, optView.MinimizeExcelAtStart, "Check minimize Excel at start is set to False")
            assert.EqualEnums(OptShowExcelRecalculations.ShowRecalcMoveTo, optView.ShowExcelRecalculations, GetType(OptShowExcelRecalculations), "Check show Excel recalculations each Best trial")

            '================ Change View Settings =================================================================
            With wbModel.OptimizationSettings.ViewSettings
                ' Both values move away from their defaults: the minimize flag from False to True,
                ' and the recalculation display to ShowRecalcOn, a different enum member.
                .MinimizeExcelAtStart = True
                .ShowExcelRecalculations = OptShowExcelRecalculations.ShowRecalcOn

                ' Both reads come after both assignments, so neither write may disturb the other.
                assert.EqualBooleans(True, .MinimizeExcelAtStart, "Check minimize Excel at start is set to True")
                assert.EqualEnums(OptShowExcelRecalculations.ShowRecalcOn, .ShowExcelRecalculations, GetType(OptShowExcelRecalculations), "Check show Excel recalculations every recalculation, (ShowRecalcOn)")
            End With

        Finally
            If wb IsNot Nothing Then wb.Close(False)
            ' Called after the close whether or not an assertion above failed.
            GCUtil.CollectAndRunFinalizers()
        End Try
    End Sub
End Class
