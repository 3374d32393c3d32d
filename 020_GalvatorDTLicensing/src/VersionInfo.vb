' COM-visible value type that holds a version as four Short fields and formats it as dotted text.
Option Strict On
Option Explicit On
Imports Galvator

<Runtime.InteropServices.ComVisible(True)>
Public Structure VersionInfo
    Public MajorVersion As Short
    Public MinorVersion As Short
    Public Revision As Short
    Public IsBeta As Short

    Public Overrides Function ToString() As String
        ' Any non-zero IsBeta counts as beta: 2, 1, 0 with IsBeta -1 gives "2.1.0(BETA)".
        Return MajorVersion & "." & MinorVersion & "." & Revision & If(IsBeta <> 0, "(BETA)", "")
    End Function
End Structure
