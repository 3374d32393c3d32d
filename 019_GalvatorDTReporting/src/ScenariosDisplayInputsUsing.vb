''' <summary>
''' Automatic is -1, so ActualValues takes 0, the default of an unset field.
''' </summary>
Public Enum ScenariosDisplayInputsUsing
    Automatic = -1
    ActualValues
    PercentileValues
    InputSignificance
    All
End Enum
