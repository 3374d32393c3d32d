''' <summary>
''' Bit flags; each value is a distinct power of two, so limitations combine with Or.
''' </summary>
<Flags()> Public Enum ProductLimitations
    ''' <summary>Watermarks on excel reports and simulation results</summary>
    Watermarks = 1
    ''' <summary>The model is limited to a given number of cells</summary>
    LimitedModelSize = 2
    ''' <summary>The product is available for remote access (via the web or another program)</summary>
    RemoteAccess = 8
    ''' <summary>The user may make enhancements to the excel application (such as subtotals or autohide)</summary>
    CustomAppsAllowed = 32
End Enum
