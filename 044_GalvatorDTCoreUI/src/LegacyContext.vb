' Wraps WinFormsProductContext, supplying only a language and debug log and Nothing for the three
' other constructor arguments.
Imports System.Windows.Forms
Imports Galvator.DT.Core

Public Class LegacyContext
  Inherits WinFormsProductContext

  Public Sub New(p_Language As Language, p_DebugLog As DebugLog)
    MyBase.New(p_Language, Nothing, p_DebugLog, Nothing, Nothing)
  End Sub

End Class
