Public Class FitFunctionOptions
    Public Property SelectorStatistic As FitStatistic
    Public Property Format As FitFunctionFormat
    ''' <summary>
    ''' Starts as Nothing, since the constructor sets no defaults.
    ''' </summary>
    Public Property FitName As String

    ' <summary>
    ' Class constructor
    ' </summary>
    Public Sub New()
        'do not set default values here
    End Sub

End Class
