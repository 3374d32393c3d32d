' Declares the fit manager dialog. ConfigureFits loads the fits, SelectedFit reads the current
' one, and events request creating, deleting or going to a fit.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IFitManagerDialog

#Region "Events"
    ''' <summary>
    ''' This event carries no argument, so handlers read SelectedFit.
    ''' </summary>
    Event SelectedFitChanged()
    Event CreateNewFit(ByVal p_BatchFit As Boolean)
    Event DeleteFit(ByVal p_FitDefinition As FitDefinition)
    Event GotoFit(ByVal p_FitDefinition As FitDefinition)

#End Region

#Region "Public Methods"
    Sub ConfigureFits(ByVal p_Fits As IEnumerable(Of FitDefinition))

#End Region

#Region "Properties"
    ReadOnly Property SelectedFit As FitDefinition

#End Region

End Interface
