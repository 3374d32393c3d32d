Public Enum CopulaType
    None
    Clayton
    Frank
    Gaussian
    Gumbel
    t ' Student's t
    ClaytonR ' Rotated
    ClaytonRX ' Rotated giving drop off in negative X
    ClaytonRY ' Rotated giving drop off in negative Y
    FrankRX ' Rotated giving drop off in negative X
    GumbelR ' Rotated
    GumbelRX ' Rotated
    GumbelRY ' Rotated
    Empirical
    ''' <summary>
    ''' FirstCopula and LastCopula alias Clayton and Empirical, so a loop between them covers
    ''' every copula and skips None.
    ''' </summary>
    FirstCopula = Clayton
    LastCopula = Empirical
End Enum
