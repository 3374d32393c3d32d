''' <summary>The licensing system a licence comes from: PalFlex (FlexNet based) or Cryptlex (PalCrypt).</summary>
Public Enum LicenseSystem
    None = 0
    PalFlex = 1
    Cryptlex = 2
    ClientBased
    LexFloatServer
End Enum
