''' <summary>
''' Advanced license commands, numbered implicitly from zero in declaration order.
''' </summary>
Friend Enum AdvancedCommand
    ViewLicenseInformation
    GetHostIDInformation
    ExecuteLicenseCommand
    OpenLicFolder
    ExtendCryptlexTrial
End Enum
