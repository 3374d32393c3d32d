Public Enum CopulaClassification
    Archimedean
    Elliptical
    Empirical
End Enum
''' <summary>
''' If there is any question about which members of this enum are 
''' DLL entry points, Filters.txt should be consulted to be sure.
''' </summary>
Public Enum CopulaType
    ''' <summary>
    ''' Members after None take implicit values, ending at GumbelRY = 12, so Empirical's explicit 13
    ''' leaves no gap. Inserting a member above Empirical would give GumbelRY 13 as well,
    ''' duplicating Empirical.
    ''' </summary>
    None = 0
    Clayton
    Frank
    Gaussian
    Gumbel
    t              ' Note that 1-parameter t-copula, with the degrees of freedom 
    ' a variable, is always type t; 1-parameter t-copula, with the 
    'degrees of freedom fixed, is always Gaussian.
    ' Note also that code that depends on the order of these items 
    ' may break at this point, since t breaks the alphabetic sorting.
    ' It is best to add no new types to the left of t, because no new 
    ' type sorts that way, and adding them there would create inconsistency 
    ' in the order of the list we use when all types are shown. 

    ClaytonR   ' (-1, 0]
    ClaytonRX  ' [2, +inf) 
    ClaytonRY  ' (-inf, 0]
    FrankRX    ' (0, +inf)
    GumbelR    ' [1, +inf)
    GumbelRX   ' (0, 1)
    GumbelRY   ' (0, 1)

    ' Note that: 
    ' The RX statistics are the same as the R statistics but the parameter 
    ' is calculated when tau > 0.
    ' The RY statistics are the same as the R statistics but the parameter 
    ' is calculated when tau < 0.
    ' R, RX and RY families are Archimedean families, so they support 
    ' the appropriate Archimedean statistics in the list above, which 
    ' are implemented as functions for these types.

    Empirical = 13

    ' FirstCopula and LastCopula are not Empirical, 
    ' though they are used by 
    ' the Empirical Copula as well as by other tools.  Note 
    ' that even if new copula types are added after Empirical, LastCopula stays the same.

    FirstCopula = Clayton
    ''' <summary>
    ''' LastCopula evaluates to 13, so a loop from FirstCopula (1) to LastCopula covers every type
    ''' except None. Types appended after Empirical fall outside that range.
    ''' </summary>
    LastCopula = Empirical

    ' Note that FittingLibrary.dll, taken by itself, DOES NOT 
    ' present any official list of VALID CopulaType values.
    ' All values are VALID for the purposes of 
    ' RSK5_SetCopulasToInclude, RSK5_SetPreferredCopulas, RSK5_FitCopulasToData, and 
    ' RSK5_GetFittedCopulas, while e.g. None and (maybe) Empirical
    ' are VALID for the purpose of RSK5_FitCopulaToData or RSK5_CreateCopula.  
    ' CLIENTS may define their own lists of valid values, or none at all.
End Enum
