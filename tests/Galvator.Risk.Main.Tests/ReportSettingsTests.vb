''' <summary>Sensitivity report settings: defaults kept in the registry and the text a report or graph stores them as.</summary>
Public Class ReportSettingsTests

    <Fact>
    Public Sub SavedDefaultsAreReadByTheNextSettings()
        Dim l_Context As RiskContext = NewRiskContext()
        ' The True argument starts from factory values, as the DEFAULT_NUM_DIVISIONS check
        ' confirms.
        Dim l_Settings As New SensitivitySettings(l_Context, True)
        Assert.Equal(SensitivitySettings.DEFAULT_NUM_DIVISIONS, l_Settings.NumDivisions)
        l_Settings.NumDivisions = 7
        l_Settings.Statistic = DistributionStatistic.Mode
        l_Settings.SaveAsDefaults()
        ' Settings built with only the context read the defaults saved above. The equality check
        ' compares the whole object, so Statistic Mode must come back as well.
        Dim l_Read As New SensitivitySettings(l_Context)
        Assert.Equal(7, l_Read.NumDivisions)
        Assert.Equal(l_Settings, l_Read)
    End Sub

    <Fact>
    Public Sub PersistenceTextRoundTripsAndBadTextGivesNothing()
        Dim l_Settings As New SensitivitySettings(NewRiskContext(), True) With {.Percentile = 0.25, .GraphStatChangeSplitBars = False}
        ' Serializing and parsing gives an equal object, including the non-default Percentile of
        ' 0.25 and split-bars flag of False.
        Dim l_Copy = SensitivitySettings.CreateFromPersistenceString(l_Settings.SerializeToString())
        Assert.Equal(l_Settings, l_Copy)
        Assert.Equal(0.25, l_Copy.Percentile)
        ' Text that does not parse, such as "1,10" or blank text, yields Nothing rather than
        ' throwing.
        Assert.Null(SensitivitySettings.CreateFromPersistenceString("1,10"))
        Assert.Null(SensitivitySettings.CreateFromPersistenceString(""))
    End Sub

    <Fact>
    Public Sub OnlyMeanModeAndPercentileAreSensitivityStatistics()
        Dim l_Settings As New SensitivitySettings(NewRiskContext(), True)
        ' Median is refused even though it is a DistributionStatistic. A division count one above
        ' MAX_NUM_DIVISIONS is refused too.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() l_Settings.Statistic = DistributionStatistic.Median)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() l_Settings.NumDivisions = SensitivitySettings.MAX_NUM_DIVISIONS + 1)
    End Sub

End Class
