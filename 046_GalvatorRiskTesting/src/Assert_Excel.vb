Option Strict On
Option Explicit On
Option Infer Off

Imports System.Math
Imports Microsoft.Office.Interop
Imports Galvator.Risk.Manager
Imports Galvator.Risk.XDK._Types
Imports Galvator.Risk.XDK._Collections

''' -----------------------------------------------------------------------------
''' Project	 : Galvator.Risk.Testing
''' Class	 : Assert_Excel
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' An implementation of <see cref="IAssert"/> for an Excel session.
''' </summary>
Friend Class Assert_Excel
	Implements IAssert

#Region "Constructors"
	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Creates an instance of the <see cref="IAssert"/> interface.
	''' </summary>
	''' <param name="p_ExcelApplication">The Excel application object to which the 
	''' assertions will apply.</param>
	Friend Sub New(ByVal p_ExcelApplication As Excel.Application)

		'----------------------------------
		'keep the application object
		'----------------------------------
		m_ExcelApplication = p_ExcelApplication

	End Sub
#End Region

#Region "Private Declarations"

	''' <summary>
	''' One row of the Tests sheet. FinishTest adds one per test, so the list stays in step with
	''' m_PerformedTests.
	''' </summary>
	Private Structure TestRecord

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The name of each test.
		''' </summary>
		Public Property TestName() As String

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The number of assertions that failed for each test.
		''' </summary>
		Public Property AssertionsFailed() As Integer

		Public Sub New(ByVal p_TestName As String, ByVal p_AssertionsFailed As Integer)
			TestName = p_TestName
			AssertionsFailed = p_AssertionsFailed
		End Sub
	End Structure

	''' <summary>
	''' One row of the Failures sheet. AssertionFailure adds one per failed assertion.
	''' </summary>
	Private Structure FailureRecord

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The test name for each failure.
		''' </summary>
		Public Property TestName() As String

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The assertion name for each failure.
		''' </summary>
		Public Property AssertionName() As String

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The assertion type for each failure.
		''' </summary>
		Public Property AssertionType() As String

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The expected value for each failure.
		''' </summary>
		''' <remarks>A worksheet changes strings to numbers (losing leading 0's)
		''' and dates to other dates, so strings get an apostrophe in front
		''' before they are written to a sheet.</remarks>
		Public Property ExpectedValue As Object

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The actual value for each failure.
		''' </summary>
		''' <remarks>See <c>ExpectedValue</c>.</remarks>
		Public Property ActualValue As Object

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The additional information for each failure.
		''' </summary>
		Public Property AdditionalInformation() As String

		Public Sub New(ByVal p_TestName As String, ByVal p_AssertionName As String, ByVal p_AssertionType As String, _
					   ByVal p_ExpectedValue As Object, ByVal p_ActualValue As Object, ByVal p_AdditionalInformation As String)
			TestName = p_TestName
			AssertionName = p_AssertionName
			AssertionType = p_AssertionType
			ExpectedValue = p_ExpectedValue
			ActualValue = p_ActualValue
			AdditionalInformation = p_AdditionalInformation
		End Sub
	End Structure

	''' <summary>
	''' One row of the Exceptions sheet. The exception object is kept so its type name, message
	''' and stack trace can be written out at report time.
	''' </summary>
	Private Structure ExceptionRecord

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The test name for each exception.
		''' </summary>
		Public Property TestName() As String

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The exception information.
		''' </summary>
		Public Property Exception() As System.Exception

		Public Sub New(ByVal p_TestName As String, ByVal p_Exception As System.Exception)
			TestName = p_TestName
			Exception = p_Exception
		End Sub
	End Structure
#End Region

