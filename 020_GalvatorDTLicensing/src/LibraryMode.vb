' Modes passed to Library.Initialize. Only NetworkServer triggers server-specific setup and
' teardown.
Imports Galvator.DT.Core

Friend Enum LibraryMode
    ClientSoftware
    ClientUninstaller
    NetworkServer
    NetworkClient
End Enum
