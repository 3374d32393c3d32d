''' <summary>Copula families; the values are the ones the fitting library takes. FirstCopula to LastCopula covers every type except None.</summary>
Public Enum CopulaType
    None = 0
    Clayton = 1
    Frank = 2
    Gaussian = 3
    Gumbel = 4
    t = 5
    ClaytonR = 6
    ClaytonRX = 7
    ClaytonRY = 8
    FrankRX = 9
    GumbelR = 10
    GumbelRX = 11
    GumbelRY = 12
    Empirical = 13
    FirstCopula = Clayton
    LastCopula = Empirical
    Archimedian
    CT_GrossData
    CT_MirrorModelX
    CT_MirrorModelXY
    CT_ReversedBivariateExtremeValues
    CT_ReversedClayton
    CT_ReversedFGM
    CT_ReversedFrank
    CT_ReversedGumbel
    CT_ReversedPlackett
    Cook_Johnson
    EmpiricalFull
    EmpiricalRaw
    Multivariate
End Enum
