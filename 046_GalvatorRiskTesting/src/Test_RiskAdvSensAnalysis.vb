' Exercises the advanced sensitivity analysis object of the Galvator Risk XDK through Excel
' interop, using a model workbook opened by the test helper. Each test opens the same model file,
' builds an analysis with NewAdvSensitivityAnalysis and sets its report options and inputs. The
' tests then round-trip those settings through the workbook, run the analysis, or check that an
' out-of-range enum value raises ArgumentOutOfRangeException through TestSet.TestException. Every
' test closes its model workbook unsaved in a Finally block. The run test also snapshots the open
' workbooks first, so it can close any workbook the run creates.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports PX = Galvator.Risk.XDK
Imports System.Diagnostics.CodeAnalysis

'---------------------------------------------------------------------------------------------------------------------
''' <summary>
''' Class for Test_RiskAdvSensAnalysis TestSet
''' </summary>
Public Class Test_RiskAdvSensAnalysis
	Inherits TestSet

	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	'/////////////////////////////////////////////        TESTS       ////////////////////////////////////////////////////
	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////

	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	''' <summary>
	''' Test basic Read and Write of Advanced Sensitivity Analysis settings
	''' </summary>
	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	Public Shared Sub Test_RiskAdvSensAnalysis_ReadAndWriteSettingsTest(ByVal p_TestHelper As ITestHelper)

		' Declared outside the Try and set to Nothing so the Finally can tell whether OpenTestFile
		' succeeded before it tries to close the book.
		Dim testBook As Microsoft.Office.Interop.Excel.Workbook = Nothing

		Try
			testBook = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
			' All cells referenced below (A5, A6, C1 to C3, E1:E5) come from whichever sheet is
			' active when the model opens, so that sheet must hold the model.
			Dim testSheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(testBook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

			Dim asrt As IAssert = p_TestHelper.Assert


			' Passing Nothing to NewAdvSensitivityAnalysis gives the object being configured here,
			' while passing testBook later builds the one that is read back.
			Dim advSensAnalysis As PX.RiskAdvSensAnalysis

			' create and configure a advanced sensitivity analysis set of options, then write
			' these options properties into a workbook. We'll then retrieve that workbook and
			' confirm the values retrieved match those written in.

			advSensAnalysis = PX.Risk.Simulation.NewAdvSensitivityAnalysis(Nothing)

			' Report flags mix True and False, so the read-back can tell a property that was
			' really written from one that fell back to a single default value.
			advSensAnalysis.AnalyzeSimtableFunctions = False

			' set the reporting options
			advSensAnalysis.IncludeBoxWhiskerPlot = True
			advSensAnalysis.IncludeInputGraphs = True
			advSensAnalysis.IncludePercentChangeGraph = False
			advSensAnalysis.IncludePercentilesGraph = True
			advSensAnalysis.IncludeQuickReport = False
			advSensAnalysis.IncludeSummaryReport = True
			advSensAnalysis.IncludeTornadoDiagram = False
			advSensAnalysis.OutputCell = testSheet.Range("A6")
			advSensAnalysis.OutputStatistic = PX.RiskStatisticType.Percentile
			' Used together with OutputStatistic = Percentile; the read-back compares 0.95 with a
			' tolerance of 0, so it must survive the workbook exactly.
			advSensAnalysis.OutputPercentile = 0.95
			advSensAnalysis.ReportPlacement = PX.RiskExcelReportPlacement.CurrentSheet

			' Add an Input for a Base value
			Dim aInput1 As PX.RiskAdvSensInput = advSensAnalysis.Inputs.Add(PX.RiskAdvSensInputType.CellBasedInput, testSheet.Range("C1"), "Foo", 1)
			' The read-back expects "Foo" (the third Add argument) as the reference's alternative
			' name and 1 (the fourth) as its function position, with one input reference.
			aInput1.FixDistributionsWhenNotStepping = True
			aInput1.BaseValue = 22
			aInput1.VariationMethod = PX.RiskAdvSensVariationMethod.StepAroundBaseValue
			aInput1.VariationMinimum = 2
			aInput1.VariationMaximum = 33
			' Base value 22, bounds 2 and 33, and 8 steps are read back individually as input #0,
			' so changing any of them here means changing the matching assert.
			aInput1.VariationNumSteps = 8
			' Add an Input for an input graph 
			Dim aInput2 As PX.RiskAdvSensInput = advSensAnalysis.Inputs.Add(PX.RiskAdvSensInputType.DistributionBasedInput, testSheet.Range("a5"), Nothing, 1)
			aInput2.VariationMethod = PX.RiskAdvSensVariationMethod.DistributionPercentiles
			' Five percentiles are paired with five analysis names, and the read-back checks both
			' arrays in this same order and length.
			aInput2.VariationPercentiles = New Double() {0.1, 0.3, 0.55, 0.77, 0.9}
			aInput2.AnalysisNames = New String() {"AA", "BB", "CC", "DD", "EE"}
			' This only clears the local variable; the input stays in the collection, as the later
			' Inputs.Count of 4 confirms.
			aInput2 = Nothing
			' Add an input for specific values
			Dim aInput3 As PX.RiskAdvSensInput = advSensAnalysis.Inputs.Add(PX.RiskAdvSensInputType.CellBasedInput, testSheet.Range("C2"), Nothing, 1)
			aInput3.VariationMethod = PX.RiskAdvSensVariationMethod.ValuesFromTable
			' Six values, the last with index 5, which sets the bound used by the read-back loop
			' for input #2.
			aInput3.VariationValues = New Double() {11, 13.4, 15, 33.0, 101.2, 199}
			' Add an input for a table
			Dim aInput4 = advSensAnalysis.Inputs.Add(PX.RiskAdvSensInputType.CellBasedInput, testSheet.Range("C3"), Nothing, 1)
			aInput4.VariationMethod = PX.RiskAdvSensVariationMethod.ValuesFromExcelRange
			' The table input points at a worksheet range instead of listing values, so the
			' read-back compares ranges rather than numbers.
			aInput4.VariationTableRange = testSheet.Range("E1:E5")
			' NOW write these proeprties to the workbook. 
			advSensAnalysis.WriteSettingsToWorkbook(testBook)
			' Dropping the configured object means everything asserted below can only have come
			' from what WriteSettingsToWorkbook stored in testBook.
			advSensAnalysis = Nothing

			' Define a new analysis set of options then read in our settings 
			advSensAnalysis = PX.Risk.Simulation.NewAdvSensitivityAnalysis(testBook)
			asrt.EqualBooleans(False, advSensAnalysis.AnalyzeSimtableFunctions, "AnalyzeSimtableFunctions")
			asrt.EqualBooleans(True, advSensAnalysis.IncludeBoxWhiskerPlot, "IncludeBoxWhiskerPlot")
			asrt.EqualBooleans(True, advSensAnalysis.IncludeInputGraphs, "IncludeInputGraphs")
			asrt.EqualBooleans(False, advSensAnalysis.IncludePercentChangeGraph, "IncludePercentChangeGraph")
			asrt.EqualBooleans(True, advSensAnalysis.IncludePercentilesGraph, "IncludePercentileGraphs")
			asrt.EqualBooleans(False, advSensAnalysis.IncludeQuickReport, "IncludeQuickReport")
			asrt.EqualBooleans(True, advSensAnalysis.IncludeSummaryReport, "IncludeSummaryReport")
			asrt.EqualBooleans(False, advSensAnalysis.IncludeTornadoDiagram, "IncludeTornadoDiagram")
			' Compared with EquivalentExcelRanges because the range read back is obtained
			' separately from the one assigned, so reference equality would not show the same
			' cell.
			asrt.EquivalentExcelRanges(testSheet.Range("A6"), advSensAnalysis.OutputCell, "OutputCell")
			asrt.EqualEnums(PX.RiskStatisticType.Percentile, advSensAnalysis.OutputStatistic, GetType(PX.RiskStatisticType), "OutputStatistic")
			asrt.EqualDoubles(0.95, advSensAnalysis.OutputPercentile, "OutputPercentile", 0)
			asrt.EqualEnums(PX.RiskExcelReportPlacement.CurrentSheet, advSensAnalysis.ReportPlacement, GetType(PX.RiskExcelReportPlacement), "ReportPlacement")

			' Inputs are indexed from 0 in the order they were added, so indexes 0 to 3 below map
			' to aInput1 to aInput4.
			asrt.EqualIntegers(4, advSensAnalysis.Inputs.Count, "Inputs.Count")
			' get base inout #0, and validate plus change some settings 
			Dim inputX = advSensAnalysis.Inputs(0)
			asrt.EqualBooleans(True, inputX.FixDistributionsWhenNotStepping, "Input #0, FixDistributionsWhenNotStepping")
			asrt.EqualDoubles(22, inputX.BaseValue, "Input #0, BaseValue", 0)
			asrt.EqualIntegers(1, inputX.InputReferenceCount, "Input #0, InputReferenceCount")
			asrt.EqualEnums(PX.RiskAdvSensInputType.CellBasedInput, inputX.InputType, GetType(PX.RiskAdvSensInputType), "Input #0, InputType")
			asrt.EqualDoubles(2, inputX.VariationMinimum, "Input #0, VariationMinimum", 0)
			asrt.EqualDoubles(33, inputX.VariationMaximum, "Input #0, VariationMaximum", 0)
			asrt.EqualIntegers(8, inputX.VariationNumSteps, "Input #0, VariationNumSteps")
			Dim aRange As Microsoft.Office.Interop.Excel.Range = Nothing
			Dim tsName As String = Nothing
			' Integer initialised from Nothing starts at 0; the three variables are filled by
			' GetInputReferenceInfo through its reference parameters.
			Dim fnPos As Integer = Nothing
			' Index 0 asks for the first reference of this input, the only one, since
			' InputReferenceCount was asserted to be 1.
			inputX.GetInputReferenceInfo(0, aRange, tsName, fnPos)
			asrt.EquivalentExcelRanges(testSheet.Range("C1"), aRange, "Input #0, CellRange")
			asrt.EqualStrings("Foo", tsName, "Input #0, AlternativeName", True)
			asrt.EqualIntegers(1, fnPos, "Input #0, FunctionPosition")

			inputX = Nothing
			' get graph input#1, and validate plus change some settings 
			inputX = advSensAnalysis.Inputs(1)
			Dim percentileList As Double() = inputX.VariationPercentiles
			Dim ExpectedPercentileList As Double() = New Double() {0.1, 0.3, 0.55, 0.77, 0.9}
			asrt.EqualEnums(PX.RiskAdvSensInputType.DistributionBasedInput, inputX.InputType, GetType(PX.RiskAdvSensInputType), "Input #1, InputType")
			asrt.EqualEnums(PX.RiskAdvSensVariationMethod.DistributionPercentiles, inputX.VariationMethod, GetType(PX.RiskAdvSensVariationMethod), "Input #1, VariationMethod")
			asrt.EqualIntegers(5, percentileList.Length, "Input #1, VariationPercentiles length")
			' Math.Min caps the index at the returned array's last element, so a short array fails
			' the length assert instead of throwing; for 5 items it runs 0 to 4, and for an empty
			' array Min(4, -1) = -1 gives no passes.
			For iLoop As Integer = 0 To Math.Min(4, percentileList.Length - 1)
				asrt.EqualDoubles(ExpectedPercentileList(iLoop), percentileList(iLoop), "Input #1, Percentile #" & iLoop, 0)
			Next
			Dim analysisList As String() = inputX.AnalysisNames
			Dim ExpectedAnalysisList As String() = New String() {"AA", "BB", "CC", "DD", "EE"}
			asrt.EqualIntegers(5, analysisList.Length, "Input #1, AnalysisNames length")
			' Same guard for the names, so a short or empty AnalysisNames array fails the length
			' assert without an index error.
			For iLoop As Integer = 0 To Math.Min(4, analysisList.Length - 1)
				asrt.EqualStrings(ExpectedAnalysisList(iLoop), analysisList(iLoop), "Input #1, AnalysisName #" & iLoop, True)
			Next
			inputX = Nothing
			' get input #2 - the set of values type and change some settings 
			inputX = advSensAnalysis.Inputs(2)
			Dim valueList As Double() = inputX.VariationValues
			Dim ExpectedValueList As Double() = New Double() {11, 13.4, 15, 33.0, 101.2, 199}
			asrt.EqualEnums(PX.RiskAdvSensVariationMethod.ValuesFromTable, inputX.VariationMethod, GetType(PX.RiskAdvSensVariationMethod), "Input #2, VariationMethod")
			asrt.EqualIntegers(6, valueList.Length, "Input #2, VariationValues length")
			' Bound is 5 because six values were written; a returned array of 3 would give Min(5,
			' 2) = 2 and compare only indexes 0 to 2.
			For iLoop As Integer = 0 To Math.Min(5, valueList.Length - 1)
				asrt.EqualDoubles(ExpectedValueList(iLoop), valueList(iLoop), "Input #2, VariationValue #" & iLoop, 0)
			Next
			inputX = Nothing
			' For the range-based input only the method and the table range are checked; no values
			' are read back.
			inputX = advSensAnalysis.Inputs(3)
			asrt.EqualEnums(PX.RiskAdvSensVariationMethod.ValuesFromExcelRange, inputX.VariationMethod, GetType(PX.RiskAdvSensVariationMethod), "Input #3, VariationMethod")
			asrt.EquivalentExcelRanges(testSheet.Range("E1:E5"), inputX.VariationTableRange, "Input #3, VariationTableRange")

			inputX = Nothing
			advSensAnalysis = Nothing

		Finally
			If testBook IsNot Nothing Then
				' Closing without saving keeps the settings written by WriteSettingsToWorkbook out
				' of the model file on disk, so the next test opens the same model again.
				testBook.Close(False)
			End If
		End Try
	End Sub

	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	''' <summary>
	''' Test basic Advanced Sensitivity Analysis  run with no errors.
	''' </summary>
	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	Public Shared Sub Test_RiskAdvSensAnalysis_RunAnalysis(ByVal p_TestHelper As ITestHelper)

		Dim testBook As Microsoft.Office.Interop.Excel.Workbook = Nothing

		Try
			' Same model as the round-trip test; here the settings are run rather than written.
			testBook = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
			Dim testSheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(testBook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

			Dim asrt As IAssert = p_TestHelper.Assert


			Dim advSensAnalysis As PX.RiskAdvSensAnalysis

			' Make a list of workbooks open before we run so we can track and close those created by the process.
			Dim bookList As HashSet(Of Microsoft.Office.Interop.Excel.Workbook) = Nothing
			' The inner Try makes sure workbooks created by the run are closed even when
			' RunAnalysis throws, before the outer Finally closes testBook.
			Try
				bookList = New HashSet(Of Microsoft.Office.Interop.Excel.Workbook)()
				' The snapshot includes testBook itself, so the cleanup below leaves it open for
				' the outer Finally.
				For Each book In p_TestHelper.ExcelApplication.Workbooks
					bookList.Add(DirectCast(book, Microsoft.Office.Interop.Excel.Workbook))
				Next

				' Define a new analysis set of options then run the analysis
				advSensAnalysis = PX.Risk.Simulation.NewAdvSensitivityAnalysis(Nothing)
				advSensAnalysis.AnalyzeSimtableFunctions = False

				' set the reporting options
				advSensAnalysis.IncludeBoxWhiskerPlot = True
				advSensAnalysis.IncludeInputGraphs = True
				' Unlike the round-trip test, every report type is switched on, so the run goes
				' through all report outputs.
				advSensAnalysis.IncludePercentChangeGraph = True
				advSensAnalysis.IncludePercentilesGraph = True
				advSensAnalysis.IncludeQuickReport = True
				advSensAnalysis.IncludeSummaryReport = True
				advSensAnalysis.IncludeTornadoDiagram = True
				advSensAnalysis.OutputCell = testSheet.Range("A6")
				advSensAnalysis.OutputStatistic = PX.RiskStatisticType.Percentile
				advSensAnalysis.OutputPercentile = 0.95
				' NewWorkbook placement is why the open workbooks are snapshot; the reports land
				' in books that this test must close.
				advSensAnalysis.ReportPlacement = PX.RiskExcelReportPlacement.NewWorkbook
				Dim aInput1 = advSensAnalysis.Inputs.Add(PX.RiskAdvSensInputType.CellBasedInput, testSheet.Range("C1"), "Foo", 1)
				aInput1.BaseValue = 22
				aInput1.VariationMethod = PX.RiskAdvSensVariationMethod.StepAroundBaseValue
				aInput1.VariationMinimum = 2
				aInput1.VariationMaximum = 33
				aInput1.VariationNumSteps = 8
				' No assertion follows; the test passes when the run completes without raising an
				' exception.
				advSensAnalysis.RunAnalysis()
			Finally
				' bookList is still Nothing only if creating the HashSet failed, in which case
				' there is no snapshot to compare against.
				If bookList IsNot Nothing Then
					For Each book As Microsoft.Office.Interop.Excel.Workbook In p_TestHelper.ExcelApplication.Workbooks
						If Not bookList.Contains(book) Then
							' Any workbook not in the snapshot came into being during the run and
							' is closed without saving its reports.
							book.Close(False)
						End If
					Next
				End If
			End Try

		Finally
			If testBook IsNot Nothing Then
				testBook.Close(False)
			End If
		End Try
	End Sub

	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	''' <summary>
	''' Test basic Advanced Sensitivity Analysis  run with no errors.
	''' </summary>
	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	<SuppressMessage("Microsoft.Performance", "CA1501:AvoidExcessiveInheritance")>
	Public Shared Sub Test_RiskAdvSensAnalysis_InputType_BadEnumValue(ByVal p_TestHelper As ITestHelper)

		Dim testBook As Microsoft.Office.Interop.Excel.Workbook = Nothing

		Try
			' Only the model sheet's C1 cell is needed, as the target of the rejected Add call.
			testBook = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
			Dim testSheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(testBook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

			Dim asrt As IAssert = p_TestHelper.Assert


			Dim advSensAnalysis As PX.RiskAdvSensAnalysis


			Dim bookList As HashSet(Of Microsoft.Office.Interop.Excel.Workbook) = Nothing
			bookList = New HashSet(Of Microsoft.Office.Interop.Excel.Workbook)()
			For Each book In p_TestHelper.ExcelApplication.Workbooks
				bookList.Add(DirectCast(book, Microsoft.Office.Interop.Excel.Workbook))
			Next

			' Define a new analysis set of options then run the analysis

			advSensAnalysis = PX.Risk.Simulation.NewAdvSensitivityAnalysis(Nothing)
			advSensAnalysis.AnalyzeSimtableFunctions = False

			' set the reporting options
			advSensAnalysis.IncludeBoxWhiskerPlot = True
			advSensAnalysis.IncludeInputGraphs = True
			advSensAnalysis.IncludePercentChangeGraph = True
			advSensAnalysis.IncludePercentilesGraph = True
			advSensAnalysis.IncludeQuickReport = True
			advSensAnalysis.IncludeSummaryReport = True
			advSensAnalysis.IncludeTornadoDiagram = True
			advSensAnalysis.OutputCell = testSheet.Range("A6")
			advSensAnalysis.OutputStatistic = PX.RiskStatisticType.Percentile
			advSensAnalysis.OutputPercentile = 0.95
			advSensAnalysis.ReportPlacement = PX.RiskExcelReportPlacement.NewWorkbook
			' The lambda is passed to TestSet.TestException with the label and the exception type
			' the call is expected to raise.
			TestSet.TestException(p_TestHelper,
								"Invalid InputType",
								Sub()
									' VB lets any integer be cast to an enum type, so 123 reaches
									' Inputs.Add, which should reject it with
									' ArgumentOutOfRangeException.
									advSensAnalysis.Inputs.Add(CType(123, PX.RiskAdvSensInputType), testSheet.Range("C1"), "Foo", 1)
								End Sub,
								GetType(ArgumentOutOfRangeException)
							  )

		Finally
			If testBook IsNot Nothing Then
				testBook.Close(False)
			End If
		End Try
	End Sub

	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	''' <summary>
	''' Test basic Advanced Sensitivity Analysis  run with no errors.
	''' </summary>
	'/////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
	<SuppressMessage("Microsoft.Performance", "CA1501:AvoidExcessiveInheritance")>
	Public Shared Sub Test_RiskAdvSensAnalysis_VariationMethod_BadEnumValue(ByVal p_TestHelper As ITestHelper)

		Dim testBook As Microsoft.Office.Interop.Excel.Workbook = Nothing

		Try
			testBook = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
			Dim testSheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(testBook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

			Dim asrt As IAssert = p_TestHelper.Assert


			Dim advSensAnalysis As PX.RiskAdvSensAnalysis

			Dim bookList As HashSet(Of Microsoft.Office.Interop.Excel.Workbook) = Nothing
			bookList = New HashSet(Of Microsoft.Office.Interop.Excel.Workbook)()
			For Each book In p_TestHelper.ExcelApplication.Workbooks
				bookList.Add(DirectCast(book, Microsoft.Office.Interop.Excel.Workbook))
			Next

			' Define a new analysis set of options then run the analysis
			advSensAnalysis = PX.Risk.Simulation.NewAdvSensitivityAnalysis(Nothing)
			advSensAnalysis.AnalyzeSimtableFunctions = False

			' set the reporting options
			advSensAnalysis.IncludeBoxWhiskerPlot = True
			advSensAnalysis.IncludeInputGraphs = True
			advSensAnalysis.IncludePercentChangeGraph = True
			advSensAnalysis.IncludePercentilesGraph = True
			advSensAnalysis.IncludeQuickReport = True
			advSensAnalysis.IncludeSummaryReport = True
			advSensAnalysis.IncludeTornadoDiagram = True
			advSensAnalysis.OutputCell = testSheet.Range("A6")
			advSensAnalysis.OutputStatistic = PX.RiskStatisticType.Percentile
			advSensAnalysis.OutputPercentile = 0.95
			advSensAnalysis.ReportPlacement = PX.RiskExcelReportPlacement.NewWorkbook
			' A valid input is added first, so the only bad value in this test is the one given to
			' the VariationMethod setter.
			Dim aInput1 = advSensAnalysis.Inputs.Add(PX.RiskAdvSensInputType.CellBasedInput, testSheet.Range("C1"), "Foo", 1)
			TestSet.TestException(p_TestHelper,
								"Invalid VariationMethod",
								Sub()
									' The out-of-range value goes through the property setter
									' rather than Add, which checks that the setter validates the
									' enum on its own.
									aInput1.VariationMethod = CType(123, PX.RiskAdvSensVariationMethod)
								End Sub,
								GetType(ArgumentOutOfRangeException)
							  )
			advSensAnalysis = Nothing

		Finally
			If testBook IsNot Nothing Then
				' Same cleanup as the other tests; nothing was run here, so only the model
				' workbook needs closing.
				testBook.Close(False)
			End If
		End Try
	End Sub


End Class
