''' <summary>Outcome of the licence manager dialog.</summary>
Public Enum LicenseDialogReturnStatus
    Success = 0
    ChangeLicenseSystem
    Cancel
    ExcelReloadRequired
    LicenseChanged
    LicenseUnchanged
    UserQuit
    RestartRequired
End Enum
