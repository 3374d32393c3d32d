Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>The harness as the testing workbook's VBA reaches it, over a Risk context made behind the licence check.</summary>
Public Class TesterTests
    Implements IDisposable

    Shared Sub New()
        UseTestFolderAsSystemDirectory()
    End Sub

    ' What Risk's start leaves set (without its licence check), then the XDK library created by name and initialized
    ' with the application object, as the add-in's VBA does; then the harness's Main, as createTestingObject makes it.
    Private m_Library As Object

    Private Function NewMain(p_Workbook As Excel.Workbook) As Object
        g_DebugLog = New DebugLog(IO.Path.Combine(IO.Path.GetTempPath(), "risk-testing-tests.log"), LogEnabledState.Disabled)
        g_ExcelApplication = p_Workbook.Application
        g_Context = New RiskContext(p_Workbook, Nothing, g_DebugLog, New ProductVersion("8.9.0"))
        Dim l_App = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(RiskApplication))
        m_Library = Activator.CreateInstance(Type.GetType("Galvator.Risk.XDK.Library, Galvator.Risk.XDK8", True))
        m_Library.Initialize(l_App)
        Return Activator.CreateInstance(Type.GetType("Galvator.Risk.Testing.Main, Galvator.Risk.Testing", True))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Library?.Free()
        g_Context = Nothing
        g_ExcelApplication = Nothing
    End Sub

    <Fact>
    Public Sub MainCreatesTestersThatListTheirTests()
        Dim l_Workbook = NewAddinWorkbook()
        Dim l_Main = NewMain(l_Workbook)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Application.Workbooks.Add().Worksheets(1)
        l_Sheet.Range("B30").Value2 = "old"
        l_Main.CreateTester(True).UpdateListOfTests(l_Sheet.Range("B1"))
        Assert.Equal("Available Tests:", l_Sheet.Range("B1").Value2)
        Dim l_Names = Enumerable.Range(2, 179).Select(Function(r) CStr(l_Sheet.Range("B" & r).Value2)).ToList()
        ' 178 tests (186 less the 8 SRA ones), then one blanked cell below the list.
        Assert.Equal(178, l_Names.Where(Function(n) n IsNot Nothing).Distinct().Count())
        Assert.Contains("Test_RiskSimulationSettings_NumIterations", l_Names)
        Assert.DoesNotContain("Test_SRA_Simple", l_Names)
        Assert.Null(l_Sheet.Range("B180").Value2)
        l_Main.CreateSRATester(False).UpdateListOfTests(l_Sheet.Range("D1"))
        Dim l_SRA = CType(l_Sheet.Range("D2:D9").Value2, Object(,)).Cast(Of String)().ToList()
        Assert.Contains("Test_SRA_Simple", l_SRA)
        Assert.Equal(7, l_SRA.Where(Function(n) n.StartsWith("Test_SRA_CriticalIndex_")).Count())
        Assert.Null(l_Sheet.Range("D10").Value2)
    End Sub

    <Fact>
    Public Sub SelectedTestsStopAtTheLicenceCheckAndAreReportedInANewWorkbook()
        Dim l_Workbook = NewAddinWorkbook()
        Dim l_Tester = NewMain(l_Workbook).CreateTester(True)
        Dim l_Excel = l_Workbook.Application
        Dim l_Sheet As Excel.Worksheet = l_Excel.Workbooks.Add().Worksheets(1)
        ' Two areas: a padded name over a blank cell, and a second name over an unknown one (a box says so; not counted).
        l_Sheet.Range("A1").Value2 = "  Test_RiskProductInformation_Version "
        l_Sheet.Range("C1").Value2 = "Test_RiskProductInformation_Name"
        l_Sheet.Range("C2").Value2 = "test_riskproductinformation_name"
        l_Excel.Union(l_Sheet.Range("A1:A2"), l_Sheet.Range("C1:C2")).Select()
        Dim l_Shown As New List(Of String)
        Assert.Null(ClosingWindows(Sub() l_Tester.PerformSelectedTests(), l_Shown))
        Assert.Single(l_Shown)
        Dim l_Report As Excel.Workbook = l_Excel.ActiveWorkbook
        Dim l_Tests As Excel.Worksheet = l_Report.Worksheets("Tests")
        Assert.Equal("Test_RiskProductInformation_Version", l_Tests.Range("A2").Value2)
        Assert.Equal("Test_RiskProductInformation_Name", l_Tests.Range("A3").Value2)
        ' Each test's refusal is one failed assertion; the totals follow two empty rows.
        Assert.Equal(1.0, CDbl(l_Tests.Range("B2").Value2))
        Assert.Equal("Tests failed:", l_Tests.Range("A7").Value2)
        Assert.Equal(2.0, CDbl(l_Tests.Range("B7").Value2))
        Assert.Equal(2.0, CDbl(l_Tests.Range("B8").Value2))
        Dim l_Exceptions As Excel.Worksheet = l_Report.Worksheets("Exceptions")
        Assert.Equal("License not available to automate @RISK.", l_Exceptions.Range("C2").Value2)
        Assert.Equal("Test_RiskProductInformation_Name", l_Exceptions.Range("A3").Value2)
    End Sub

    <Fact>
    Public Sub AssertExcelCountsAFailingTestOnceAndEveryFailedAssertion()
        Dim l_Excel = NewAddinWorkbook().Application
        Dim l_Assert As New Assert_Excel(l_Excel)
        l_Assert.Reset()
        l_Assert.StartTest("One")
        l_Assert.EqualDoubles(1.0, 1.05, "within tolerance", 0.1)
        l_Assert.EqualDoubles(Double.NaN, Double.NaN, "NaN on both sides")
        l_Assert.EqualDoubles(Double.NaN, 1.0, "NaN on one side", 10)
        l_Assert.EqualStrings("abc", "ABC", "case-insensitive", False)
        l_Assert.EqualStrings("007", "7", "strings")
        l_Assert.FinishTest()
        l_Assert.StartTest("Two")
        l_Assert.TestException(GetType(ArgumentException), New ArgumentNullException("x"), "derived type passes")
        l_Assert.TestException(GetType(ArgumentException), Nothing, "none thrown")
        l_Assert.ReferenceEquality(Nothing, Nothing, "both Nothing")
        l_Assert.FinishTest()
        l_Assert.Report()
        Dim l_Report As Excel.Workbook = l_Excel.ActiveWorkbook
        Dim l_Tests As Excel.Worksheet = l_Report.Worksheets("Tests")
        Assert.Equal(2.0, CDbl(l_Tests.Range("B2").Value2))
        Assert.Equal(1.0, CDbl(l_Tests.Range("B3").Value2))
        Assert.Equal(3.0, CDbl(l_Tests.Range("B6").Value2))
        Assert.Equal(2.0, CDbl(l_Tests.Range("B7").Value2))
        Dim l_Failures As Excel.Worksheet = l_Report.Worksheets("Failures")
        Assert.EndsWith("NaN", l_Failures.Range("D2").Value2)
        ' Strings are written as text, so "007" keeps its zeros.
        Assert.EndsWith("007", l_Failures.Range("D3").Value2)
        Assert.Equal("none thrown", l_Failures.Range("B4").Value2)
        Assert.Null(l_Failures.Range("A5").Value2)
        ' No exception of a wrong type was met, so there is no Exceptions sheet.
        Assert.Equal(2, l_Report.Worksheets.Count)
    End Sub

End Class
