Imports Galvator.Risk.Main

''' <summary>
''' Holds two settable values together, the saved fit information and its fit input.
''' </summary>
Public Class FitCopulaDialogResults

#Region "Public Properties"

  Public Property FitInformation As SavedCopulaFitInformation
  Public Property FitInput As CopulaFitInput

#End Region

End Class
