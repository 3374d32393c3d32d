''' <summary>
''' Ways to order copula fits: by name, AIC, BIC or average log-likelihood.
''' </summary>
Friend Enum CopulaFitRankingMethod
    Name = 0
    AIC = 1
    BIC = 2
    AvLogLikelihood = 3
End Enum
