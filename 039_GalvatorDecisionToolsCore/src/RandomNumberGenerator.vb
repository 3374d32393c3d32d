''' <summary>
''' Eight generator choices numbered from zero, so MersenneTwister is 0 and RAN3I is 7.
''' </summary>
Public Enum RandomNumberGenerator
    MersenneTwister
    MRG32k3a
    MWC
    KISS
    LFIB4
    SWB
    KISS_SWB
    RAN3I
End Enum
