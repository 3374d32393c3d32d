' Runs a window that shows one graph and reacts to the help and chart-in-Excel requests it raises.
' The constructor builds the window and keeps its interface so the handlers below receive its
' events. Closing the form clears that reference to end event delivery.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil
Imports Galvator.DT.DataViewer
Imports Galvator.DT.CoreUI

Friend Class DataViewerSingleGraphWindowController
    Inherits WindowController

#Region "Fields"

    Private WithEvents m_View As ISingleGraphWindow

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructor--provide a single graph to be shown in a modeless dialog.
    ''' </summary>
    ''' <param name="p_Graph">The graph.</param>
    Public Sub New(p_Graph As Graph)
        MyBase.New(New SingleGraphWindow(g_Context, p_Graph, True), False, True)
        ' The base class exposes the form it was given, so the cast hooks the WithEvents handlers;
        ' it throws if the form lacks the interface.
        m_View = DirectCast(Form, ISingleGraphWindow)
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
        ' Setting a WithEvents field to Nothing detaches every Handles method from the old view.
        m_View = Nothing 'disconnect from view
    End Sub

#End Region

#Region "Methods Implementing Events"

    Private Sub DisplayHelp() Handles m_View.DisplayHelp
        g_Context.DisplayHelp(HelpContext.SingleDataViewerWindow)
    End Sub

    Private Sub ChartInExcel(p_Graph As Graph) Handles m_View.ChartInExcel
        Try
            p_Graph.ChartInExcelInteractive(Form)
        Catch ex As Exception
            ' Errors are reported to the user rather than escaping from the event handler.
            g_Context.DisplayAppException(ex, "Chart in Excel failed.", False)
        End Try
    End Sub

#End Region

End Class
