''' <summary>
''' Exception for operations that cannot work on a protected worksheet; only the parameterless
''' constructor exists and Message is overridden, so it always returns the same fixed text.
''' </summary>
Public Class ProtectedSheetsNotSupportedException
    Inherits Exception
    Public Sub New()
    End Sub
    Public Overrides ReadOnly Property Message As String
        Get
            Return "Protected worksheets not allowed for this operation."
        End Get
    End Property
End Class
