''' <summary>Families of copulas.</summary>
Public Enum CopulaClassification
    Archimedean = 0
    Elliptical = 1
    Empirical = 2
    ''' <summary>
    ''' Implicit from here: Coefficients is 3, AdditionalParameter 4, Archimedean1ParamOnly 5.
    ''' </summary>
    Coefficients
    AdditionalParameter
    Archimedean1ParamOnly
End Enum
