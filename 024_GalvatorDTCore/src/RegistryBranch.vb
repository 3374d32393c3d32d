''' <summary>Registry branches the settings are kept under.</summary>
Public Enum RegistryBranch
    CurrentUser = 0
    LocalMachine = 1
    CurrentUserNoHeader = 2
    CurrentUserDecisionTools
    [Default]
    TruthfulRegistry
    UserPreferences
    everyone
    DEVELOPMENT
    GlobalControl
    LocalSoftware
    UserOptions
End Enum
