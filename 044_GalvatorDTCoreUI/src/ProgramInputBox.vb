' Shows a modal text-entry dialog and returns its answer. DisplayDialog fills in the caption,
' description and default text, enlarges the window for a wrapped description, then returns the
' trimmed entry on OK or an empty string otherwise. The Return key goes through OnOKClick, which
' sets DialogResult to OK.
Imports System

Friend Class ProgramInputBox
    Inherits GalvatorDialog

    Friend Sub New(ByVal p_Context As WinFormsProductContext)
        MyBase.New(p_Context)

        HelpButtonVisible = False

        InitializeComponent()

    End Sub

    Public Overloads Function DisplayDialog(ByVal p_Owner As IWin32Window, ByVal p_WindowCaption As String, ByVal p_Description As String, ByVal p_DefaultResultText As String, ByVal p_Language As Galvator.DT.Core.Language) As String

        ' Fixing the width lets the label wrap and grow only downward.
        LabelDescription.MaximumSize = New System.Drawing.Size(LabelDescription.Width, System.Int32.MaxValue)
        LabelDescription.AutoSize = True

        Text = p_WindowCaption
        LabelDescription.Text = p_Description
        TextResult.Text = p_DefaultResultText

        'Resize the window if required due to wrapped text in the description label.
        Dim l_LabelHeightDiff As Integer = DXPanelMain.PreferredSize.Height - DXPanelMain.Height
        ' The form grows by the panel's missing height; for example, a wrapped label needing 40
        ' more pixels adds 40.
        Height += l_LabelHeightDiff

        Select Case MyBase.ShowDialog(p_Owner)

            Case System.Windows.Forms.DialogResult.OK
                DisplayDialog = Trim(TextResult.Text)

            Case Else
                DisplayDialog = ""

        End Select

    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As System.EventArgs)

        MyBase.OnOKClick(sender, e)
        DialogResult = DialogResult.OK

    End Sub

    Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = Keys.Return Then
            e.Handled = True
            OnOKClick(Me, e)
        Else
            MyBase.OnKeyDown(e)
        End If

    End Sub

End Class
