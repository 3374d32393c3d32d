' Turns a printing PaperKind value into display text by passing it to the given ProductContext's
' EnumString method, with fixed False and Nothing arguments.
Imports System.Drawing.Printing
Imports Galvator.DT.Core

Public Class EnumTextHelper

    Public Shared Function PaperSize(ByVal p_Context As ProductContext, ByVal p_Value As PaperKind) As String
        Return p_Context.EnumString(p_Value, False, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Function

End Class
