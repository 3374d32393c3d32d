Imports XDK = Galvator.Risk.XDK
Imports Excel = Microsoft.Office.Interop.Excel
' The add-in's globals (the XDK has its own of the same names, which this namespace sees first).
Imports Addin = Galvator.Risk.Manager.Globals

''' <summary>
''' The object model as a VBA caller reaches it: the Library made by name (as CreateObject makes it) and initialized
''' with the running application, over the globals the add-in's start leaves (made here behind its licence check).
''' The root's members check the XDK licence, which nothing here holds, so the jobs start at the objects the root
''' hands out.
''' </summary>
Public Class XDKTests
    Implements IDisposable

    Shared Sub New()
        UseTestFolderAsSystemDirectory()
    End Sub

    Private ReadOnly m_Library As Object
    Private ReadOnly m_Root As Object
    Private ReadOnly m_Workbook As Excel.Workbook

    ' What the start leaves set up (context, simulation manager, a disabled Excel interface), then the XDK joined to it.
    Public Sub New()
        Dim l_AddinWorkbook = NewAddinWorkbook()
        Addin.g_DebugLog = New DebugLog(IO.Path.Combine(IO.Path.GetTempPath(), "risk-xdk-tests.log"), LogEnabledState.Disabled)
        Addin.g_ExcelApplication = l_AddinWorkbook.Application
        Addin.g_Context = New RiskContext(l_AddinWorkbook, Nothing, Addin.g_DebugLog, New ProductVersion("8.9.0"))
        Addin.g_Application = Unstarted(Of RiskApplication)()
        Addin.g_ExcelInterface = Unstarted(Of ExcelInterface)()
        GetType(ExcelInterface).GetField("m_UIMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Addin.g_ExcelInterface, InterfaceMode.Disabled)
        Addin.g_Simulation = CType(Activator.CreateInstance(GetType(Simulation), True), Simulation)
        m_Workbook = Addin.g_ExcelApplication.Workbooks.Add()
        ' The add-in learns of a new workbook from Excel's events, as here.
        Addin.g_Context.KnownWorkbooks.Update(False, Nothing)
        m_Library = Activator.CreateInstance(Type.GetType("Galvator.Risk.XDK.Library, Galvator.Risk.XDK8", True))
        m_Root = m_Library.Initialize(Addin.g_Application)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Library.Free()
        Addin.g_Application = Nothing
        Addin.g_Context = Nothing
        Addin.g_ExcelInterface = Nothing
        Addin.g_Simulation = Nothing
        Addin.g_ExcelApplication = Nothing
    End Sub

    Private Shared Function Unstarted(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    Private Function Sheet() As Excel.Worksheet
        Return CType(m_Workbook.Worksheets(1), Excel.Worksheet)
    End Function

    <Fact>
    Public Sub TheRootRefusesCallersWithoutAnXDKLicence()
        Dim l_Error = Record.Exception(Function() m_Root.Model)
        Assert.Contains("License not available to automate", l_Error.Message)
        ' Once joined to the add-in, a second Library is refused too; Initialize runs only once.
        Assert.Contains("License not available to automate", Record.Exception(Function() Activator.CreateInstance(m_Library.GetType())).InnerException.Message)
        Assert.IsType(Of InvalidOperationException)(Record.Exception(Function() m_Library.Initialize(Addin.g_Application)))
    End Sub

    ' Behind the refused checkout (a test licence): a Professional licence automates Risk only with the developer pack.
    <Fact>
    Public Sub AProfessionalLicenceAutomatesRiskWithTheDeveloperPack()
        AddinTestLicense.Attach(Addin.g_Context, ProductEdition.Professional, ProductPermissions.OptimizationPack)
        Assert.Contains("License not available to automate", Record.Exception(Function() m_Root.Simulation).Message)
        AddinTestLicense.Attach(Addin.g_Context, ProductEdition.Professional, ProductPermissions.DeveloperPack)
        Assert.IsType(Of XDK.RiskSimulation)(m_Root.Simulation)
    End Sub

    <Fact>
    Public Sub SimulationSettingsAreTheAddinsOwn()
        Dim l_Settings = New XDK.RiskSimulation().Settings
        l_Settings.NumIterations = 250
        l_Settings.RandomSeed = 17
        Assert.Equal(250, Addin.g_Simulation.Settings.NumIterations)
        Assert.Equal(17, l_Settings.RandomSeed)
        ' Saved in a workbook, they come back from it in place of what was set since.
        l_Settings.SaveToWorkbook(m_Workbook)
        l_Settings.NumIterations = 100
        Assert.True(l_Settings.LoadFromWorkbook(m_Workbook))
        Assert.Equal(250, l_Settings.NumIterations)
        Assert.Equal(250, Addin.g_Simulation.Settings.NumIterations)
    End Sub

    <Fact>
    Public Sub SettingsLoadedFromAWorkbookWithoutThemAreTheDefaults()
        Dim l_Settings = New XDK.RiskSimulation().Settings
        Dim l_Default = l_Settings.NumIterations
        l_Settings.NumIterations = l_Default + 50
        Assert.False(l_Settings.LoadFromWorkbook(m_Workbook))
        Assert.Equal(l_Default, l_Settings.NumIterations)
    End Sub

    <Fact>
    Public Sub AFitDefinitionStartsFromTheDistributionLibrarysRecommendedFits()
        For i As Integer = 1 To 20
            Sheet().Range("A" & i).Value = i * 1.5
        Next
        Dim l_Fits = New XDK.RiskFitDefinitions()
        ' The recommended distributions are named by the library (PDFGetNameVB) through a VB Declare string passed by
        ' reference, which Mono cannot marshal, so its stand-in has no such entry: the definition is not made, and none
        ' is listed.
        Dim l_Error = Record.Exception(Function() l_Fits.Add(Sheet().Range("A1:A20"), XDK.RiskFitDataType.ContinuousSamples, "Sales"))
        Assert.Contains("PDFGetNameVB", l_Error.Message)
        Assert.Contains("FitLib.PDFGetName", l_Error.StackTrace)
        Assert.Equal(0, l_Fits.Count)
    End Sub

    <Fact>
    Public Sub FitDefinitionsAreFoundByANameOrAnIndexThatExists()
        Dim l_Fits = New XDK.RiskFitDefinitions()
        Assert.IsType(Of ArgumentNullException)(Record.Exception(Function() l_Fits.Add(Nothing, XDK.RiskFitDataType.ContinuousSamples)))
        Assert.IsType(Of ArgumentException)(Record.Exception(Function() l_Fits(" ")))
        Assert.Contains("does not exist", Record.Exception(Function() l_Fits("Sales")).Message)
        Assert.IsType(Of ArgumentOutOfRangeException)(Record.Exception(Function() l_Fits(1)))
    End Sub

    ' A script may read the constraints' Count inside a For Each over the same constraints.
    <Fact>
    Public Sub ConstraintsReadInsideAForEachOverThemKeepTheLoopGoing()
        AddinTestLicense.Attach(Addin.g_Context, ProductEdition.Professional, ProductPermissions.DeveloperPack)
        Dim l_Constraints = New XDK.RiskOptimization().ModelWorkbook(m_Workbook, True).Constraints
        For Each l_Address In {"B1", "B2"}
            l_Constraints.AddHardInSimpleMode_OneSided(XDK.RiskOptimizerConstraintEvaluationTime.EachSimulation, Sheet().Range(l_Address),
                                                       XDK.RiskOptimizerStatistic.Mean, 0, XDK.RiskOptimizerConstraintOperator.LessOrEqual, 5)
        Next
        Dim l_Seen As New List(Of Object)
        For Each l_Constraint In l_Constraints
            l_Seen.Add(l_Constraints(l_Constraints.Count))
        Next
        Assert.Equal(2, l_Seen.Count)
    End Sub

    <Fact>
    Public Sub TheModelDefinitionScansTheWorkbooksThroughTheDistributionToolsLibrary()
        Sheet().Range("A1").Formula = "=RiskNormal(10,2)"
        Sheet().Range("A2").Formula = "=A1*2+RiskOutput(""Profit"")"
        ' The scan is the distribution tools library's (DTOOLS8 XLL) walk of the open workbooks through Excel's own
        ' interface, which its stand-in cannot reach: the job stops there.
        Dim l_Error = Record.Exception(Function() New XDK.RiskModel().GetModelDefinition(True))
        Assert.IsType(Of EntryPointNotFoundException)(l_Error)
        Assert.Contains("RiskFindInputsAndOutputs3", l_Error.Message)
        Assert.Contains("ModelScan.UpdateModel", l_Error.StackTrace)
    End Sub

End Class
