Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Galvator.Risk.XDK

''' <summary>
''' The main class for testing
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class Tester

#Region "Declarations"

    ''' <summary>
    ''' The field initializer runs at construction, so each tester keeps the application
    ''' instance current when it was created.
    ''' </summary>
    Private ReadOnly m_ExcelApplication As Application = XDK.Risk.ExcelApplication   ' Main Excel application
    Private ReadOnly m_Assert As IAssert     ' Desired assert reporting method
    Private ReadOnly m_TestSet As ITestSet   ' The set of tests
    Private ReadOnly m_TestHelper As ITestHelper

#End Region 'Declarations

#Region "Construction"

    ''' <summary>
    ''' Internal constructor, to be called only from the factory method in main class
    ''' </summary>
    ''' <param name="p_Assert">Desired assert mechanism for reporting</param>
    ''' <param name="p_TestSet">The set of tests</param>
    Friend Sub New(p_Assert As IAssert, p_TestSet As ITestSet)
        m_Assert = p_Assert
        m_TestSet = p_TestSet
        ' The helper gets the same assert object, so failures raised through the helper land
        ' in this tester's counters.
        m_TestHelper = New TestHelper(p_Assert)
    End Sub

#End Region 'Construction

#Region "Basic Infrastructure"

    ''' <summary>
    ''' Reserved for future versions
    ''' </summary>
    ''' <param name="param8">Reserved for future versions. Leave blank.</param>
    Public Sub Reserved(param8 As Integer)

    End Sub

    ''' <summary>
    ''' Gets a hash code value. See the documentation for the inherited GetHashCode 
    ''' method for more information.
    ''' </summary>
    ''' <returns>A 32-bit signed integer hash code.</returns>
    <ComVisibleAttribute(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    ''' <summary>
    ''' Returns a value that indicates whether this instance is equal to a specified object.
    ''' </summary>
    ''' <param name="obj">An object to compare with this instance.</param>
    ''' <returns>true if obj equals the type and value of this instance; otherwise, false.</returns>
    <ComVisibleAttribute(False)> _
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#End Region 'Basic Infrastructure

#Region "Tests execution"

    ''' <summary>
    ''' Call a method and report an error if exception is thrown
    ''' </summary>
    ''' <param name="p_MethodName">Name of the method to call</param>
    Private Sub CallMethod(p_MethodName As String)
        Dim test As ITestSet.SingleTest
        Try
            ' An unknown name shows a box and returns before StartTest. It is counted neither
            ' as performed nor as failed.
            test = m_TestSet.GetTest(p_MethodName)
        Catch ex As System.Collections.Generic.KeyNotFoundException
            MsgBox("Test """ & p_MethodName & """ not found!")
            Return
        End Try
        ' The catch below swallows test exceptions, so FinishTest runs and the test is counted
        ' even when it throws.
        m_Assert.StartTest(p_MethodName)
        Try
            test.Invoke(m_TestHelper)
        Catch ex As Exception
            m_Assert.UnexpectedException(ex)
        End Try
        m_Assert.FinishTest()
    End Sub

    ''' <summary>
    ''' Calls a specific test or tests (if invoked from the multiple cell selection)
    ''' </summary>
    Public Sub PerformSelectedTests()
        Dim selectedRange As Range
        Try
            ' Selection is an Object. A non-range selection, such as a chart, fails the
            ' conversion to Range and ends here.
            selectedRange = m_ExcelApplication.Selection
        Catch ex As Exception
            MsgBox("Invalid selection.")
            Return
        End Try
        Dim count = selectedRange.Cells.Count
        ' Confirmation is asked only above 1000 cells, since every cell's value is read and
        ' tried as a test name.
        If count > 1000 AndAlso MsgBox("The selected range has " & count & " cells. Are you sure to search entire range for tests?", vbYesNo) = vbNo Then
            Return
        End If
        ' Counters are reset only once the selection is accepted, so a cancelled run leaves
        ' the previous totals intact.
        m_Assert.Reset()
        For Each area As Range In selectedRange.Areas
            Dim value As Object = area.Value2
            ' Value2 is a scalar for a single cell and a 2-D array for larger areas. The
            ' scalar is wrapped as 1x1 so both shapes loop alike, row by row, area by area.
            For Each item In If(TryCast(value, Object(,)), {{value}})
                ' An empty cell gives Nothing and is skipped. A numeric cell is looked up by
                ' its text.
                Dim testName = CStr(item)
                If Not String.IsNullOrWhiteSpace(testName) Then
                    ' Trimming lets padded names match. A name listed twice runs twice and is
                    ' counted twice.
                    testName = testName.Trim()
                    CallMethod(testName)
                End If
            Next
        Next
        m_Assert.Report()
    End Sub

    ''' <summary>
    ''' Performs all the tests
    ''' </summary>
    Public Sub PerformAllTests()
        m_Assert.Reset()
        ' Tests run in the order AllTests returns them, and Report runs only after the last
        ' one.
        For Each test In m_TestSet.AllTests()
            CallMethod(test)
        Next
        m_Assert.Report()
    End Sub

    ''' <summary>
    ''' Updates list of tests on the sheet (under selected header)
    ''' </summary>
    ''' <param name="p_HeaderCell">The header cell</param>
    Public Sub UpdateListOfTests(p_HeaderCell As Range)
        p_HeaderCell.Value2 = "Available Tests:"
        Dim allTests = m_TestSet.AllTests()
        Dim count = allTests.Length
        ' The array has one row more than there are tests. With 3 tests it writes 4 rows under
        ' the header, and the extra Nothing blanks the cell just below the list.
        Dim values As Object(,) = New String(count, 0) {}
        For i = 0 To count - 1
            values(i, 0) = allTests(i)
        Next
        values(count, 0) = Nothing
        ' Offset(1) starts the list in the row below the header.
        p_HeaderCell.Offset(1).Resize(count + 1).Value2 = values
    End Sub

#End Region 'Tests execution

End Class

''' <summary>
''' The main class for testing
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class SRATester

#Region "Declarations"

    ''' <summary>
    ''' This mirrors Tester but is built by CreateSRATester around the SRA test set. A change to
    ''' one class's behaviour must be made in the other too.
    ''' </summary>
    Private ReadOnly m_ExcelApplication As Application = XDK.Risk.ExcelApplication   ' Main Excel application
    Private ReadOnly m_Assert As IAssert     ' Desired assert reporting method
    Private ReadOnly m_TestSet As ITestSet   ' The set of tests
    Private ReadOnly m_TestHelper As ITestHelper


#End Region 'Declarations

#Region "Construction"

    ''' <summary>
    ''' Internal constructor, to be called only from the factory method in main class
    ''' </summary>
    ''' <param name="p_Assert">Desired assert mechanism for reporting</param>
    ''' <param name="p_TestSet">The set of tests</param>
    Friend Sub New(p_Assert As IAssert, p_TestSet As ITestSet)
        m_Assert = p_Assert
        m_TestSet = p_TestSet
        m_TestHelper = New TestHelper(p_Assert)
    End Sub

#End Region 'Construction

#Region "Basic Infrastructure"

    ''' <summary>
    ''' Reserved for future versions
    ''' </summary>
    ''' <param name="param8">Reserved for future versions. Leave blank.</param>
    Public Sub Reserved(param8 As Integer)

    End Sub

    ''' <summary>
    ''' Gets a hash code value. See the documentation for the inherited GetHashCode 
    ''' method for more information.
    ''' </summary>
    ''' <returns>A 32-bit signed integer hash code.</returns>
    <ComVisibleAttribute(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    ''' <summary>
    ''' Returns a value that indicates whether this instance is equal to a specified object.
    ''' </summary>
    ''' <param name="obj">An object to compare with this instance.</param>
    ''' <returns>true if obj equals the type and value of this instance; otherwise, false.</returns>
    <ComVisibleAttribute(False)> _
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#End Region 'Basic Infrastructure

#Region "Tests execution"

    ''' <summary>
    ''' Call a method and report an error if exception is thrown
    ''' </summary>
    ''' <param name="p_MethodName">Name of the method to call</param>
    Private Sub CallMethod(p_MethodName As String)
        Dim test As ITestSet.SingleTest
        Try
            ' As in Tester, an unknown name is skipped without touching the counters.
            test = m_TestSet.GetTest(p_MethodName)
        Catch ex As System.Collections.Generic.KeyNotFoundException
            MsgBox("Test """ & p_MethodName & """ not found!")
            Return
        End Try
        m_Assert.StartTest(p_MethodName)
        Try
            test.Invoke(m_TestHelper)
        Catch ex As Exception
            m_Assert.UnexpectedException(ex)
        End Try
        m_Assert.FinishTest()
    End Sub

    ''' <summary>
    ''' Calls a specific test or tests (if invoked from the multiple cell selection)
    ''' </summary>
    Public Sub PerformSelectedTests()
        Dim selectedRange As Range
        Try
            selectedRange = m_ExcelApplication.Selection
        Catch ex As Exception
            MsgBox("Invalid selection.")
            Return
        End Try
        Dim count = selectedRange.Cells.Count
        If count > 1000 AndAlso MsgBox("The selected range has " & count & " cells. Are you sure to search entire range for tests?", vbYesNo) = vbNo Then
            Return
        End If
        m_Assert.Reset()
        For Each area As Range In selectedRange.Areas
            Dim value As Object = area.Value2
            ' A single cell's scalar is wrapped as 1x1 so it loops like a multi-cell area.
            For Each item In If(TryCast(value, Object(,)), {{value}})
                Dim testName = CStr(item)
                If Not String.IsNullOrWhiteSpace(testName) Then
                    testName = testName.Trim()
                    CallMethod(testName)
                End If
            Next
        Next
        m_Assert.Report()
    End Sub

    ''' <summary>
    ''' Performs all the tests
    ''' </summary>
    Public Sub PerformAllTests()
        m_Assert.Reset()
        For Each test In m_TestSet.AllTests()
            CallMethod(test)
        Next
        m_Assert.Report()
    End Sub

    ''' <summary>
    ''' Updates list of tests on the sheet (under selected header)
    ''' </summary>
    ''' <param name="p_HeaderCell">The header cell</param>
    Public Sub UpdateListOfTests(p_HeaderCell As Range)
        p_HeaderCell.Value2 = "Available Tests:"
        Dim allTests = m_TestSet.AllTests()
        Dim count = allTests.Length
        Dim values As Object(,) = New String(count, 0) {}
        For i = 0 To count - 1
            values(i, 0) = allTests(i)
        Next
        values(count, 0) = Nothing
        p_HeaderCell.Offset(1).Resize(count + 1).Value2 = values
    End Sub

#End Region 'Tests execution

End Class
