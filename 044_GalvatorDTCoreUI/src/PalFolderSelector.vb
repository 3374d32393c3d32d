' Wraps a folder path text box and a browse button into a folder-picking control. The browse
' button opens a folder browser that starts at the current folder when it exists, and the chosen
' folder is written back to the text box. Each edit updates the caret and tooltip and raises the
' control's own TextChanged event. Validate checks that the folder is not blank and exists before
' the caller goes on.
Imports Galvator.DT.Core

Public Class PalFolderSelector

    Public Event TextChanged As EventHandler

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Overrides Property Text() As String
        Get
            Return DXTextFolderLocation.Text
        End Get
        Set(value As String)
            DXTextFolderLocation.Text = value
        End Set
    End Property

    Public Property ButtonCaption() As String
        Get
            Return DXButtonBrowse.Text
        End Get
        Set(value As String)
            DXButtonBrowse.Text = value
        End Set
    End Property

    Public Property Description() As String = "Select a folder"
    Public Property ShowNewFolderButton() As Boolean = True

    ''' <summary>
    ''' Returns True only for a non-blank path to an existing folder; otherwise it shows a localized
    ''' message, refocuses the text box and returns False.
    ''' </summary>
    Public Overloads Function Validate(p_Context As WinFormsProductContext) As Boolean

        If String.IsNullOrWhiteSpace(DXTextFolderLocation.Text) Then
            Dim stringServer = p_Context.CreateStringServer(LocalizedStringCategory.Message, "DT.CoreUI.PalFolderSelector_Message")
            p_Context.DisplayFormMessage(Me.ParentForm,
                                         stringServer.ResourceString("BlankFolderPath"),
                                         Nothing)
            DXTextFolderLocation.Focus()
            Return False
        ElseIf Not System.IO.Directory.Exists(DXTextFolderLocation.Text) Then
            Dim stringServer = p_Context.CreateStringServer(LocalizedStringCategory.Message, "DT.CoreUI.PalFolderSelector_Message")
            p_Context.DisplayFormMessage(Me.ParentForm,
                                         stringServer.ResourceString("FolderNotFound"),
                                         Nothing)
            DXTextFolderLocation.Focus()
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub UpdateControls()

        ' Blank text is skipped, so the caret and tooltip keep their previous state in that case.
        If Not String.IsNullOrWhiteSpace(DXTextFolderLocation.Text) Then
            DXTextFolderLocation.SelectionStart = DXTextFolderLocation.Text.Length
            DXTextFolderLocation.ToolTip = DXTextFolderLocation.Text
        End If

    End Sub

    Private Sub DXButtonBrowse_Click(sender As Object, e As EventArgs) Handles DXButtonBrowse.Click

        Using l_FolderDialog As New FolderBrowserDialog
            ' These are the backing fields of the auto-properties Description and
            ' ShowNewFolderButton, so values set through those properties reach the dialog.
            l_FolderDialog.Description = _description
            l_FolderDialog.ShowNewFolderButton = _showNewFolderButton
            ' An existing folder preselects itself in the dialog; a blank or missing path roots
            ' the browser at My Computer instead.
            If Not String.IsNullOrEmpty(DXTextFolderLocation.Text) AndAlso System.IO.Directory.Exists(DXTextFolderLocation.Text) Then
                l_FolderDialog.SelectedPath = DXTextFolderLocation.Text
            Else
                l_FolderDialog.RootFolder = Environment.SpecialFolder.MyComputer
            End If
            If l_FolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                DXTextFolderLocation.Text = l_FolderDialog.SelectedPath
            End If
        End Using

        UpdateControls()

    End Sub

    Private Sub DXTextFolderLocation_EditValueChanged(sender As Object, e As EventArgs) Handles DXTextFolderLocation.EditValueChanged
        UpdateControls()
        ' The event is raised on every edit, including the one caused by picking a folder in the
        ' browser.
        RaiseEvent TextChanged(Me, e)
    End Sub

End Class
