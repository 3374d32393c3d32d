' DO NOT CHANGE THESE DEFINITIONS UNLESS IT CAN BE DEMONSTRATED THAT SUITE INSTALL UTIL 
' CONTINUES TO WORK WITH OLD DATA.  THESE ARE CURRENT AS OF VERSION 4.0.5.

''' <summary>
''' These values should be synchronized with the product listed in the /etc/ProductInfo.xml file,
''' each product has to have unique ID assigned to it starting with PalProgramAtRisk = 0 up to PalProgramLastProduct.
''' </summary>
Public Enum GalvatorProduct

    PalProgramUnknown = -1

    PalProgramAtRisk = 0
    ''' <summary>
    ''' TopRank, Evolver and PrecisionTree take 1, 2 and 3 implicitly.
    ''' </summary>
    PalProgramTopRank
    PalProgramEvolver
    PalProgramPrecisionTree

    ''' <summary>
    ''' Skipping 4 for backwards compatibility--no program was ever 4 in the past,
    ''' but StatTools was always 5.
    ''' </summary>
    PalProgramStatTools = 5

    ''' <summary>
    ''' Value 6 is also unused, and BigPicture, CustomRuntime and RiskRegister follow implicitly as
    ''' 8, 9 and 10.
    ''' </summary>
    PalProgramNeuralTools = 7
    PalProgramBigPicture
    PalProgramCustomRuntime
    PalProgramRiskRegister

    '*** ALWAYS PUT ALL NEW PRODUCTS ABOVE THIS LINE (we ignore data in the registry that has a larger value than this)
End Enum
