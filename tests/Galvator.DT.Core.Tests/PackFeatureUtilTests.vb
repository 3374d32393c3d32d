''' <summary>
''' Checks how PackFeatureUtil maps editions, add-ins, permission flags and fitting licences onto
''' one another, using fixed cases whose expected flag sets must match exactly.
''' </summary>
Public Class PackFeatureUtilTests

    <Fact>
    Public Sub MapsEditionsToPacksAndAddinsToPermissionFlags()
        Assert.Equal(ProductPermissions.EnhancedMonteCarloPack Or ProductPermissions.EnhancedReportingPack Or ProductPermissions.EnhancedDistributionPack,
                     PackFeatureUtil.GetPackCodesIncludedInEdition(ProductEdition.Business))
        ' PrecisionTree is included by the decision analysis pack and by both DTS loyalty packs,
        ' and the result is exactly those three flags.
        Assert.Equal(ProductPermissions.DecisionAnalysisPack Or ProductPermissions.DTSProLoyaltyPack Or ProductPermissions.DTSIndLoyaltyPack,
                     PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(Product.PrecisionTree))
    End Sub

    <Fact>
    Public Sub EditionsOutsideBusinessAndEnterpriseHaveNoPacks()
        ' Standard maps to no flags at all, while Enterprise includes the optimization pack but no
        ' loyalty pack.
        Assert.Equal(CType(0, ProductPermissions), PackFeatureUtil.GetPackCodesIncludedInEdition(ProductEdition.Standard))
        Dim ent = PackFeatureUtil.GetPackCodesIncludedInEdition(ProductEdition.Enterprise)
        Assert.False(PackFeatureUtil.HasLoyaltyPack(ent))
        Assert.True(ent.HasFlag(ProductPermissions.OptimizationPack))
    End Sub

    <Theory>
    <InlineData(ProductPermissions.EnhancedDistributionPack, PackFeature.Copulas, True)>
    <InlineData(ProductPermissions.EnhancedDistributionPack, PackFeature.RISKOptimizer, False)>
    <InlineData(ProductPermissions.OptimizationPack, PackFeature.Evolver, True)>
    <InlineData(ProductPermissions.EnhancedSensitivityPack, PackFeature.TopRank, True)>
    <InlineData(ProductPermissions.AtRiskProLoyaltyPack, PackFeature.TimeSeries, False)>
    <InlineData(ProductPermissions.AtRiskIndLoyaltyPack, PackFeature.TimeSeries, True)>
    <InlineData(ProductPermissions.DTSProLoyaltyPack, PackFeature.ScheduleRiskAnalysis, False)>
    <InlineData(ProductPermissions.DTSIndLoyaltyPack, PackFeature.ScheduleRiskAnalysis, True)>
    <InlineData(ProductPermissions.None, PackFeature.Copulas, False)>
    Public Sub PackRangesAndLoyaltyRulesDecideEachFeature(p As ProductPermissions, f As PackFeature, allowed As Boolean)
        ' Pro loyalty packs refuse TimeSeries or ScheduleRiskAnalysis where the matching Ind pack
        ' allows it, the distribution pack allows Copulas but not RISKOptimizer, and None refuses
        ' Copulas.
        Assert.Equal(allowed, PackFeatureUtil.FeatureIsAllowedByPermissionFlags(p, f))
    End Sub

    <Fact>
    Public Sub OnlyBasicDistributionsAreFittedWithoutUnlimitedFitting()
        ' Without unlimited fitting, Normal may be fitted but Weibull may not; with unlimited
        ' fitting, Weibull is allowed too.
        Assert.True(PackFeatureUtil.DistributionIsLicensedForFitting(FitLib.DistributionType.Normal, False))
        Assert.False(PackFeatureUtil.DistributionIsLicensedForFitting(FitLib.DistributionType.Weibull, False))
        Assert.True(PackFeatureUtil.DistributionIsLicensedForFitting(FitLib.DistributionType.Weibull, True))
    End Sub
End Class
