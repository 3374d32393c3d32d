' Shows a modal dialog for editing a network connection's server name and port, with port defaults
' and choices that depend on the server view mode. DisplayDialog creates the dialog, loads it with
' SetDialogState, shows it, and reads the result back with GetDialogState only when the user
' confirms. A port number of 0 stands for a dynamic port, and any other value for a specific port.
' The two port checkboxes drive UpdateDialogState, which hides the port field unless a specific
' port is chosen. OK closes the dialog only after ValidateDialog passes.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Partial Friend Class NetworkConnectionPropertiesDialog
    Inherits GalvatorDialog

#Region "Public methods"

    ''' <summary>
    ''' The caller's connection is replaced only when the dialog returns OK. On any other result the
    ''' connection is left untouched and the function returns False.
    ''' </summary>
    Public Shared Function DisplayDialog(p_ParentForm As Form, ByRef p_InputConnection As NetworkConnection, p_ViewMode As ServerViewMode) As Boolean
        Using l_Dialog = New NetworkConnectionPropertiesDialog

            l_Dialog.SetDialogState(p_InputConnection, p_ViewMode)

            Dim l_Result = g_Context.DisplayModalDialog(l_Dialog, p_ParentForm, Nothing)

            If l_Result = DialogResult.OK Then
                p_InputConnection = l_Dialog.GetDialogState()
                Return True
            End If

            Return False

        End Using
    End Function

    Public Sub New()
        MyBase.New(g_Context)


        'This call is required by the designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call.
        PalTextServerName.Manager().ConfigureTextField(g_Context, PalTLPLabelServerName, False)
        ' A specific port must be an integer from 1 to 65535. Port 0 is kept for the dynamic
        ' choice.
        PalTextSpecificPort.Manager().ConfigureIntegerField(g_Context, PalTLPLabelCommunicationsPort, 1, 65535)


        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelDescription, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalGroupConnectionProperties, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelServerName, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelCommunicationsPort, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXCheckDynamicPort, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXCheckSpecificPort, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Sub

    Public Sub SetDialogState(p_NetworkConnection As NetworkConnection, p_ViewMode As ServerViewMode)

        ' With no connection, the fields take the mode's defaults: Cryptlex gets port 8090 with
        ' only a specific port allowed, and Flexera gets port 27000 with the dynamic port
        ' preselected.
        If p_NetworkConnection Is Nothing Then

            PalTextServerName.Text = ""

            Select Case p_ViewMode

                Case ServerViewMode.Cryptlex
                    PalTextSpecificPort.Manager().WriteIntegerToControl(8090)
                    DXCheckDynamicPort.Enabled = False
                    DXCheckSpecificPort.Checked = True

                Case ServerViewMode.Flexera
                    PalTextSpecificPort.Manager().WriteIntegerToControl(27000)
                    DXCheckDynamicPort.Enabled = True
                    DXCheckDynamicPort.Checked = True

            End Select

        Else

            PalTextServerName.Text = p_NetworkConnection.ServerName
            ' Port 0 means the connection uses a dynamic port.
            If p_NetworkConnection.PortNumber = 0 Then
                DXCheckDynamicPort.Checked = True
            Else
                DXCheckSpecificPort.Checked = True
            End If

            Select Case p_ViewMode

                Case ServerViewMode.Cryptlex
                    ' In Cryptlex mode, a dynamic port is turned into a specific one. For example,
                    ' a stored port of 0 loads as specific port 8090.
                    PalTextSpecificPort.Manager().WriteIntegerToControl(If(p_NetworkConnection.PortNumber = 0, 8090, p_NetworkConnection.PortNumber))
                    DXCheckDynamicPort.Enabled = False
                    DXCheckSpecificPort.Checked = True

                Case ServerViewMode.Flexera
                    ' The port field is always filled in, so switching from dynamic to specific
                    ' offers 27000 instead of an empty box.
                    PalTextSpecificPort.Manager().WriteIntegerToControl(If(p_NetworkConnection.PortNumber = 0, 27000, p_NetworkConnection.PortNumber))
                    DXCheckDynamicPort.Enabled = True

            End Select

        End If

        ActiveControl = PalTextServerName

        ' This call syncs the port field's visibility with the checkbox state set above.
        UpdateDialogState()
    End Sub

    Public Function GetDialogState() As NetworkConnection
        Dim l_Port As Integer = 0

        ' A dynamic choice saves port 0, whatever is typed in the hidden port field.
        If DXCheckDynamicPort.Checked = True Then
            l_Port = 0
        Else
            l_Port = PalTextSpecificPort.Manager().ReadIntegerFromControl(0)
        End If

        ' If the NetworkConnection constructor throws, the result is Nothing instead of an
        ' exception.
        Try
            Return New NetworkConnection(PalTextServerName.Text, l_Port)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "Private methods"

    Private Sub UpdateDialogState()

        PalTextSpecificPort.Visible = (DXCheckSpecificPort.Checked = True)

    End Sub

    Private Function ValidateDialog() As Boolean
        Dim l_ValidatedOk As Boolean

        l_ValidatedOk = PalTextServerName.Manager().ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False)
        If l_ValidatedOk = False Then Return False

        ' The port is checked only when it is visible, so a hidden, invalid value cannot block OK.
        If DXCheckSpecificPort.Checked = True Then
            l_ValidatedOk = PalTextSpecificPort.Manager().ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False)
            If l_ValidatedOk = False Then Return False
        End If

        Return True

    End Function

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        If ValidateDialog() = True Then
            DialogResult = DialogResult.OK
        Else
            'do not allow
            DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub DXCheckDynamicPort_CheckStateChanged(sender As Object, e As EventArgs) Handles DXCheckDynamicPort.CheckStateChanged
        UpdateDialogState()
    End Sub

    Private Sub DXCheckSpecificPort_CheckStateChanged(sender As Object, e As EventArgs) Handles DXCheckSpecificPort.CheckStateChanged
        UpdateDialogState()
    End Sub

#End Region

End Class
