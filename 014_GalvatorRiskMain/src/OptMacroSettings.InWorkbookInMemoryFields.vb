' Holds macro-settings state. The workbook variant references its workbook model, and the
' in-memory variant pairs an enabled flag with a macro name for the start, after-storage and
' finish macros.
Option Strict On

Partial Public Class OptMacroSettingsInWorkbook
    Inherits OptMacroSettings

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

End Class

Partial Public Class OptMacroSettingsInMemory
    Inherits OptMacroSettings

    Private m_StartMacroEnabled As Boolean

    Private m_StartMacro As String

    Private m_AfterStorageMacroEnabled As Boolean

    Private m_AfterStorageMacro As String

    Private m_FinishMacroEnabled As Boolean

    Private m_FinishMacro As String
End Class
