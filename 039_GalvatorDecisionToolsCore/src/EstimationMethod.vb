Public Enum EstimationMethod
    ' Note:  
    ' the xxx selections of MLE are the same as the general MLE selection but use the 
    ' standard MLE function with different z-parameterization.	
    Unknown = 0
    None = 1
    MLE = 2
    MLECorrectedForBias = 3
    ApproximateMLE = 4
    ModifiedMLE = 5
    Moments = 6
    ''' <summary>
    ''' LeastSquares is 8, not 7. No member holds 7, so these values are not contiguous.
    ''' </summary>
    LeastSquares = 8
    Predefined = 9
    PseudoMLE = 10
    ApproximatePseudoMLE = 11
    KendallTauInversion = 12
    HybridMLETauInversion = 13
End Enum
