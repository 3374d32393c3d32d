' Declares the copula fit result window. It is fed by PassSavedFitInfo or PassFitInput and raises
' graph-drag, write, chart and go-back events.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.Graphing
Imports System.Drawing

Public Interface IFitCopulaResultWindow

#Region "Events"

    Event GraphDragOccurred(ByVal p_Graph As Graph, ByVal p_FormCaption As String, ByVal p_Location As Point)
    Event WriteToSpreadsheet(ByVal p_Copula As Copula)
    Event ChartInExcel(ByVal p_Graph As Graph)
    Event GoBackToFitCopulaDialog()

#End Region

#Region "Public Methods"
    Sub PassSavedFitInfo(ByVal p_SavedCopulaFitInfo As SavedCopulaFitInformation)
    ''' <summary>
    ''' p_FitTookLongTime arrives from the caller as a plain flag; nothing in this contract times
    ''' the fit.
    ''' </summary>
    Sub PassFitInput(ByVal p_FitInput As CopulaFitInput, ByVal p_FitResults As List(Of CopulaFitResult), ByVal p_FitTookLongTime As Boolean)
#End Region

End Interface
