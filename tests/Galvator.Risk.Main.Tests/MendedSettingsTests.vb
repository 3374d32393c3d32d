''' <summary>Settings and lists the Risk add-in keeps between sessions, as the dialogs use them.</summary>
Public Class MendedSettingsTests

    <Fact>
    Public Sub ClearingSimulationSettingsRemovesTheMultipleCPUName()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Settings As New SimulationSettings(l_Context)
        l_Settings.NumIterations = 500
        l_Settings.SaveToWorkbook(l_Workbook, True)

        ' Saving with one changed value (500 iterations) puts settings names into the workbook.
        ' After clearing, every remaining name is collected so the check can confirm that the
        ' multiple-CPU name was removed too.
        SimulationSettings.ClearSettingsFromWorkbook(l_Workbook)
        Dim l_Left As New List(Of String)
        For Each l_Name As Microsoft.Office.Interop.Excel.Name In l_Workbook.Names
            l_Left.Add(l_Name.Name)
        Next
        Assert.DoesNotContain("RiskMultipleCPUSupportEnabled", l_Left)
    End Sub

    <Fact>
    Public Sub ScenarioSettingsReadFromTextSaveAsDefaultsAndCloneIndependently()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Source As New ScenarioSettings(l_Context, True)
        l_Source.Scenarios(0) = New ScenarioDefinition(True, 0.6, 1.0)
        ' The source's persistence string is parsed into a fresh object. If 0.6 later comes back
        ' through the defaults, both the parsing and SaveAsDefaults have carried the value.
        Dim l_Read As ScenarioSettings = ScenarioSettings.CreateFromPersistenceString(l_Context, l_Source.PersistenceString())
        Try
            l_Read.SaveAsDefaults()
            ' A settings object built with only the context reads the saved defaults, which is how
            ' the 0.6 just saved is observed.
            Assert.Equal(0.6, New ScenarioSettings(l_Context).Scenarios(0).LowerBound)
        Finally
            ' The Finally block saves factory settings as the defaults, even if the assertion
            ' fails, so later tests start from the same defaults.
            Call New ScenarioSettings(l_Context, True).SaveAsDefaults()
        End Try

        ' Both Clone and ICloneable.Clone must give an independent copy. Replacing a scenario in
        ' the copy leaves the original's entry as it was (lower bound 0, percentile), and the two
        ' objects compare unequal.
        Dim l_Copy As ScenarioSettings = l_Read.Clone()
        l_Copy.Scenarios(1) = New ScenarioDefinition(True, 0.1, 0.2)
        Assert.Equal(0.0, l_Read.Scenarios(1).LowerBound)
        Assert.NotEqual(l_Read, l_Copy)
        Dim l_Other As ScenarioSettings = CType(CType(l_Read, ICloneable).Clone(), ScenarioSettings)
        l_Other.Scenarios(2) = New ScenarioDefinition(False, 5, 10)
        Assert.True(l_Read.Scenarios(2).IsPercentile)
    End Sub

    <Fact>
    Public Sub WhatIfReportThresholdKeepsItsFraction()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Settings As New WhatIfAnalysisReportSettings(l_Context, True)
        l_Settings.InputsChangeThreshold = 0.25
        l_Settings.SaveToWorkbook(l_Workbook)
        ' The (context, workbook) constructor reads back exactly 0.25, so the fraction survives
        ' being stored in the workbook.
        Assert.Equal(0.25, New WhatIfAnalysisReportSettings(l_Context, l_Workbook).InputsChangeThreshold)
        Try
            l_Settings.SaveAsDefaults()
            Assert.Equal(0.25, New WhatIfAnalysisReportSettings(l_Context).InputsChangeThreshold)
        Finally
            ' Factory settings are put back as the defaults whether or not the assertion above
            ' passed.
            Call New WhatIfAnalysisReportSettings(l_Context, True).SaveAsDefaults()
        End Try
    End Sub

    <Fact>
    Public Sub TimeSeriesFitShiftKeepsItsFraction()
        Dim l_Context As RiskContext = NewRiskContext()
        ' The True argument starts from factory values. The Shift of 2.5 is then saved as the
        ' default and read back by the constructor without that argument.
        Dim l_Setup As New TSFittingSetup(l_Context, TSFittingSetup.FittingModeEnum.Normal, "Sales", Nothing, True) With {.Shift = 2.5}
        Try
            l_Setup.SaveAsDefaults()
            Assert.Equal(2.5, New TSFittingSetup(l_Context, TSFittingSetup.FittingModeEnum.Normal, "Sales", Nothing).Shift)
        Finally
            ' Factory settings are restored as the defaults so later tests are not affected by the
            ' 2.5 saved above.
            Call New TSFittingSetup(l_Context, TSFittingSetup.FittingModeEnum.Normal, "Sales", Nothing, True).SaveAsDefaults()
        End Try
    End Sub

    <Fact>
    Public Sub AnEmptiedFavouritesListStaysEmpty()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Defaults As String() = {"RiskNormal", "RiskTriang"}
        ' A fresh GUID in the value name keeps this run's list apart from anything stored by
        ' earlier runs, so nothing is stored under the name at first.
        Dim l_ValueName As String = "Favourites " & Guid.NewGuid().ToString("N")
        ' With nothing stored, the list opens as the two defaults. After both entries are removed,
        ' reopening must give an empty list rather than the defaults, so an emptied list is kept
        ' apart from one never saved.
        Dim l_List As New DistributionTypeList(l_Context, l_ValueName, False, 64, l_Defaults)
        Assert.Equal(l_Defaults, l_List.ToArray())
        l_List.Remove("RiskNormal")
        l_List.Remove("RiskTriang")
        Assert.Empty(New DistributionTypeList(l_Context, l_ValueName, False, 64, l_Defaults))
    End Sub

End Class
