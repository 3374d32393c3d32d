' Shows a single chatbot tool window hosted in one shared form, anchored to the upper-right corner
' of the Excel main window. If a controller of this type is already open, its form is hidden and
' re-shown with Excel as owner; otherwise the shared form is sized and a new controller displays
' it. On load a web pane is docked into the form's first container, and user closes are turned
' into hides so the same form can be shown again.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Friend Class ChatbotWindowController
    Inherits WindowController
    Private Const CHATBOT_URL As String = "https://chatbot.example/conversational-ai"
    ''' <summary>
    ''' Created once and shared, so every controller instance wraps this same form.
    ''' </summary>
    Private Shared s_ChatbotDialog As GalvatorForm = New GalvatorForm(Globals.g_Context)

    Public Shared Sub DisplayWindow()
        Dim s_WindowController = Globals.g_ExcelInterface.WindowControllers.FindWindowOfType(Of ChatbotWindowController)
        If s_WindowController IsNot Nothing Then
            ' Reuses the open controller rather than creating a second window.
            s_WindowController.Form.Visible = False
            s_WindowController.Form.Show(New HwndWrapper(XLApplication.Hwnd(Globals.g_ExcelApplication)))
        Else
            ' Size and border style are applied only when no controller is open.
            s_ChatbotDialog.Size = New Drawing.Size(375, 600)
            s_ChatbotDialog.FormBorderStyle = FormBorderStyle.SizableToolWindow
            Dim s_anchorPosition = New FormPosition(XLApplication.Hwnd(Globals.g_ExcelApplication), s_ChatbotDialog, FormPosition.AnchorPoint.UpperRight)
            s_WindowController = New ChatbotWindowController()
            s_WindowController.Display(s_anchorPosition)
        End If
    End Sub

    Public Sub New()

        MyBase.New(s_ChatbotDialog, True, True)
    End Sub

    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()
        UpdateWindowInternal()
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
    End Sub

    Private Sub UpdateWindowInternal()
        Dim webPane = New WebPaneControl(CHATBOT_URL) With {
            .Dock = DockStyle.Fill
        }
        With Form
            .Text = "AI Chatbot"
            .ShowIcon = False
            .Controls(0).Controls.Add(webPane)
            ' This handler is added on each form load.
            AddHandler .FormClosing, Sub(sender, e)
                                         ' Only user closes are cancelled and turned into a hide;
                                         ' other close reasons let the form close.
                                         If e.CloseReason = CloseReason.UserClosing Then
                                             e.Cancel = True
                                             .Hide()
                                         End If
                                     End Sub
        End With
    End Sub
End Class
