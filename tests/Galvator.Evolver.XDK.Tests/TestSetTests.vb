Imports Microsoft.Office.Interop
Imports Galvator.Evolver.Testing
Imports Galvator.Risk.Testing

''' <summary>The Evolver test set (043) as the testing workbook runs it: tests found by name, run against the XDK,
''' outcomes written to a report workbook.</summary>
Public Class TestSetTests
    Implements IDisposable, ITestHelper

    Private ReadOnly m_Context As EvolverContext = NewContext()
    Private ReadOnly m_Library As Object = StartXdk(m_Context)
    Private ReadOnly m_Assert As New Assert_Excel(m_Context.ExcelApplication)

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Library.Free()
    End Sub

    Private ReadOnly Property Assert1 As IAssert Implements ITestHelper.Assert
        Get
            Return m_Assert
        End Get
    End Property

    Private ReadOnly Property ExcelApplication As Excel.Application Implements ITestHelper.ExcelApplication
        Get
            Return m_Context.ExcelApplication
        End Get
    End Property

    Private Function OpenTestFile(p_FileName As String, Optional p_WithSimulation As Boolean = False) As Excel.Workbook Implements ITestHelper.OpenTestFile
        Return m_Context.ExcelApplication.Workbooks.Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, p_FileName))
    End Function

    ' Runs the named tests and reports; the report's Tests sheet (rows: name, assertions failed).
    Private Function Run(ParamArray p_Tests() As String) As Excel.Worksheet
        Dim l_Set As New Galvator.Evolver.Testing.TestSet()
        m_Assert.Reset()
        For Each l_Name In p_Tests
            m_Assert.StartTest(l_Name)
            Try
                l_Set.GetTest(l_Name)(Me)
            Catch ex As Exception
                m_Assert.UnexpectedException(ex)
            End Try
            m_Assert.FinishTest()
        Next
        m_Assert.Report()
        Return m_Context.ExcelApplication.ActiveWorkbook.Worksheets("Tests")
    End Function

    <Fact>
    Public Sub TheTestSetFindsItsTestsAndRunsThemAgainstTheXdk()
        Dim l_All = New Galvator.Evolver.Testing.TestSet().AllTests()
        Assert.Equal(21, l_All.Length)
        Assert.Contains("Test_ModelWorkbook_Goal", l_All)
        m_Context.AddinWorkbook.SaveAs(Path.Combine(Path.GetTempPath(), "Evolver.xlam"))
        Dim l_Report = Run("Test_Evolver_AddIn", "Test_Evolver_DisplayAlerts")
        Assert.Equal("Test_Evolver_AddIn", l_Report.Range("A2").Value2)
        Assert.Equal(0.0, CDbl(l_Report.Range("B2").Value2))
        Assert.Equal(0.0, CDbl(l_Report.Range("B3").Value2))
        Assert.Equal(2.0, CDbl(l_Report.Range("B8").Value2))
    End Sub

    <Fact>
    Public Sub FailedAssertionsAndExceptionsAreReportedPerTest()
        ' The test file the goal test opens is not there: the test ends in an exception, recorded against it.
        Dim l_Report = Run("Test_ModelWorkbook_Goal")
        Assert.Equal(1.0, CDbl(l_Report.Range("B2").Value2))
        Assert.Equal(1.0, CDbl(l_Report.Range("B6").Value2))
        Dim l_Sheets = l_Report.Parent.Worksheets
        Assert.Equal("Exceptions", l_Sheets(l_Sheets.Count).Name)
    End Sub

End Class