#Region "Private Variables"

	''' <summary>
	''' The Excel application in which the tests are to be performed.
	''' </summary>
	Private m_ExcelApplication As Excel.Application

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The current test name.
	''' </summary>
	Private m_CurrentTestName As String

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The current test assertions failed.
	''' </summary>
	Private m_CurrentTestAssertionsFailed As Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' A flag that is set when the current test has a failure.
	''' </summary>
	Private m_CurrentTestFailed As Boolean

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' A counter for the number of tests performed.
	''' </summary>
	Private m_PerformedTests As Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' A counter for the number of tests that failed.
	''' </summary>
	Private m_FailedTests As Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' A collection of test records.
	''' </summary>
	Private m_TestRecords As List(Of TestRecord)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' A collection of failure records.
	''' </summary>
	Private m_FailureRecords As List(Of FailureRecord)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' A collection of exception records.
	''' </summary>
	Private m_ExceptionRecords As List(Of ExceptionRecord)

#End Region

#Region "IAssert Members"
	''' <summary>
	''' Reset must run before any StartTest, assertion or Report, because the record lists are
	''' created only here and are Nothing until then. It does not touch the current test fields.
	''' </summary>
	Public Sub Reset() Implements IAssert.Reset
		'---------------
		'reset test data
		'---------------
		m_PerformedTests = 0
		' m_PerformedTests and m_TestRecords are cleared together. ReportTests relies on both
		' holding the same count.
		m_FailedTests = 0
		m_TestRecords = New List(Of TestRecord)()
		m_FailureRecords = New List(Of FailureRecord)()
		m_ExceptionRecords = New List(Of ExceptionRecord)()
	End Sub

	''' <summary>
	''' Each StartTest needs a matching FinishTest. Without it the test gets no row on the Tests
	''' sheet, yet its failures still count in m_FailedTests.
	''' </summary>
	Public Sub StartTest(ByVal p_TestName As String) Implements IAssert.StartTest
		m_CurrentTestName = p_TestName
		m_CurrentTestAssertionsFailed = 0
		' Clearing the flag lets the next test's first failure add one to m_FailedTests.
		m_CurrentTestFailed = False

	End Sub

	Public Sub FinishTest() Implements IAssert.FinishTest
		' The row holds the count of assertions failed within this test only.
		m_TestRecords.Add(New TestRecord(m_CurrentTestName, m_CurrentTestAssertionsFailed))
		m_PerformedTests += 1
		' Failures recorded after this and before the next StartTest carry a Nothing test
		' name.
		m_CurrentTestName = Nothing
	End Sub

	Public Sub Report() Implements IAssert.Report
		Dim m_TargetWorkbook As Excel.Workbook, m_TargetWorksheet As Excel.Worksheet

		'----------------------------------------------------------------
		'set up the test result output worksheets of a Excel application
		'----------------------------------------------------------------
		m_TargetWorkbook = Galvator.DT.XLUtil.XLWorkbook.Create(m_ExcelApplication)
		Try
			' Worksheets is 1-based. If the new workbook has no first sheet, any error here
			' falls through to adding one.
			m_TargetWorksheet = CType(m_TargetWorkbook.Worksheets(1), Excel.Worksheet)
		Catch ex As Exception
			'--------------------------------
			'no worksheet 1 so make a new one
			'--------------------------------
			m_TargetWorksheet = CType(m_TargetWorkbook.Worksheets.Add(), Excel.Worksheet)
		End Try
		' The Tests sheet is written even when no test was performed. It then has only its
		' header and summary rows.
		ReportTests(m_TargetWorksheet)
		' Every recorded failure raises m_FailedTests at least once, so this is true exactly
		' when there are failure records.
		If m_FailedTests > 0 Then
			'-----------------------
			'Report failing tests
			'after the last sheet.
			'-----------------------
			Dim m_FailuresWorksheet As Excel.Worksheet = CType(m_TargetWorkbook.Worksheets.Add(After:=m_TargetWorkbook.Sheets(m_TargetWorkbook.Sheets.Count)), Excel.Worksheet)
			' Adding after the last sheet keeps the order Tests, Failures, Exceptions.
			ReportFailures(m_FailuresWorksheet)
		End If
		' Exceptions are logged only together with a failure, so this sheet never appears
		' without the Failures sheet.
		If m_ExceptionRecords.Count > 0 Then
			'-----------------------
			'If there are any
			'exceptions then
			'Report them after 
			'the last sheet.
			'-----------------------
			Dim m_ExceptionsWorksheet As Excel.Worksheet = CType(m_TargetWorkbook.Worksheets.Add(After:=m_TargetWorkbook.Sheets(m_TargetWorkbook.Sheets.Count)), Excel.Worksheet)
			' Adding a worksheet makes it the active one, which is why the Tests sheet is
			' activated again below.
			ReportExceptions(m_ExceptionsWorksheet)
		End If
		'--------------------------------
		'activate the Tests worksheet
		'--------------------------------
		m_TargetWorksheet.Activate()
	End Sub

#End Region

#Region "Private Methods"

	''' <summary>
	''' Layout for N tests: row 1 is the header, rows 2 to N+1 hold the tests, two rows stay
	''' empty, then four summary rows follow. For N = 3 the block is A1:B10 and the totals sit
	''' in rows 7 to 10. The array's upper bound (N+6) and the Resize row count (N+7) must
	''' change together.
	''' </summary>
	Private Sub ReportTests(ByVal p_Worksheet As Excel.Worksheet)

		'--------------------------
		'name the worksheet "Tests"
		'--------------------------
		p_Worksheet.Name = "Tests"
		'-------------------------------------------------------------------
		'the header row is A1:B1
		'-------------------------------------------------------------------
		Dim m_SingleCellRange As Excel.Range = p_Worksheet.Range("A1:B1")
		'----------------------------------------
		'extend it down over all the rows written
		'----------------------------------------
		Dim m_RegionCellRange As Excel.Range = m_SingleCellRange.Resize(RowSize:=m_PerformedTests + 7)
		'----------------------------
		'this array holds the values
		'----------------------------
		'the test headers are printed on one row
		'the tests on the following rows
		'then two empty rows and four
		'summary rows
		'----------------------------
		'tests + headers + result rows
		'----------------------------
		Dim m_ValueArray(m_PerformedTests + 6, 1) As Object

		'--------------------------------------
		'writes out the test headers and format
		'--------------------------------------
		m_SingleCellRange.Interior.ColorIndex = 15
		' Array row 0 becomes sheet row 1, and array column 0 becomes column A.
		m_ValueArray(0, 0) = "Test"
		m_ValueArray(0, 1) = "Assertions failed"

		'----------------------------------
		'writes out the test and assertions
		'----------------------------------
		Dim m_TotalAssertionsFailed As Integer = 0
		' Array row i holds m_TestRecords(i - 1). The loop bound assumes m_PerformedTests
		' equals m_TestRecords.Count.
		For m_TestIndex As Integer = 1 To m_PerformedTests
			m_ValueArray(m_TestIndex, 0) = m_TestRecords(m_TestIndex - 1).TestName
			m_ValueArray(m_TestIndex, 1) = m_TestRecords(m_TestIndex - 1).AssertionsFailed
			m_TotalAssertionsFailed += m_TestRecords(m_TestIndex - 1).AssertionsFailed
		Next

		'------------------------------------------------------------
		'first summary row has total number of assertions failed
		'------------------------------------------------------------
		m_ValueArray(m_PerformedTests + 3, 0) = "Total assertions failed:"
		' Array row N+3 is the first row after the two empty rows N+1 and N+2.
		m_ValueArray(m_PerformedTests + 3, 1) = m_TotalAssertionsFailed
		'-------------------------
		'next row has number failed
		'-------------------------
		m_ValueArray(m_PerformedTests + 4, 0) = "Tests failed:"
		m_ValueArray(m_PerformedTests + 4, 1) = m_FailedTests
		'--------------------------
		'next row has number performed
		'--------------------------
		m_ValueArray(m_PerformedTests + 5, 0) = "Tests performed:"
		m_ValueArray(m_PerformedTests + 5, 1) = m_PerformedTests
		'-----------------
		'last row has date
		'-----------------
		m_ValueArray(m_PerformedTests + 6, 0) = "Report created:"
		' The timestamp is written as text in the current culture's date format.
		m_ValueArray(m_PerformedTests + 6, 1) = CStr(Date.Now)

		'------------------------------------
		'writes ValueArray to ExcelApplication cells
		'------------------------------------
		m_RegionCellRange.Value2 = m_ValueArray
		'--------------------------
		'autofit the columns cells
		'--------------------------
		m_RegionCellRange.Columns.AutoFit()
	End Sub

	''' <summary>
	''' The block is A1:F(n+1) for n failures. The array runs 0 to n by 0 to 5, so it matches
	''' the resized range.
	''' </summary>
	Private Sub ReportFailures(ByVal p_Worksheet As Excel.Worksheet)

		'----------------------------
		'name the worksheet "Failures"
		'----------------------------
		p_Worksheet.Name = "Failures"
		'-----------------------------
		'Copy m_FailureRecords.Count
		'to  set up array and range
		'-----------------------------
		Dim m_FailureRecordsCount As Integer = m_FailureRecords.Count
		'----------------------------------
		'range has a header row and a row per failure
		'and is 6 columns wide
		'----------------------------------
		Dim m_SingleCellRange As Excel.Range = p_Worksheet.Range("A1:F1")
		Dim m_RegionCellRange As Excel.Range = CType(m_SingleCellRange.Resize(RowSize:=m_FailureRecordsCount + 1), Excel.Range)
		Dim m_ValueArray(0 To m_FailureRecordsCount, 0 To 5) As Object

		m_SingleCellRange.Interior.ColorIndex = 15
		m_ValueArray(0, 0) = "Test"
		m_ValueArray(0, 1) = "Assertion name"
		m_ValueArray(0, 2) = "Assertion type"
		m_ValueArray(0, 3) = "Expected value"
		m_ValueArray(0, 4) = "Actual value"
		m_ValueArray(0, 5) = "Additional information"

		For m_FailureIndex As Integer = 1 To m_FailureRecordsCount
			m_ValueArray(m_FailureIndex, 0) = m_FailureRecords(m_FailureIndex - 1).TestName
			m_ValueArray(m_FailureIndex, 1) = m_FailureRecords(m_FailureIndex - 1).AssertionName
			m_ValueArray(m_FailureIndex, 2) = m_FailureRecords(m_FailureIndex - 1).AssertionType
			' Expected and actual values are Object. Only strings get the apostrophe; Booleans
			' and numbers go in as cell values.
			m_ValueArray(m_FailureIndex, 3) = PutApostropheInFrontOfAString(m_FailureRecords(m_FailureIndex - 1).ExpectedValue)
			m_ValueArray(m_FailureIndex, 4) = PutApostropheInFrontOfAString(m_FailureRecords(m_FailureIndex - 1).ActualValue)
			m_ValueArray(m_FailureIndex, 5) = m_FailureRecords(m_FailureIndex - 1).AdditionalInformation
		Next

		m_RegionCellRange.Value2 = m_ValueArray
		m_RegionCellRange.Columns.AutoFit()
		' Rows are autofitted after columns so multi-line text gets its full height.
		m_RegionCellRange.Rows.AutoFit()

	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' If <c>p_Object</c> is a string then stick an apostrophe on the front.
	''' </summary>
	''' <param name="p_Object">The object.</param>
	''' <returns>If <c>p_Object</c> is a string then return it with a <c>'</c>
	''' character at the start. Otherwise, return <c>p_Object</c>.</returns>
	''' <remarks>Prevents Excel from interpreting strings as numbers or dates.
	''' </remarks>
	Private Function PutApostropheInFrontOfAString(ByVal p_Object As Object) As Object
		' A leading apostrophe makes Excel store the cell as text and hide the apostrophe.
		' This keeps values like "007" or "1/2" as written. Nothing is not a String and passes
		' through unchanged.
		If TypeOf (p_Object) Is String Then
			p_Object = "'" & p_Object.ToString()
		End If
		Return p_Object
	End Function

	Private Sub ReportExceptions(ByVal p_Worksheet As Excel.Worksheet)

		'----------------------------------
		'name the worksheet "Exceptions"
		'----------------------------------
		p_Worksheet.Name = "Exceptions"
		'--------------------------------
		'Set up range for reporting data
		'--------------------------------
		Dim m_ExceptionRecordsCount As Integer = m_ExceptionRecords.Count
		' Four columns: test, exception type, message, stack trace. For n exceptions the block
		' is A1:D(n+1).
		Dim m_SingleCellRange As Excel.Range = p_Worksheet.Range("A1:D1")
		Dim m_RegionCellRange As Excel.Range = m_SingleCellRange.Resize(RowSize:=m_ExceptionRecordsCount + 1)
		Dim m_ValueArray(0 To m_ExceptionRecordsCount, 0 To 3) As Object
		'-----------------------
		'write the range values
		'-----------------------
		m_SingleCellRange.Interior.ColorIndex = 15
		m_ValueArray(0, 0) = "Test"
		m_ValueArray(0, 1) = "Exception type"
		m_ValueArray(0, 2) = "Message"
		m_ValueArray(0, 3) = "Stack trace"

		For m_ExceptionIndex As Integer = 1 To m_ExceptionRecordsCount
			m_ValueArray(m_ExceptionIndex, 0) = m_ExceptionRecords(m_ExceptionIndex - 1).TestName
			' Only the short type name is shown, without its namespace.
			m_ValueArray(m_ExceptionIndex, 1) = m_ExceptionRecords(m_ExceptionIndex - 1).Exception.GetType().Name
			m_ValueArray(m_ExceptionIndex, 2) = m_ExceptionRecords(m_ExceptionIndex - 1).Exception.Message
			m_ValueArray(m_ExceptionIndex, 3) = m_ExceptionRecords(m_ExceptionIndex - 1).Exception.StackTrace
		Next
		m_RegionCellRange.Value2 = m_ValueArray
		'--------------------------------------------------------------
		'Set a minimum width for the Message column and
		'the Stack Trace column after autofitting.
		'--------------------------------------------------------------
		m_RegionCellRange.Columns.AutoFit()
		' Columns(3) is the Message column (C) of this block.
		Dim m_MessageRange As Excel.Range = CType(m_RegionCellRange.Columns(3), Excel.Range)
		' The widths are minimums, in Excel column-width units. A wider autofit result is
		' kept.
		If CDbl(m_MessageRange.ColumnWidth) < 75 Then
			m_MessageRange.ColumnWidth = 75
		End If
		' Columns(4) is the Stack trace column (D).
		Dim m_StackTraceRange As Excel.Range = CType(m_RegionCellRange.Columns(4), Excel.Range)
		If CDbl(m_StackTraceRange.ColumnWidth) < 200 Then
			m_StackTraceRange.ColumnWidth = 200
		End If
		'-----------------------------------------------------------------
		'Autosize rows because column widths have been manually adjusted.
		'-----------------------------------------------------------------
		m_RegionCellRange.Rows.AutoFit()
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Record an assertion failure.
	''' </summary>
	''' <param name="p_Description">The assertion's description.</param>
	''' <param name="p_AssertionType">The assertion type.</param>
	''' <param name="p_ExpectedValue">The expected value.</param>
	''' <param name="p_ActualValue">The actual value.</param>
	''' <param name="p_AdditionalInformation">Any additional information.</param>
	Private Sub AssertionFailure(ByVal p_Description As String, ByVal p_AssertionType As String, ByVal p_ExpectedValue As Object, _
								 ByVal p_ActualValue As Object, Optional ByVal p_AdditionalInformation As String = Nothing)
		' The description is stored as the assertion name. Records keep the caller's original
		' values, not any normalised form used for comparing.
		m_FailureRecords.Add(New FailureRecord(m_CurrentTestName, p_Description, p_AssertionType, p_ExpectedValue, p_ActualValue, p_AdditionalInformation))
		m_CurrentTestAssertionsFailed += 1
		' A test adds to m_FailedTests once, however many of its assertions fail.
		If Not m_CurrentTestFailed Then
			m_CurrentTestFailed = True
			m_FailedTests += 1
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Log an exception.
	''' </summary>
	''' <param name="p_Exception">The exception information to be logged.</param>
	Private Sub LogException(ByVal p_Exception As System.Exception)
		' The exception is filed under the test running at the time, or Nothing between tests.
		m_ExceptionRecords.Add(New ExceptionRecord(m_CurrentTestName, p_Exception))
	End Sub

#End Region

#Region "IAssert Implementation"

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test that an exception of a given type is thrown.
	''' </summary>
	''' <param name="p_ExpectedType">The type of exception expected. If it is 
	''' <c>Nothing</c>, then no exception is expected.</param>
	''' <param name="p_ActualException">The actual exception caught.</param>
	''' <param name="p_Description">The assertion's description.</param>
	''' <remarks>If the <paramref name="p_ActualException"/> is of a different
	''' type than expected then it is logged in the capture list.</remarks>
	Public Sub TestException(ByVal p_ExpectedType As System.Type, _
							 ByVal p_ActualException As System.Exception, _
							 p_Description As String) Implements IAssert.TestException
		' Cases: both Nothing passes. An expected type with no exception fails. An exception
		' with no expected type counts as unexpected. An exception of the expected type or a
		' subtype passes. Any other exception fails and is logged.
		If (p_ActualException Is Nothing _
			And Not p_ExpectedType Is Nothing) Then
			AssertionFailure(p_Description, "Exception", p_ExpectedType.Name, _
							 "<Nothing>")
		ElseIf Not p_ActualException Is Nothing Then
			If (p_ExpectedType Is Nothing) Then
				UnexpectedException(p_ActualException)
			Else
				Dim actualType As Type = p_ActualException.GetType()
				' IsAssignableFrom accepts derived types, so expecting ArgumentException
				' passes when an ArgumentNullException is caught.
				If Not p_ExpectedType.IsAssignableFrom(actualType) Then
					AssertionFailure(p_Description, "Exception", p_ExpectedType.Name, _
									 p_ActualException.GetType().Name, _
									 "See the ""Exceptions"" worksheet.")
					' The type mismatch is one failure, and the full exception goes to the
					' Exceptions sheet for the details.
					LogException((p_ActualException))
				End If
			End If
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if two strings are equal.
	''' </summary>
	''' <param name="p_Expected">The expected value.</param>
	''' <param name="p_Actual">The actual value.</param>
	''' <param name="p_Description">The assertion's description.</param>
	''' <param name="p_CaseSensitive">Should string comparisons be case sensitive?</param>
	Public Sub EqualStrings(ByVal p_Expected As String, ByVal p_Actual As String, ByVal p_Description As String, _
						   Optional ByVal p_CaseSensitive As Boolean = True) Implements IAssert.EqualStrings
		' Case-insensitive comparison upper-cases both sides. The failure record still shows
		' the strings as passed in.
		Dim m_Expected As String = If(p_CaseSensitive = True, p_Expected, UCase(p_Expected))
		Dim m_Actual As String = If(p_CaseSensitive = True, p_Actual, UCase(p_Actual))
		' VB string comparison treats Nothing as equal to "", so those two pass against each
		' other.
		If m_Expected <> m_Actual Then
			AssertionFailure(p_Description, "String", p_Expected, p_Actual, "Case sensitive: " & CStr(p_CaseSensitive))
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if a condition is true.
	''' </summary>
	''' <param name="p_Condition">The condition.</param>
	''' <param name="p_Description">The assertion's description.</param>
	Public Sub IsTrue(ByVal p_Condition As Boolean, ByVal p_Description As String) Implements IAssert.IsTrue
		If Not p_Condition Then
			' The expected and actual cells show True and False as Booleans.
			AssertionFailure(p_Description, "Is True", True, False)
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if a condition is false.
	''' </summary>
	''' <param name="p_Condition">The condition.</param>
	''' <param name="p_Description">The assertion's description.</param>
	Public Sub IsFalse(ByVal p_Condition As Boolean, ByVal p_Description As String) Implements IAssert.IsFalse
		If p_Condition Then
			AssertionFailure(p_Description, "Is False", False, True)
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if two Booleans are equal.
	''' </summary>
	''' <param name="p_ExpectedValue">The expected value.</param>
	''' <param name="p_ActualValue">The actual value.</param>
	''' <param name="p_Description">The assertion's description.</param>
	Public Sub EqualBooleans(ByVal p_ExpectedValue As Boolean, ByVal p_ActualValue As Boolean, ByVal p_Description As String) Implements IAssert.EqualBooleans
		If p_ExpectedValue <> p_ActualValue Then
			AssertionFailure(p_Description, "Boolean", p_ExpectedValue, p_ActualValue)
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if two integers are equal.
	''' </summary>
	''' <param name="p_ExpectedValue">The expected value.</param>
	''' <param name="p_ActualValue">The actual value.</param>
	''' <param name="p_Description">The assertion's description.</param>
	Public Sub EqualIntegers(ByVal p_ExpectedValue As Integer, ByVal p_ActualValue As Integer, ByVal p_Description As String) Implements IAssert.EqualIntegers
		If p_ExpectedValue <> p_ActualValue Then
			AssertionFailure(p_Description, "Integer", p_ExpectedValue, p_ActualValue)
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if two enumeration constants are equal.
	''' </summary>
	''' <param name="p_ExpectedValue">The expected value.</param>
	''' <param name="p_ActualValue">The actual value.</param>
	''' <param name="p_EnumType">The enumeration type.</param>
	''' <param name="p_Description">The assertion's description.</param>
	Public Sub EqualEnums(ByVal p_ExpectedValue As Integer, ByVal p_ActualValue As Integer,
						  ByVal p_EnumType As System.Type, ByVal p_Description As String) Implements IAssert.EqualEnums
		If p_ExpectedValue <> p_ActualValue Then
			' Both values are written as member names so the failure reads in enum terms
			' rather than as bare integers.
			AssertionFailure(p_Description, "Enum " & p_EnumType.Name, ResolveEnum(p_ExpectedValue, p_EnumType), ResolveEnum(p_ActualValue, p_EnumType))
		End If
	End Sub

	''' <summary>
	''' Enum.GetName returns Nothing when no member has the value, so 5 with no matching member
	''' shows as "&lt;5&gt;". p_EnumType must be an enum type, or GetName throws.
	''' </summary>
	Private Function ResolveEnum(ByVal p_Value As Integer, ByVal p_EnumType As System.Type) As String
		'----------------------------------
		'return the string for an enum from
		'the enum type and enum value
		'----------------------------------
		Dim m_EnumString As String = System.Enum.GetName(p_EnumType, p_Value)
		' Only Nothing is expected here, since member names are never blank.
		If String.IsNullOrWhiteSpace(m_EnumString) Then
			m_EnumString = "<" & p_Value & ">"
		End If
		Return m_EnumString
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if two doubles are equal.
	''' </summary>
	''' <param name="p_ExpectedValue">The expected value.</param>
	''' <param name="p_ActualValue">The actual value.</param>
	''' <param name="p_Description">The assertion's description.</param>
	''' <param name="p_Tolerance">The tolerance.</param>
	''' <remarks>Two doubles are considered to be equal if their difference is 
	''' less than or equal to the <paramref name="p_Tolerance"/>. Note that if
	''' either value is <see cref="Double.NaN">NaN</see> and the other (for 
	''' example +Infinity), equality will always fail regardless of the size
	''' of the tolerance.</remarks>
	Public Sub EqualDoubles(ByVal p_ExpectedValue As Double, ByVal p_ActualValue As Double,
							ByVal p_Description As String, _
							Optional ByVal p_Tolerance As Double = Nothing) Implements IAssert.EqualDoubles
		'---------------------------------
		'two doubles are equal if their
		'difference is less than the
		'Tolerance. nb NaN or infinity
		'does not fail the test!
		'---------------------------------

		Dim m_Proper As Func(Of Double, Object) _
		   = Function(p_Value As Double) As Object
				 ' NaN and infinities are turned into text because a worksheet cell cannot
				 ' hold them as numbers. Finite values stay numeric.
				 If Double.IsNaN(p_Value) Then
					 Return "NaN"
				 ElseIf Double.IsNegativeInfinity(p_Value) Then
					 Return "-Inf"
				 ElseIf Double.IsPositiveInfinity(p_Value) Then
					 Return "+Inf"
				 Else
					 Return p_Value
				 End If
			 End Function

		'----------------------------------
		'Both must be NaN or neither can be
		'Can't test for equality if there
		'is a NaN.
		'----------------------------------
		If (Double.IsNaN(p_ExpectedValue) <> Double.IsNaN(p_ActualValue)) _
		OrElse (Math.Abs(p_ExpectedValue - p_ActualValue) > p_Tolerance) Then
			' The default tolerance is 0, so by default only an exact match passes. With
			' tolerance 0.1, expected 1.0 and actual 1.05 pass (difference 0.05). NaN against
			' NaN passes because any comparison with NaN is False. NaN against a number fails
			' on the first clause. +Inf against +Inf passes because their difference is NaN.
			' +Inf against -Inf, or against a finite value, fails unless the tolerance is
			' +Inf. A negative tolerance fails every finite pair, even equal ones.
			AssertionFailure(p_Description, "Double", m_Proper(p_ExpectedValue), m_Proper(p_ActualValue), "Tolerance: " & CStr(p_Tolerance))
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if two objects refer to the same object.
	''' </summary>
	''' <param name="p_ExpectedObject">The expected object.</param>
	''' <param name="p_ActualObject">The actual object.</param>
	''' <param name="p_Description">The assertion's description.</param>
	Public Sub ReferenceEquality(ByVal p_ExpectedObject As Object, ByVal p_ActualObject As Object, ByVal p_Description As String) Implements IAssert.ReferenceEquality
		' This is a reference test, so two Nothing arguments pass, and separate objects fail
		' even when they compare equal.
		If p_ActualObject IsNot p_ExpectedObject Then
			'---------------------------------------------------
			'delegate function to convert null to "<Null>"
			'Retrieves the string representation of the object.
			'---------------------------------------------------
			Dim m_AsString As Func(Of Object, String) _
				= Function(p_Object As Object) _
				  (If(p_Object?.ToString(), "<Null>"))

			' Each value is written as its ToString text, so two different objects may show
			' identical text in the report.
			AssertionFailure(p_Description, "Reference", m_AsString(p_ExpectedObject), m_AsString(p_ActualObject))
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Test if two Excel ranges are equivalent.
	''' </summary>
	''' <param name="p_ExpectedRange">The expected range.</param>
	''' <param name="p_ActualRange">The actual range.</param>
	''' <param name="p_Description">The assertion's description.</param>
	''' <remarks>Equivalent means the same address (including workbook, sheet
	''' and shape). Use this with care when a range is unavoidably volatile
	''' (such as when underlying embedded objects change in a SimulationXL
	''' workbook and their port ranges change).</remarks>
	Public Sub EquivalentExcelRanges(ByVal p_ExpectedRange As Microsoft.Office.Interop.Excel.Range,
									 ByVal p_ActualRange As Microsoft.Office.Interop.Excel.Range,
									 ByVal p_Description As String) Implements IAssert.EquivalentExcelRanges
		' External:=True below puts the workbook and sheet names in the address. This lets the
		' report tell apart same-looking ranges on different sheets.
		If Not Galvator.DT.XLUtil.XLRange.Equivalent(p_ExpectedRange, p_ActualRange) Then
			'---------------------------------------------------
			'delegate function to convert null to "<Nothing>"
			'Retrieves the string representation of the range 
			'---------------------------------------------------
			Dim m_AsString As Func(Of Microsoft.Office.Interop.Excel.Range, String) _
				= Function(p_Range As Microsoft.Office.Interop.Excel.Range) _
					  ((If(p_Range Is Nothing, "<Nothing>", _
						   p_Range.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, _
										   External:=True))))

			AssertionFailure(p_Description, "Range", m_AsString(p_ExpectedRange), m_AsString(p_ActualRange))
		End If
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Indicate that an unexpected exception has been thrown.
	''' </summary>
	''' <param name="p_Exception">The unexpected exception information.</param>
	Public Sub UnexpectedException(ByVal p_Exception As System.Exception) Implements IAssert.UnexpectedException
		' An unexpected exception counts as a failed assertion, so the current test is marked
		' failed. p_Exception must not be Nothing, since its type name is read here.
		AssertionFailure("Unexpected exception", "Exception", "<Nothing>", p_Exception.GetType().Name, "See the ""Exceptions"" worksheet.")
		' The exception is also logged so its message and stack trace reach the Exceptions
		' sheet.
		LogException((p_Exception))
	End Sub

#End Region

End Class
