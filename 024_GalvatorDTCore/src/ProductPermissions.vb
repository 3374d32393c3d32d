''' <summary>Permission flags of a licence: the packs it holds, loyalty packs and product limitations.</summary>
<Flags>
Public Enum ProductPermissions
    ''' <summary>
    ''' Each member is one distinct bit, so permissions combine with Or and are tested with And;
    ''' None is zero, so an And test against it is always zero.
    ''' </summary>
    None = 0
    EnhancedMonteCarloPack = &H1
    EnhancedReportingPack = &H2
    EnhancedDistributionPack = &H4
    EnhancedModelingPack = &H8
    DataAnalysisPack = &H10
    ScheduleRiskAnalysisPack = &H20
    DecisionAnalysisPack = &H40
    DeveloperPack = &H80
    OptimizationPack = &H100
    EnhancedPerformancePack = &H200
    EnhancedSensitivityPack = &H400
    AtRiskProLoyaltyPack = &H800
    AtRiskIndLoyaltyPack = &H1000
    DTSProLoyaltyPack = &H2000
    DTSIndLoyaltyPack = &H4000
    WatermarkGraphs = &H8000
    LimitedModelSize = &H10000
    CustomApplicationsAllowed = &H20000
    ''' <summary>
    ''' Unknown is bit 18, the highest flag defined here.
    ''' </summary>
    Unknown = &H40000
End Enum
