' Opens one graph in its own window and keeps a typed, event-bound reference to that window. Help
' requests go to the g_StatTools object when one is set. Chart-in-Excel requests become
' interactive charts, and failures are reported through g_Context.
Imports System.Runtime.CompilerServices

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.DataViewer
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil

Friend Class DataViewerSingleGraphWindowController
  Inherits WindowController

  Private WithEvents m_View As ISingleGraphWindow


  Public Sub New(p_Graph As Graph)

    MyBase.New(New SingleGraphWindow(g_Context, p_Graph, True), False, True)
    m_View = DirectCast(Me.Form, ISingleGraphWindow)

  End Sub

  Protected Overrides Sub OnFormClosed()

    MyBase.OnFormClosed()

    ' Clearing the WithEvents field detaches the help and chart handlers from the closed form.
    m_View = Nothing

  End Sub

  Private Sub DisplayHelp() Handles m_View.DisplayHelp

    If g_StatTools IsNot Nothing Then
      CallByName(g_StatTools, "ShowHelp", CallType.Method, HelpContext.DataViewerCommand)
    End If

  End Sub

  Private Sub ChartInExcel(p_Graph As Graph) Handles m_View.ChartInExcel

    Try
      p_Graph.ChartInExcelInteractive(MyBase.Form)
    Catch ex As Exception
      g_Context.DisplayAppException(ex, "Chart in Excel failed.", False)
    End Try

  End Sub

End Class
