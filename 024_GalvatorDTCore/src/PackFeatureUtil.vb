' Decides which product features a set of license permission flags unlocks, and answers the
' reverse questions: which packs an edition includes and which flags grant a given add-in.
' FeatureIsAllowedByPermissionFlags is the core test. GetPermissionFlagsThatIncludeAddin runs it
' once per permission flag, and an instance wrapper exposes that to COM clients. Smaller helpers
' limit distribution fitting to a basic set unless fitting is unlimited, and detect any loyalty
' pack.
Imports System.Runtime.InteropServices
Imports FitLib

''' <summary>
''' Shared members are not part of a COM class interface, so GetPermissionFlagsThatIncludeAddin_COM,
''' the only instance method, is what COM clients reach through this dual interface.
''' </summary>
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class PackFeatureUtil

    <ComVisible(False)>
    Public Shared Function FeatureIsAllowedByPermissionFlags(
        ByVal p_Permissions As ProductPermissions, ByVal p_Feature As PackFeature) As Boolean

        ' Bounds are inclusive: permissions holding EnhancedMonteCarloPack give True for
        ' RiskTriang itself. The branches test independent flags, so a combined permission value
        ' can pass any of them.
        If p_Permissions.HasFlag(ProductPermissions.EnhancedMonteCarloPack) AndAlso
            p_Feature >= PackFeature.RiskLognormal2 AndAlso
            p_Feature <= PackFeature.RiskTriang Then

            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.EnhancedReportingPack) AndAlso
            p_Feature >= PackFeature.MICROSOFTPOWERPOINT AndAlso
            p_Feature <= PackFeature.WrapText Then

            '   enhanced reporting
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.EnhancedDistributionPack) AndAlso
            p_Feature >= PackFeature.DistributionFitting AndAlso
            p_Feature <= PackFeature.Multivariate Then

            '   enhanced distribution
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.EnhancedModelingPack) AndAlso
            p_Feature >= PackFeature.ExcelSolver AndAlso
            p_Feature <= PackFeature.RiskSolver Then

            '   enhanced modeling
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.DataAnalysisPack) AndAlso
            (p_Feature = PackFeature.StatTools OrElse
             p_Feature = PackFeature.NeuralTools OrElse
             p_Feature = PackFeature.DataViewer) Then

            '   data analysis
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.ScheduleRiskAnalysisPack) AndAlso
            p_Feature = PackFeature.ScheduleRiskAnalysis Then

            '   schedule
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.DecisionAnalysisPack) AndAlso
            p_Feature = PackFeature.PrecisionTree Then

            '   dtree
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.DeveloperPack) AndAlso
            p_Feature = PackFeature.AtRiskXDK Then

            '   dev pack
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.OptimizationPack) AndAlso
            (p_Feature = PackFeature.Evolver OrElse
             p_Feature >= PackFeature.RISKOptimizer AndAlso p_Feature <= PackFeature.OptimizerSchedule) Then

            '   optimizer feats
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.EnhancedPerformancePack) AndAlso
            p_Feature = PackFeature.UnlimitedCPUs Then

            '   enhanced performance
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.EnhancedSensitivityPack) AndAlso
            (p_Feature = PackFeature.TopRank OrElse
             p_Feature >= PackFeature.AdvancedSensitivityAnalysis AndAlso p_Feature <= PackFeature.SmartSensitivityAnalysis) Then

            '   enhanced sensitivity
            Return True

        ElseIf p_Permissions.HasFlag(ProductPermissions.AtRiskProLoyaltyPack) _
        OrElse p_Permissions.HasFlag(ProductPermissions.AtRiskIndLoyaltyPack) _
        OrElse p_Permissions.HasFlag(ProductPermissions.DTSProLoyaltyPack) _
        OrElse p_Permissions.HasFlag(ProductPermissions.DTSIndLoyaltyPack) Then

            '   enterprise feature test
            Select Case p_Feature

                '   risk 5.x features

                Case PackFeature.MultipleSimulations,
                    PackFeature.Macros,
                    PackFeature.UnlimitedRandomNumberGenerators,
                    PackFeature.StressAnalysis,
                    PackFeature.SummaryBoxPlots,
                    PackFeature.SummaryLetterValueGraphs,
                    PackFeature.SixSigma,
                    PackFeature.TemplateSheets,
                    PackFeature.UnlimitedFitting,
                    PackFeature.PredefinedDistributions,
                    PackFeature.DistributionArtist,
                    PackFeature.RiskCompound,
                    PackFeature.RiskSplice,
                    PackFeature.Copulas,
                    PackFeature.DataViewer,
                    PackFeature.AtRiskXDK,
                    PackFeature.GoalSeek,
                    PackFeature.AdvancedSensitivityAnalysis,
                    PackFeature.ScenarioAnalysis_TornadoGraphs,
                    PackFeature.ScatterPlots,
                    PackFeature.SpiderGraphs,
                    PackFeature.SensitivityAnalysis_RegressionMappedValues,
                    PackFeature.SensitivityAnalysis_ContributionToVariance,
                    PackFeature.TornadoGraphs_SplittedBars,
                    PackFeature.SmartSensitivityAnalysis

                    ' Features missing from this list do not return False here; they fall through
                    ' to the extra loyalty checks below.
                    Return True

            End Select
        End If

        ' Independent loyalty holders get these features on top of the shared loyalty list; Pro
        ' holders do not.
        If p_Permissions.HasFlag(ProductPermissions.AtRiskIndLoyaltyPack) _
        OrElse p_Permissions.HasFlag(ProductPermissions.DTSIndLoyaltyPack) Then

            '   present in 'enterprise' pack but not in 'business pro'
            '   '@RISK for Project Ind loyalty holders can use these featured
            Select Case p_Feature
                Case PackFeature.TimeSeries,
                    PackFeature.RISKOptimizer,
                    PackFeature.UnlimitedCPUs

                    Return True
            End Select
        End If

        If p_Permissions.HasFlag(ProductPermissions.DTSProLoyaltyPack) _
        OrElse p_Permissions.HasFlag(ProductPermissions.DTSIndLoyaltyPack) Then

            '   DTS Pro
            Select Case p_Feature

                ' Either DTS loyalty pack grants these whole products.
                Case PackFeature.PrecisionTree,
                    PackFeature.StatTools,
                    PackFeature.NeuralTools,
                    PackFeature.Evolver,
                    PackFeature.TopRank

                    Return True

                ' This returns directly, so DTS Pro alone gets False here even though the shared
                ' check at the end is never reached.
                Case PackFeature.ScheduleRiskAnalysis

                    '   DTS ind users get features from All Products
                    Return p_Permissions.HasFlag(ProductPermissions.DTSIndLoyaltyPack)

            End Select
        End If

        ' Reached when no pack and no loyalty rule grants the feature.
        Return False

    End Function
    <ComVisible(False)>
    Public Shared Function GetPackCodesIncludedInEdition(p_Edition As ProductEdition) _
    As ProductPermissions

        ' Starts empty, so any edition other than Business or Enterprise includes no packs.
        Dim p As ProductPermissions = 0

        Select Case p_Edition

            Case ProductEdition.Business

                ' Business includes 3 packs; Enterprise below includes these 3 plus 8 more, 11 in
                ' total.
                p = _
                    ProductPermissions.EnhancedMonteCarloPack Or
                    ProductPermissions.EnhancedReportingPack Or
                    ProductPermissions.EnhancedDistributionPack

            Case ProductEdition.Enterprise

                p = _
                    ProductPermissions.EnhancedMonteCarloPack Or
                    ProductPermissions.EnhancedReportingPack Or
                    ProductPermissions.EnhancedDistributionPack Or
                    ProductPermissions.EnhancedModelingPack Or
                    ProductPermissions.DataAnalysisPack Or
                    ProductPermissions.ScheduleRiskAnalysisPack Or
                    ProductPermissions.DecisionAnalysisPack Or
                    ProductPermissions.DeveloperPack Or
                    ProductPermissions.OptimizationPack Or
                    ProductPermissions.EnhancedPerformancePack Or
                    ProductPermissions.EnhancedSensitivityPack

        End Select

        Return p

    End Function
    <ComVisible(False)>
    Public Shared Function GetPermissionFlagsThatIncludeAddin(ByVal p_Addin As Product) As ProductPermissions

        ' The result is built by OR-ing together every single permission value that, tested alone,
        ' grants the add-in.
        GetPermissionFlagsThatIncludeAddin = 0

        For Each _flg As ProductPermissions In [Enum].GetValues(GetType(ProductPermissions))

            ' The Product value is passed where a PackFeature is expected, so the match is made on
            ' the underlying number. An add-in equal to PackFeature.PrecisionTree, for example,
            ' gets DecisionAnalysisPack, DTSProLoyaltyPack and DTSIndLoyaltyPack OR-ed in.
            If FeatureIsAllowedByPermissionFlags(_flg, p_Addin) Then

                '   this one is licensed for p_Addin
                GetPermissionFlagsThatIncludeAddin = GetPermissionFlagsThatIncludeAddin Or _flg

            End If

        Next

    End Function
    ''' <summary>
    ''' Takes and returns plain Integers so COM clients need neither enum; the Integer converts
    ''' implicitly to Product on the way in, and the flags are cast back on the way out.
    ''' </summary>
    Public Function GetPermissionFlagsThatIncludeAddin_COM(ByVal p_Addin As Integer) As Integer
        GetPermissionFlagsThatIncludeAddin_COM = CInt(GetPermissionFlagsThatIncludeAddin(p_Addin))
    End Function
    ''' <summary>
    ''' Unlimited fitting allows every distribution; otherwise only the eight basic types listed
    ''' below are allowed.
    ''' </summary>
    Public Shared Function DistributionIsLicensedForFitting(ByVal p_DistributionType As DistributionType, ByVal p_UnlimitedFitting As Boolean) As Boolean

        If p_UnlimitedFitting Then

            Return True

        End If

        Select Case p_DistributionType
            Case DistributionType.Binomial,
                DistributionType.Expon,
                DistributionType.Lognorm,
                DistributionType.Lognorm2,
                DistributionType.Normal,
                DistributionType.Pert,
                DistributionType.Poisson,
                DistributionType.Uniform

                Return True

        End Select
        Return False

    End Function
    ''' <summary>
    ''' Checks the same four loyalty flags as the loyalty branch of
    ''' FeatureIsAllowedByPermissionFlags. It uses Or rather than OrElse, so all four are evaluated.
    ''' </summary>
    Public Shared Function HasLoyaltyPack(ByVal p_Permissions As ProductPermissions) As Boolean

        Return p_Permissions.HasFlag(ProductPermissions.AtRiskProLoyaltyPack) _
        Or p_Permissions.HasFlag(ProductPermissions.AtRiskIndLoyaltyPack) _
        Or p_Permissions.HasFlag(ProductPermissions.DTSProLoyaltyPack) _
        Or p_Permissions.HasFlag(ProductPermissions.DTSIndLoyaltyPack)

    End Function

End Class
