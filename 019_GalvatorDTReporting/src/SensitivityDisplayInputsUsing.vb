''' <summary>
''' Automatic is -1, so RegressionCoefficients takes 0, the default of an unset field.
''' </summary>
Public Enum SensitivityDisplayInputsUsing
    Automatic = -1
    RegressionCoefficients
    RegressionMappedValues
    CorrelationCoefficients
    ChangeInOutputStatistic
    ContributionToVariance
    All
End Enum
