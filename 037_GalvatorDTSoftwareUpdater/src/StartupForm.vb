Imports Galvator.DT.CoreUI

''' <summary>
''' The application's main form. It stays hidden, opens the update notice (or the full update
''' dialog when the user asked for the check) and closes itself once the last dialog has gone,
''' which ends the application.
''' </summary>
Friend Class StartupForm
    Inherits System.Windows.Forms.Form

#Region "Variables"

    Private Shared s_DialogCount As Integer
    Private Shared s_Instance As StartupForm

#End Region

#Region "Construction"

    Public Sub New()

        s_Instance = Me
        Text = "Galvator.DT.SoftwareUpdater"
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Bounds = New Rectangle(-32000, -32000, 1, 1)

    End Sub

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Dialogs add one when activated and take one away when closing; when none is left the
    ''' startup form closes and the application shuts down.
    ''' </summary>
    Public Shared Property DialogCount As Integer
        Get
            Return s_DialogCount
        End Get
        Set(value As Integer)
            s_DialogCount = value
            If s_DialogCount <= 0 AndAlso s_Instance IsNot Nothing AndAlso s_Instance.IsHandleCreated Then
                s_Instance.BeginInvoke(Sub() If s_DialogCount <= 0 Then s_Instance.Close())
            End If
        End Set
    End Property

#End Region

#Region "Event Handlers - Form"

    Private Sub StartupForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        g_DebugLog.WriteText("StartupForm::StartupForm_Shown")
        Hide()

        ' An explicit check goes straight to the update dialog; an automatic one shows the notice.
        If g_Configuration.UpdateUsesFullUI Then
            Call CheckForUpdatesDialogController.Display(g_Configuration.AllowPostpone)
        Else
            Call QuickInfoFormController.Display()
        End If

    End Sub

#End Region

End Class
