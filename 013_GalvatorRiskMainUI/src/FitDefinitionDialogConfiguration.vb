''' <summary>
''' Carries one Boolean, FitIsDeletable, and has no behaviour.
''' </summary>
Public Class FitDefinitionDialogConfiguration

#Region "Public Properties"

  Public Property FitIsDeletable As Boolean

#End Region

End Class
