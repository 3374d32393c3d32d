' Declares the fit result window. It raises ranking, view, format, refit and export events, and it
' exposes its graph and three child controls for a handler to fill before UpdateWindowState is
' called.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main
Imports Galvator.DT.Graphing

Public Interface IFitResultWindow

#Region "Events"
    Event FitRankingMethodChanged(ByVal p_FitStatistic As Main.FitStatistic)
    Event DisplayGraphFormattingOptions()
    Event ResetGraphToDefaults()
    Event RefitRequested()
    Event ActiveViewChanged(ByVal p_NewMode As FitResultWindowView)
    Event DistributionDisplayFormatChanged(ByVal p_DisplayFormat As DistDisplayFormat)
    Event WriteToExcel()
#End Region

#Region "Properties"
    ''' <summary>
    ''' Each child control is typed by its own interface, so the handler drives it without depending
    ''' on a concrete control class.
    ''' </summary>
    ReadOnly Property ResultSelector As IFitResultSelector
    ReadOnly Property ParameterConfidenceTable As IFitParameterConfidenceTable
    ReadOnly Property GOFTable As IFitGOFTable
    ReadOnly Property GraphControl As DT.Graphing.GraphControl

    ReadOnly Property WindowConfiguration() As FitResultWindowConfiguration

#End Region

#Region "Methods"
    Sub UpdateWindowState()
#End Region

End Interface
