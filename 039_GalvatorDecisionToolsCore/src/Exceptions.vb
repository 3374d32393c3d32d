''' <summary>
''' Raised when a Select Case meets an enumeration value it has no branch for.
''' </summary>
Public Class EnumerationException
    Inherits Exception

    Public Sub New(ByVal p_Value As Object)
        MyBase.New("Unexpected enumeration value: " & If(p_Value Is Nothing, "Nothing", p_Value.ToString()) & ".")
    End Sub
End Class

''' <summary>
''' Raised when an engine or spreadsheet operation reports failure.
''' </summary>
Public Class OperationFailedException
    Inherits Exception

    Public Sub New(ByVal p_Message As String)
        MyBase.New(p_Message)
    End Sub
End Class

''' <summary>
''' Raised when a command needs an active worksheet and the spreadsheet has none.
''' </summary>
Public Class RequiresActiveExcelWorksheetException
    Inherits Exception

    Public Sub New()
        MyBase.New("This command requires an active worksheet.")
    End Sub
End Class
