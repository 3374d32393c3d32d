''' <summary>
''' Fixed-message exception thrown when no password works and alerts are turned off.
''' </summary>
Public Class ProtectedWorkbooksNotSupportedException
    Inherits Exception
    Public Sub New()
    End Sub
    Public Overrides ReadOnly Property Message As String
        Get
            Return "Protected workbooks not allowed for this operation."
        End Get
    End Property
End Class
