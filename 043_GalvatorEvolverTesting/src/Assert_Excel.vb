' Collects the outcome of unit-test assertions and writes them to a new Excel workbook. Callers
' first call Reset to create the record lists, then wrap each test in StartTest and FinishTest and
' call the assertion methods in between. Each failing assertion goes through AssertionFailure,
' which adds a failure record and updates the per-test and overall failure counters. Exceptions
' are also kept in their own list through LogException. Report then turns the three lists into the
' "Tests", "Failures" and "Exceptions" worksheets, adding the last two only when they have
' content.
Imports Microsoft.Office.Interop.Excel

Friend Class Assert_Excel
    Implements IAssert

    Private m_ExcelApplication As Microsoft.Office.Interop.Excel.Application

    ''' <summary>
    ''' Keeps the Excel application so that Report can create the result workbook in it.
    ''' </summary>
    Friend Sub New(p_ExcelApplication As Application)
        m_ExcelApplication = p_ExcelApplication
    End Sub

    ''' <summary>
    ''' One row of the "Tests" sheet: a finished test and how many assertions failed while it was
    ''' current.
    ''' </summary>
    Private Structure TestRecord
        Public Property TestName As String
        Public Property AssertionsFailed As Integer
        Public Sub New(p_TestName As String, p_AssertionsFailed As Integer)
            TestName = p_TestName
            AssertionsFailed = p_AssertionsFailed
        End Sub
    End Structure

    ''' <summary>
    ''' One row of the "Failures" sheet; AssertionName holds the caller's description of the
    ''' assertion.
    ''' </summary>
    Private Structure FailureRecord
        Public Property TestName As String
        Public Property AssertionName As String
        Public Property AssertionType As String
        Public Property ExpectedValue As Object
        Public Property ActualValue As Object
        Public Property AdditionalInformation As String
        Public Sub New(p_TestName As String, p_AssertionName As String, p_AssertionType As String, p_ExpectedValue As Object, p_ActualValue As Object, p_AdditionalInformation As String)
            TestName = p_TestName
            AssertionName = p_AssertionName
            AssertionType = p_AssertionType
            ExpectedValue = p_ExpectedValue
            ActualValue = p_ActualValue
            AdditionalInformation = p_AdditionalInformation
        End Sub
    End Structure

    ''' <summary>
    ''' Pairs an exception with the name of the test that was current when it was logged, for the
    ''' "Exceptions" sheet.
    ''' </summary>
    Private Structure ExceptionRecord
        Public Property TestName As String
        Public Property [Exception] As Exception
        Public Sub New(p_TestName As String, p_Exception As Exception)
            TestName = p_TestName
            [Exception] = p_Exception
        End Sub
    End Structure

    ''' <summary>
    ''' Per-test state is set by StartTest, and FinishTest copies it into a TestRecord;
    ''' AssertionFailure and LogException read the current name and update the counters.
    ''' </summary>
    Private m_CurrentTestName As String
    Private m_CurrentTestAssertionsFailed As Integer
    ''' <summary>
    ''' Makes sure a test is counted once in m_FailedTests, however many of its assertions fail.
    ''' </summary>
    Private m_CurrentTestFailed As Boolean
    Private m_PerformedTests As Integer
    Private m_FailedTests As Integer
    Private m_TestRecords As List(Of TestRecord)
    Private m_FailureRecords As List(Of FailureRecord)
    Private m_ExceptionRecords As List(Of ExceptionRecord)

    ''' <summary>
    ''' Must run before any test, because the lists stay Nothing until this creates them. Calling it
    ''' again discards everything recorded so far.
    ''' </summary>
    Public Sub Reset() Implements IAssert.Reset
        m_PerformedTests = 0
        m_FailedTests = 0
        m_TestRecords = New List(Of TestRecord)
        m_FailureRecords = New List(Of FailureRecord)
        m_ExceptionRecords = New List(Of ExceptionRecord)
    End Sub

    ''' <summary>
    ''' Only the current-test fields are reset here; assertions made before the first StartTest are
    ''' recorded under whatever name is left over, which is Nothing after a FinishTest.
    ''' </summary>
    Public Sub StartTest(p_TestName As String) Implements IAssert.StartTest
        m_CurrentTestName = p_TestName
        m_CurrentTestAssertionsFailed = 0
        m_CurrentTestFailed = False
    End Sub

    ''' <summary>
    ''' The record takes the failure count at this moment, so assertions must be made before this
    ''' call for them to appear against the test.
    ''' </summary>
    Public Sub FinishTest() Implements IAssert.FinishTest
        m_TestRecords.Add(New TestRecord(m_CurrentTestName, m_CurrentTestAssertionsFailed))
        m_PerformedTests += 1
        m_CurrentTestName = Nothing
    End Sub

    Public Sub Report() Implements IAssert.Report
        ' The Tests sheet reuses the first worksheet of the new workbook; if there is none, the
        ' Catch adds one.
        Dim l_Workbook = Galvator.DT.XLUtil.XLWorkbook.Create(m_ExcelApplication)
        Dim l_Worksheet As Worksheet
        Try
            l_Worksheet = l_Workbook.Worksheets(1)
        Catch ex As Exception
            l_Worksheet = l_Workbook.Worksheets.Add()
        End Try
        ReportTests(l_Worksheet)
        ' LogException is always called right after AssertionFailure, so an Exceptions sheet is
        ' only added when a Failures sheet is added too. Extra sheets are appended after the
        ' current last sheet.
        If m_FailedTests > 0 Then
            Dim l_FailuresWorksheet As Worksheet = l_Workbook.Worksheets.Add(After:=l_Workbook.Sheets(l_Workbook.Sheets.Count))
            ReportFailures(l_FailuresWorksheet)
        End If
        If m_ExceptionRecords.Count > 0 Then
            Dim l_ExceptionsWorksheet As Worksheet = l_Workbook.Worksheets.Add(After:=l_Workbook.Sheets(l_Workbook.Sheets.Count))
            ReportExceptions(l_ExceptionsWorksheet)
        End If
        ' The summary sheet is left active whatever sheets were added after it.
        l_Worksheet.Activate()
    End Sub

    ''' <summary>
    ''' Builds all cell values in one 2-D array and writes it in a single Value2 assignment, instead
    ''' of touching each cell through COM.
    ''' </summary>
    Private Sub ReportTests(p_Worksheet As Worksheet)
        p_Worksheet.Name = "Tests"
        Dim l_TestsRange = p_Worksheet.Range("A1:B1")
        ' The block needs N+7 rows for N tests: a header, N test rows, two blank rows, and four
        ' summary rows. For example, with 3 tests the range is A1:B10, the test rows are 2–4, rows
        ' 5–6 are blank, and the summary fills rows 7–10.
        Dim l_RangeRange = l_TestsRange.Resize(m_PerformedTests + 7)
        ' VB array bounds are inclusive, so (N+6, 1) gives N+7 rows by 2 columns, matching the
        ' resized range exactly.
        Dim l_Values(m_PerformedTests + 6, 1) As Object
        ' Only the header row gets the fill colour, not the whole block.
        l_TestsRange.Interior.ColorIndex = 15
        l_Values(0, 0) = "Test"
        l_Values(0, 1) = "Assertions failed"
        Dim l_TotalAssertionsFailed As Integer
        ' Array row l_Index holds record l_Index−1, because row 0 is the header.
        For l_Index = 1 To m_PerformedTests
            l_Values(l_Index, 0) = m_TestRecords(l_Index - 1).TestName
            l_Values(l_Index, 1) = m_TestRecords(l_Index - 1).AssertionsFailed
            l_TotalAssertionsFailed += m_TestRecords(l_Index - 1).AssertionsFailed
        Next
        l_Values(m_PerformedTests + 3, 0) = "Total assertions failed:"
        l_Values(m_PerformedTests + 3, 1) = l_TotalAssertionsFailed
        l_Values(m_PerformedTests + 4, 0) = "Tests failed:"
        l_Values(m_PerformedTests + 4, 1) = m_FailedTests
        l_Values(m_PerformedTests + 5, 0) = "Tests performed:"
        l_Values(m_PerformedTests + 5, 1) = m_PerformedTests
        l_Values(m_PerformedTests + 6, 0) = "Report created:"
        ' The timestamp is written as text, so Excel stores it as a string rather than a date
        ' value.
        l_Values(m_PerformedTests + 6, 1) = CStr(DateTime.Now)
        l_RangeRange.Value2 = l_Values
        l_RangeRange.Columns.AutoFit()
    End Sub

    Private Sub ReportFailures(p_Worksheet As Worksheet)
        p_Worksheet.Name = "Failures"
        Dim l_FailuresCount = m_FailureRecords.Count
        Dim l_FailuresRange = p_Worksheet.Range("A1:F1")
        ' The block has one header row plus one row per failure, across columns A to F.
        Dim l_RangeRange = l_FailuresRange.Resize(l_FailuresCount + 1)
        Dim l_Values(l_FailuresCount, 5) As Object
        l_FailuresRange.Interior.ColorIndex = 15
        l_Values(0, 0) = "Test"
        l_Values(0, 1) = "Assertion name"
        l_Values(0, 2) = "Assertion type"
        l_Values(0, 3) = "Expected value"
        l_Values(0, 4) = "Actual value"
        l_Values(0, 5) = "Additional information"
        For l_Index = 1 To l_FailuresCount
            l_Values(l_Index, 0) = m_FailureRecords(l_Index - 1).TestName
            l_Values(l_Index, 1) = m_FailureRecords(l_Index - 1).AssertionName
            l_Values(l_Index, 2) = m_FailureRecords(l_Index - 1).AssertionType
            ' Only the expected and actual values are protected with an apostrophe, because they
            ' may hold arbitrary strings from the test. Numbers and booleans pass through
            ' unchanged and stay numeric in the sheet.
            l_Values(l_Index, 3) = PutApostropheInFrontOfAString(m_FailureRecords(l_Index - 1).ExpectedValue)
            l_Values(l_Index, 4) = PutApostropheInFrontOfAString(m_FailureRecords(l_Index - 1).ActualValue)
            l_Values(l_Index, 5) = m_FailureRecords(l_Index - 1).AdditionalInformation
        Next
        l_RangeRange.Value2 = l_Values
        l_RangeRange.Columns.AutoFit()
        l_RangeRange.Rows.AutoFit()
    End Sub

    ' If p_Object is a string starting with "-" or "+" or "=", Excel will attempt to interpret the
    ' string as a formula, which we do not want. We work around this problem by placing an
    ' apostrophe in front of the string, which forces Excel to interpret it directly as a string.
    Private Function PutApostropheInFrontOfAString(p_Object As Object) As Object
        ' Non-string values, including Nothing, are returned as they are.
        If TypeOf p_Object Is String Then
            p_Object = "'" & DirectCast(p_Object, String).ToString()
        End If
        Return p_Object
    End Function

    Private Sub ReportExceptions(p_Worksheet As Worksheet)
        p_Worksheet.Name = "Exceptions"
        Dim l_ExceptionsCount = m_ExceptionRecords.Count
        Dim l_ExceptionsRange = p_Worksheet.Range("A1:D1")
        ' The block has one header row plus one row per logged exception, across columns A to D.
        Dim l_RangeRange = l_ExceptionsRange.Resize(l_ExceptionsCount + 1)
        Dim l_Values(l_ExceptionsCount, 3) As Object
        l_ExceptionsRange.Interior.ColorIndex = 15
        l_Values(0, 0) = "Test"
        l_Values(0, 1) = "Exception type"
        l_Values(0, 2) = "Message"
        l_Values(0, 3) = "Stack trace"
        For l_Index = 1 To l_ExceptionsCount
            l_Values(l_Index, 0) = m_ExceptionRecords(l_Index - 1).TestName
            l_Values(l_Index, 1) = m_ExceptionRecords(l_Index - 1).[Exception].GetType().Name
            l_Values(l_Index, 2) = m_ExceptionRecords(l_Index - 1).[Exception].Message
            l_Values(l_Index, 3) = m_ExceptionRecords(l_Index - 1).[Exception].StackTrace
        Next
        l_RangeRange.Value2 = l_Values
        l_RangeRange.Columns.AutoFit()
        ' Columns(3) and Columns(4) are relative to the block, so they are the message column (C)
        ' and the stack-trace column (D). AutoFit runs first, and the minimum widths below only
        ' raise narrower results.
        Dim l_MessageColumn = DirectCast(l_RangeRange.Columns(3), Range)
        If CDbl(l_MessageColumn.ColumnWidth) < 75 Then
            l_MessageColumn.ColumnWidth = 75
        End If
        Dim l_StackTraceColumn = DirectCast(l_RangeRange.Columns(4), Range)
        If CDbl(l_StackTraceColumn.ColumnWidth) < 200 Then
            l_StackTraceColumn.ColumnWidth = 200
        End If
        ' Row heights are fitted after the column widths are final, so they match the widened
        ' columns.
        l_RangeRange.Rows.AutoFit()
    End Sub

    ''' <summary>
    ''' Handles four cases. If neither an exception nor an expected type is given, the assertion
    ''' passes. If an exception arrives when none was expected, it is reported as unexpected. If a
    ''' type is expected but no exception arrives, a failure is recorded. Otherwise the type is
    ''' checked, and the exception is logged only when it does not match.
    ''' </summary>
    Public Sub TestException(p_ExpectedType As Type, p_ActualException As Exception, p_Description As String) Implements IAssert.TestException
        If p_ActualException Is Nothing And p_ExpectedType IsNot Nothing Then
            AssertionFailure(p_Description, "Exception", p_ExpectedType.Name, "<Nothing>")
        ElseIf p_ActualException IsNot Nothing Then
            If p_ExpectedType Is Nothing Then
                UnexpectedException(p_ActualException)
            Else
                Dim l_ActualExceptionType = p_ActualException.GetType()
                ' IsAssignableFrom accepts derived types. For example, an expected
                ' ArgumentException is satisfied by an actual ArgumentNullException.
                If Not p_ExpectedType.IsAssignableFrom(l_ActualExceptionType) Then
                    AssertionFailure(p_Description, "Exception", p_ExpectedType.Name, p_ActualException.GetType().Name, "See the ""Exceptions"" worksheet.")
                    LogException(p_ActualException)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' In case-insensitive mode both strings are upper-cased before comparing, but the failure
    ''' record keeps the original strings. VB string comparison treats Nothing and the empty string
    ''' as equal.
    ''' </summary>
    Public Sub EqualStrings(p_Expected As String, p_Actual As String, p_Description As String, Optional p_CaseSensitive As Boolean = True) Implements IAssert.EqualStrings
        Dim l_Expected = If(p_CaseSensitive, p_Expected, UCase(p_Expected))
        Dim l_Actual = If(p_CaseSensitive, p_Actual, UCase(p_Actual))
        If l_Expected <> l_Actual Then
            AssertionFailure(p_Description, "String", p_Expected, p_Actual, "Case sensitive: " & p_CaseSensitive)
        End If
    End Sub

    Public Sub IsTrue(p_Condition As Boolean, p_Description As String) Implements IAssert.IsTrue
        If Not p_Condition Then
            AssertionFailure(p_Description, "Is True", True, False)
        End If
    End Sub

    Public Sub IsFalse(p_Condition As Boolean, p_Description As String) Implements IAssert.IsFalse
        If p_Condition Then
            AssertionFailure(p_Description, "Is False", False, True)
        End If
    End Sub

    Public Sub EqualBooleans(p_ExpectedValue As Boolean, p_ActualValue As Boolean, p_Description As String) Implements IAssert.EqualBooleans
        If p_ExpectedValue <> p_ActualValue Then
            AssertionFailure(p_Description, "Boolean", p_ExpectedValue, p_ActualValue)
        End If
    End Sub

    Public Sub EqualIntegers(p_ExpectedValue As Integer, p_ActualValue As Integer, p_Description As String) Implements IAssert.EqualIntegers
        If p_ExpectedValue <> p_ActualValue Then
            AssertionFailure(p_Description, "Integer", p_ExpectedValue, p_ActualValue)
        End If
    End Sub

    ''' <summary>
    ''' The values are compared as integers; the enum type is used only to show readable names in
    ''' the failure.
    ''' </summary>
    Public Sub EqualEnums(p_ExpectedValue As Integer, p_ActualValue As Integer, p_EnumType As Type, p_Description As String) Implements IAssert.EqualEnums
        If p_ExpectedValue <> p_ActualValue Then
            AssertionFailure(p_Description, "Enum " & p_EnumType.Name, ResolveEnum(p_ExpectedValue, p_EnumType), ResolveEnum(p_ActualValue, p_EnumType))
        End If
    End Sub

    ''' <summary>
    ''' Enum.GetName returns Nothing for a value that has no member, so undefined values are shown
    ''' by number. For example, 7 becomes "&lt;7&gt;".
    ''' </summary>
    Private Function ResolveEnum(p_Value As Integer, p_EnumType As Type) As String
        Dim l_Result = [Enum].GetName(p_EnumType, p_Value)
        If String.IsNullOrWhiteSpace(l_Result) Then
            l_Result = "<" & p_Value & ">"
        End If
        Return l_Result
    End Function

    Public Sub EqualDoubles(p_ExpectedValue As Double, p_ActualValue As Double, p_Description As String, Optional p_Tolerance As Double = 0) Implements IAssert.EqualDoubles
        ' Returns Object so that finite values stay numeric in the report, while NaN and
        ' infinities get text labels.
        Dim l_DoubleToString = Function(p_Value As Double) As Object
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
        ' The NaN check catches the case where only one value is NaN, because any comparison with
        ' NaN is false. Two NaNs pass, since NaN > tolerance is false. Likewise +Inf against +Inf
        ' gives Inf−Inf = NaN and passes, while +Inf against −Inf fails. With expected 1.0, actual
        ' 1.05 and tolerance 0.1, the difference 0.05 passes; the default tolerance of 0 needs
        ' exact equality.
        If Double.IsNaN(p_ExpectedValue) <> Double.IsNaN(p_ActualValue) OrElse Math.Abs(p_ExpectedValue - p_ActualValue) > p_Tolerance Then
            AssertionFailure(p_Description, "Double", l_DoubleToString(p_ExpectedValue), l_DoubleToString(p_ActualValue), "Tolerance: " & p_Tolerance)
        End If
    End Sub

    Public Sub EquivalentExcelRanges(p_ExpectedRange As Range, p_ActualRange As Range, p_Description As String) Implements IAssert.EquivalentExcelRanges
        If Not Galvator.DT.XLUtil.XLRange.Equivalent(p_ExpectedRange, p_ActualRange) Then
            ' External:=True adds the workbook and sheet to the address, so ranges on different
            ' sheets can be told apart in the report.
            Dim l_RangeToString = Function(p_Range As Range) As String
                                      If p_Range Is Nothing Then
                                          Return "<Nothing>"
                                      Else
                                          Return p_Range.Address(ReferenceStyle:=XlReferenceStyle.xlA1, External:=True)
                                      End If
                                  End Function
            AssertionFailure(p_Description, "Range", l_RangeToString(p_ExpectedRange), l_RangeToString(p_ActualRange))
        End If
    End Sub

    Public Sub ReferenceEquality(p_ExpectedObject As Object, p_ActualObject As Object, p_Description As String) Implements IAssert.ReferenceEquality
        ' IsNot compares identity, not value, so two distinct objects that are equal by value
        ' still fail. ToString is used only for display, and Nothing is shown as "<Null>".
        If p_ActualObject IsNot p_ExpectedObject Then
            Dim l_ObjectToString = Function(p_Object As Object) As String
                                       Return If(p_Object?.ToString(), "<Null>")
                                   End Function
            AssertionFailure(p_Description, "Reference", l_ObjectToString(p_ExpectedObject), l_ObjectToString(p_ActualObject))
        End If
    End Sub

    ''' <summary>
    ''' Records a failure with a fixed description, then logs the full exception so that its message
    ''' and stack trace reach the Exceptions sheet. TestException also uses it when no exception
    ''' type was expected.
    ''' </summary>
    Public Sub UnexpectedException(p_Exception As Exception) Implements IAssert.UnexpectedException
        AssertionFailure("Unexpected exception", "Exception", "<Nothing>", p_Exception.GetType().Name, "See the ""Exceptions"" worksheet.")
        LogException(p_Exception)
    End Sub

    ''' <summary>
    ''' This is the single path that every failing assertion takes. It tags the record with the
    ''' current test name and updates both the per-test and overall counters.
    ''' </summary>
    Private Sub AssertionFailure(p_Description As String, p_AssertionType As String, p_ExpectedValue As Object, p_ActualValue As Object, Optional p_AdditionalInformation As String = Nothing)
        m_FailureRecords.Add(New FailureRecord(m_CurrentTestName, p_Description, p_AssertionType, p_ExpectedValue, p_ActualValue, p_AdditionalInformation))
        m_CurrentTestAssertionsFailed += 1
        If Not m_CurrentTestFailed Then
            m_CurrentTestFailed = True
            m_FailedTests += 1
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the test name and the exception object; message and stack trace are read from it
    ''' later, in ReportExceptions.
    ''' </summary>
    Private Sub LogException(p_Exception As Exception)
        m_ExceptionRecords.Add(New ExceptionRecord(m_CurrentTestName, p_Exception))
    End Sub

End Class
