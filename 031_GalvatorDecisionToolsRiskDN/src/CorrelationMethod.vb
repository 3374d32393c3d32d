''' <summary>
''' Chooses how correlations are specified: by a matrix (0) or by a copula (1).
''' </summary>
Friend Enum CorrelationMethod
    Matrix = 0
    Copula = 1
End Enum
