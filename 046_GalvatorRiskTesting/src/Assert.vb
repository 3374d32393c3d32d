Imports Microsoft.Office.Interop
Imports Galvator.DT.Core

''' <summary>
''' Assertion state
''' </summary>
Public Interface IAssert

    ''' <summary>
    ''' Start of new test
    ''' </summary>
    ''' <param name="p_MethodName">Name of method being executed</param>
    Sub StartTest(p_MethodName As String)

    ''' <summary>
    ''' End of test
    ''' </summary>
    Sub FinishTest()

    ''' <summary>
    ''' Reset collected information
    ''' </summary>
    Sub Reset()

    ''' <summary>
    ''' Create report of current status
    ''' </summary>
    Sub Report()

    ''' <summary>
    ''' Check exception, assert error if not of expected type
    ''' </summary>
    ''' <param name="p_ExpectedType">Type of exception expected</param>
    ''' <param name="p_ActualException">Exception caught</param>
    ''' <param name="p_Description">Description of exception</param>
    Sub TestException(p_ExpectedType As Type, p_ActualException As Exception, p_Description As String)

    ''' <summary>
    ''' Check that two strings are equal
    ''' </summary>
    ''' <param name="p_Expected">Expected string</param>
    ''' <param name="p_Actual">Actual string</param>
    ''' <param name="p_Description">Description of the assertion</param>
    ''' <param name="p_CaseSensitive">If true (the default), matching is case-sensitive</param>
    Sub EqualStrings(p_Expected As String, p_Actual As String, p_Description As String,
        Optional p_CaseSensitive As Boolean = True)

    ''' <summary>
    ''' Check that condition is true
    ''' </summary>
    ''' <param name="p_Condition">Condition that we expect to be true</param>
    ''' <param name="p_Description">Description of the assertion</param>
    Sub IsTrue(p_Condition As Boolean, p_Description As String)

    ''' <summary>
    ''' Check that condition is false
    ''' </summary>
    ''' <param name="p_Condition">Condition that we expect to be false</param>
    ''' <param name="p_Description">Description of the assertion</param>
    Sub IsFalse(p_Condition As Boolean, p_Description As String)

    ''' <summary>
    ''' Check boolean
    ''' </summary>
    ''' <param name="p_ExpectedValue">Expected value</param>
    ''' <param name="p_ActualValue">Actual value</param>
    ''' <param name="p_Description">Description of the assertion</param>
    Sub EqualBooleans(p_ExpectedValue As Boolean, p_ActualValue As Boolean, p_Description As String)

    ''' <summary>
    ''' Check integer
    ''' </summary>
    ''' <param name="p_ExpectedValue">Expected value</param>
    ''' <param name="p_ActualValue">Actual value</param>
    ''' <param name="p_Description">Description of the assertion</param>
    Sub EqualIntegers(p_ExpectedValue As Integer, p_ActualValue As Integer, p_Description As String)

    ''' <summary>
    ''' Check enum
    ''' </summary>
    ''' <param name="p_ExpectedValue">Expected value</param>
    ''' <param name="p_ActualValue">Actual value</param>
    ''' <param name="p_EnumType">Enum type</param>
    ''' <param name="p_Description">Description of the assertion</param>
    Sub EqualEnums(p_ExpectedValue As Integer, p_ActualValue As Integer, p_EnumType As Type, p_Description As String)

    ''' <summary>
    ''' Check double
    ''' </summary>
    ''' <param name="p_ExpectedValue">Expected value</param>
    ''' <param name="p_ActualValue">Actual value</param>
    ''' <param name="p_Description">Description of the assertion</param>
    ''' <param name="p_Tolerance">Tolerance (which we expect to match on a relative basis)</param>
    Sub EqualDoubles(p_ExpectedValue As Double, p_ActualValue As Double, p_Description As String,
        Optional p_Tolerance As Double = 0.0)

    ''' <summary>
    ''' Check that two ranges match
    ''' </summary>
    ''' <param name="p_ExpectedRange">Expected Excel range</param>
    ''' <param name="p_ActualRange">Actual Excel range</param>
    ''' <param name="p_Description">Description of the assertion</param>
    Sub EquivalentExcelRanges(p_ExpectedRange As Microsoft.Office.Interop.Excel.Range, p_ActualRange As Microsoft.Office.Interop.Excel.Range, p_Description As String)

    ''' <summary>
    ''' Check that objects are the same instance
    ''' </summary>
    ''' <param name="p_ExpectedObject">Expected object</param>
    ''' <param name="p_ActualObject">Actual object</param>
    ''' <param name="p_Description">Description of the assertion</param>
    Sub ReferenceEquality(p_ExpectedObject As Object, p_ActualObject As Object, p_Description As String)

    ''' <summary>
    ''' Report unexpected exception and check the rest of this method is not executed
    ''' </summary>
    ''' <param name="p_Exception">Exception that was thrown</param>
    Sub UnexpectedException(p_Exception As Exception)

End Interface

''' <summary>
''' Behaviour required from a test helper
''' </summary>
Public Interface ITestHelper

    ''' <summary>
    ''' Assertion interface
    ''' </summary>
    ReadOnly Property Assert As IAssert

    ''' <summary>
    ''' Microsoft Excel application
    ''' </summary>
    ReadOnly Property ExcelApplication As Microsoft.Office.Interop.Excel.Application

    ''' <summary>
    ''' Open test file
    ''' </summary>
    ''' <param name="p_FileName">File name</param>
    ''' <param name="p_WithSimulation">If true (default is false), file must contain a simulation</param>
    ''' <returns>Workbook object</returns>
    Function OpenTestFile(p_FileName As String, Optional p_WithSimulation As Boolean = False) _
        As Microsoft.Office.Interop.Excel.Workbook

End Interface

''' <summary>
''' Behaviour required from a collection of tests
''' </summary>
Public Interface ITestSet

    ''' <summary>
    ''' Get the named test as a delegate
    ''' </summary>
    ''' <param name="p_FunctionName">Name of the function (corresponding to the method)</param>
    ''' <returns>The delegate or nothing if the test isn't found</returns>
    Function GetTest(p_FunctionName As String) As SingleTest

    ''' <summary>
    ''' Get all tests in this class
    ''' </summary>
    ''' <returns>Array of all test names</returns>
    Function AllTests() As String()

    ''' <summary>
    ''' All tests must conform to the following signature
    ''' </summary>
    ''' <param name="p_TestHelper">Test helper class to provide useful opbjects ie Excel</param>
    Delegate Sub SingleTest(p_TestHelper As ITestHelper)

End Interface
