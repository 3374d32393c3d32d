''' <summary>Advanced analysis and graph settings that Risk keeps in the model workbook between sessions.</summary>
Public Class AnalysisSettingsPersistenceTests

    <Fact>
    Public Sub SensitivitySetupWithoutCellToMonitorSavesActualChangeAsFractionOfBase()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Cell = l_Workbook.Worksheets(1).Range("B2")
        l_Cell.Value2 = 200
        Dim l_Group As New AdvSensitivityAnalysisSetup.InputGroup(l_Context) With {
            .Ranges = {l_Cell},
            .InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput,
            .BaseValue = 200,
            .VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.ActualChangeFromBaseValue,
            .VariationMinimum = -20, .VariationMaximum = 20, .NumSteps = 3}
        l_Group.SingleInputs.Add(New AdvSensitivityAnalysisSetup.AnalysisInput With {.Cell = l_Cell, .Enabled = True})
        ' No cell to monitor chosen yet.
        Dim l_Setup As New AdvSensitivityAnalysisSetup(l_Context)
        l_Setup.Inputs.Add(l_Group)
        l_Setup.SaveSettings(l_Workbook)

        ' The legacy sheet's first input row holds the percent changes from column 29 on:
        ' -20, 0 and +20 from a base of 200.
        Dim l_Legacy = l_Workbook.Worksheets("senseInfo")
        Dim l_Percents = {29, 30, 31}.Select(Function(c) CDbl(CStr(l_Legacy.Cells(5, c).Value2).TrimStart("'"c))).ToArray()
        Assert.Equal({-0.1, 0.0, 0.1}, l_Percents)
    End Sub

    <Fact>
    Public Sub GoalSeekSettingsWithAnUnreadableVersionAreNotReportedAsLoaded()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Sheet = l_Workbook.Worksheets.Add()
        l_Sheet.Name = "goalSeekInfo"
        ' The version header is there, its value cell below is empty.
        l_Sheet.Range("A1").Value2 = "RecommendedVersion"
        Dim l_Loaded As Boolean = True
        Dim l_Setup As New GoalSeekAnalysisSetup(l_Context, l_Workbook, l_Loaded)
        Assert.False(l_Loaded)
    End Sub

    <Fact>
    Public Sub GraphIsSerializedAgainOnlyWhenItsCurvesChanged()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Sheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        Dim l_Manager As New CurveGraphManager(l_Context)
        l_Manager.Curves.Add(New DynamicModelReference(l_Sheet.Range("C3"), SimulatedResultReferenceType.SimulatedOutput, 1, 0))
        l_Manager.MarkSerializationBaseline()
        ' The same curves, in a new list.
        Assert.Null(l_Manager.SerializeGraph())
        l_Manager.Curves.Add(New DynamicModelReference(l_Sheet.Range("C4"), SimulatedResultReferenceType.SimulatedOutput, 1, 0))
        Dim l_Changed = l_Manager.SerializeGraph()
        Assert.NotNull(l_Changed)
        Assert.Equal(2, l_Changed.CurveReferences.Count)
    End Sub

    ''' <summary>A graph manager whose serialization holds only its curve references.</summary>
    Private Class CurveGraphManager
        Inherits GraphManager

        Public ReadOnly Curves As New List(Of DynamicModelReference)

        Public Sub New(p_Context As RiskContext)
            MyBase.New(p_Context, False, True)
        End Sub

        Protected Overrides Sub UpdateGraph()
        End Sub

        Protected Overrides Function ConstructSerializedGraph() As SerializedGraph
            Return New SerializedGraph("options", "graph", New List(Of DynamicModelReference)(Curves))
        End Function
    End Class

End Class
