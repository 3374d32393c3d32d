' Collects assertion results for a test run and reports each failed assertion in its own modal
' message box, then shows a summary of counts. The expected call order is Reset, then StartTest,
' any number of assertions and FinishTest for each test, and finally Report. Every failing check
' goes through AssertionFailure, which shows the box and marks the current test as failed. The
' counters and the current test name and failure flag are shared by all members and carry over
' from one test to the next.
Imports System.Reflection
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

''' <summary>
''' Error reporting using message boxes
''' </summary>
Friend Class Assert_MsgBox
    Implements IAssert

#Region "Declarations"

    ''' <summary>
    ''' Set by StartTest and cleared by FinishTest; it is used as the message box title, so a
    ''' failure raised outside a test shows only "Test: ".
    ''' </summary>
    Private m_TestName As String
    Private m_PerformedTests As Integer
    Private m_FailedTests As Integer
    ''' <summary>
    ''' Guards m_FailedTests so that a test with several failed assertions is counted only once.
    ''' </summary>
    Private m_CurrentTestFailed As Boolean

#End Region 'Declarations

#Region "Construction"

    Friend Sub New()
    End Sub

#End Region 'Construction

#Region "IAssert interface"

    ''' <summary>
    ''' Only the counters are cleared here; StartTest resets the per-test failure flag.
    ''' </summary>
    Public Sub Reset() Implements IAssert.Reset
        m_PerformedTests = 0
        m_FailedTests = 0
    End Sub

    Public Sub StartTest(p_TestName As String) Implements IAssert.StartTest
        m_TestName = p_TestName
        m_CurrentTestFailed = False
    End Sub

    Public Sub FinishTest() Implements IAssert.FinishTest
        ' Every finished test is counted, whether it passed or failed.
        m_PerformedTests += 1
        m_TestName = Nothing
    End Sub

    Public Sub Report() Implements IAssert.Report
        MsgBox("Performed tests: " & m_PerformedTests & ControlChars.NewLine & "Failed:          " & m_FailedTests, vbOKOnly, "Tests finished!")
    End Sub

    ''' <summary>
    ''' There are four cases. If neither an expected type nor an exception is given, the check
    ''' passes. If a type is expected but no exception was thrown, it fails. If an exception was
    ''' thrown but none was expected, it is reported as unexpected. Otherwise the types are
    ''' compared.
    ''' </summary>
    Public Sub TestException(p_ExpectedType As System.Type, p_ActualException As Exception, p_Description As String) Implements IAssert.TestException
        If p_ActualException Is Nothing And p_ExpectedType IsNot Nothing Then
            AssertionFailure(p_Description, "Expected exception  = " & p_ExpectedType.Name & " but no exception thrown")
            Return
        End If
        ' Reaching here with no exception means none was expected, so there is nothing to check.
        If p_ActualException Is Nothing Then
            Return
        End If

        If p_ExpectedType Is Nothing Then
            UnexpectedException(p_ActualException)
            Return
        End If
        Dim actualType = p_ActualException.[GetType]()
        ' IsAssignableFrom accepts derived types, so an expected ArgumentException passes when an
        ' ArgumentNullException is thrown.
        If Not p_ExpectedType.IsAssignableFrom(actualType) Then
            AssertionFailure(p_Description, "Expected exception  = " & p_ExpectedType.Name & " Actual exception = " & actualType.Name & " Message = " & p_ActualException.Message)
        End If
    End Sub

    Public Sub EqualStrings(p_Expected As String, p_Actual As String, p_Description As String, Optional p_CaseSensitive As Boolean = True) Implements IAssert.EqualStrings
        ' Both sides are upper-cased before the comparison, so the failure message shows the
        ' upper-cased strings.
        If Not p_CaseSensitive Then
            p_Expected = UCase$(p_Expected)
            p_Actual = UCase$(p_Actual)
        End If
        ' With VB string comparison, Nothing and an empty string compare as equal.
        If p_Expected <> p_Actual Then
            AssertionFailure(p_Description, "Expected String = " & p_Expected & ControlChars.NewLine & "Actual String   = " & p_Actual)
        End If
    End Sub

    Public Sub IsTrue(p_Condition As Boolean, p_Description As String) Implements IAssert.IsTrue
        If Not p_Condition Then
            AssertionFailure(p_Description, "Expected TRUE but was FALSE")
        End If
    End Sub

    Public Sub IsFalse(p_Condition As Boolean, p_Description As String) Implements IAssert.IsFalse
        If p_Condition Then
            AssertionFailure(p_Description, "Expected FALSE but was TRUE")
        End If
    End Sub

    Public Sub EqualBooleans(p_ExpectedValue As Boolean, p_ActualValue As Boolean, p_Description As String) Implements IAssert.EqualBooleans
        If p_ExpectedValue <> p_ActualValue Then
            AssertionFailure(p_Description, "Expected Boolean = " & p_ExpectedValue & ControlChars.NewLine & "Actual Boolean   = " & p_ActualValue)
        End If
    End Sub

    Public Sub EqualIntegers(p_ExpectedValue As Integer, p_ActualValue As Integer, p_Description As String) Implements IAssert.EqualIntegers
        If p_ExpectedValue <> p_ActualValue Then
            AssertionFailure(p_Description, "Expected Int  = " & p_ExpectedValue & ControlChars.NewLine & "Actual Int    = " & p_ActualValue)
        End If
    End Sub

    ''' <summary>
    ''' The values are compared as plain integers, and p_EnumType is used only to turn them into
    ''' names for the message.
    ''' </summary>
    Public Sub EqualEnums(p_ExpectedValue As Integer, p_ActualValue As Integer, p_EnumType As System.Type, p_Description As String) Implements IAssert.EqualEnums
        If p_ExpectedValue <> p_ActualValue Then
            Dim enumName = p_EnumType.Name
            AssertionFailure(p_Description, "Expected " & enumName & "  = " & ResolveEnum(p_ExpectedValue, p_EnumType) _
                             & vbNewLine & "Actual " & enumName & "    = " & ResolveEnum(p_ActualValue, p_EnumType))
        End If
    End Sub

    Private Function ResolveEnum(p_Value As Integer, p_EnumType As System.Type) As String
        '// Name of the value (if defined), or raw value as string
        Dim ret As String
        ' GetName returns Nothing for a value with no named member, so an undefined value of 5 is
        ' shown as "<5>".
        ret = System.Enum.GetName(p_EnumType, p_Value)
        If String.IsNullOrWhiteSpace(ret) Then
            ret = "<" & p_Value & ">"
        End If
        Return ret
    End Function

    Public Sub EqualDoubles(p_ExpectedValue As Double, p_ActualValue As Double, p_Description As String, Optional p_Tolerance As Double = 0.0) Implements IAssert.EqualDoubles
        ' The check fails if exactly one value is NaN. If both are NaN, the difference is NaN and
        ' the > test is false, so the check passes. With the default tolerance of 0, only exact
        ' equality passes. For example, expected 1.0 and actual 1.05 with a tolerance of 0.1 gives
        ' a difference of 0.05, which passes.
        If Double.IsNaN(p_ExpectedValue) <> Double.IsNaN(p_ActualValue) OrElse Math.Abs(p_ExpectedValue - p_ActualValue) > p_Tolerance Then
            AssertionFailure(p_Description, "Expected Double = " & p_ExpectedValue & ControlChars.NewLine & "Actual Double = " & p_ActualValue & ControlChars.NewLine & "Not within tolerance of " & p_Tolerance)
        End If
    End Sub

    Public Sub EquivalentExcelRanges(p_ExpectedRange As Range, p_ActualRange As Range, p_Description As String) Implements IAssert.EquivalentExcelRanges
        If Not XLRange.Equivalent(p_ExpectedRange, p_ActualRange) Then
            Dim toString As Func(Of Range, String) = Function(p_Range As Range)
                                                         If p_Range Is Nothing Then
                                                             Return "<Null>"
                                                         Else
                                                             ' Passing True as the external argument makes the
                                                             ' address include the workbook and sheet names, so
                                                             ' ranges on different sheets can be told apart.
                                                             Return p_Range.Address(Missing.Value, Missing.Value, XlReferenceStyle.xlA1, True, Missing.Value)
                                                         End If
                                                     End Function
            AssertionFailure(p_Description, _
                "Expected range = " & toString(p_ExpectedRange) & ControlChars.NewLine & _
                "Actual range = " & toString(p_ActualRange))
        End If
    End Sub

    Public Sub ReferenceEquality(p_ExpectedObject As Object, p_ActualObject As Object, p_Description As String) Implements IAssert.ReferenceEquality
        ' Two Nothing arguments count as the same reference and pass.
        If Not ReferenceEquals(p_ActualObject, p_ExpectedObject) Then
            ' ToString output is shown, so two distinct objects can print identical descriptions.
            Dim description As Func(Of Object, String) = Function(p_Object As Object) If(p_Object?.ToString(), "<Null>")
            AssertionFailure(p_Description, _
                "Objects references are different." & ControlChars.NewLine & _
                "Expected object = " & description(p_ExpectedObject) & ControlChars.NewLine & _
                "Actual object = " & description(p_ActualObject))
        End If
    End Sub

    Public Sub UnexpectedException(p_Exception As Exception) Implements IAssert.UnexpectedException
        ' The whole text goes in as the description with no reason, and the box title still names
        ' the running test.
        AssertionFailure("Test " & m_TestName & " has thrown an exception " & p_Exception.[GetType]().Name & ": " & p_Exception.Message & ControlChars.NewLine & ControlChars.NewLine & p_Exception.StackTrace, Nothing)
    End Sub

#End Region 'IAssert interface

#Region "Internals"

    ''' <summary>
    ''' Reports failed assertion
    ''' </summary>
    ''' <param name="p_Description">Description of the assertion issue</param>
    ''' <param name="p_FailureReason">Reason of the assertion failure</param>
    Private Sub AssertionFailure(Optional p_Description As String = Nothing, Optional p_FailureReason As String = Nothing)
        ' Blank or missing parts are left out, so the box always starts with "Assertion failed:".
        MsgBox("Assertion failed: " & _
            If(String.IsNullOrWhiteSpace(p_Description), "", ControlChars.NewLine & p_Description) & _
            If(String.IsNullOrWhiteSpace(p_FailureReason), "", ControlChars.NewLine & p_FailureReason), vbOKOnly, "Test: " & m_TestName)
        ' The box is shown for every failed assertion, but the test is added to m_FailedTests only
        ' on its first failure.
        If Not m_CurrentTestFailed Then
            m_CurrentTestFailed = True
            m_FailedTests += 1
        End If
    End Sub

#End Region 'Internals

End Class
