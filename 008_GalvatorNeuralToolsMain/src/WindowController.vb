Option Explicit On
Option Strict On

Imports Galvator.DT.DataViewer
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil
Imports CUI = Galvator.DT.CoreUI

''' <summary>
''' Base of the add-in's modeless window controllers: the windows open over Excel and are listed in one window manager.
''' </summary>
Friend Class WindowController
    Inherits AddinModelessWindowController

    ''' <summary>The add-in's open modeless windows and their remembered positions.</summary>
    Friend Shared ReadOnly WindowManager As New AddinWindowManager

    ''' <param name="p_RespectWindowDefaultSizeApplicationSetting">Unused: NeuralTools has no window size preference.</param>
    Public Sub New(ByVal p_Form As CUI.GalvatorForm, ByVal p_RespectWindowDefaultSizeApplicationSetting As Boolean, ByVal p_UsesPositionMemory As Boolean)
        MyBase.New(g_Context, p_Form, WindowManager, p_UsesPositionMemory)
    End Sub

End Class

''' <summary>
''' Controller for a window showing one graph dragged out of the summary window. Help is ignored, as in the summary.
''' </summary>
Friend Class DataViewerSingleGraphWindowController
    Inherits WindowController

    Private WithEvents m_View As ISingleGraphWindow

    Public Sub New(ByVal p_Graph As Graph)
        MyBase.New(New SingleGraphWindow(g_Context, p_Graph, True), False, True)
        m_View = DirectCast(Form, ISingleGraphWindow)
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
        m_View = Nothing
    End Sub

    Private Sub ChartInExcel(ByVal p_Graph As Graph) Handles m_View.ChartInExcel
        Try
            p_Graph.ChartInExcelInteractive(Form)
        Catch ex As Exception
            g_Context.DisplayAppException(ex, "Chart in Excel failed.", False)
        End Try
    End Sub

End Class
