''' <summary>
''' Classifies copula families as archimedean, elliptical or empirical.
''' </summary>
Public Enum CopulaClassification
    Archimedean
    Elliptical
    Empirical
End Enum
