' Wraps a path text box and a browse button into a file-picking control that can work in open or
' save mode. Browsing shows an open or save dialog chosen by FileDialogMode and writes the chosen
' path back into the text box. Validate then checks the typed or browsed path against the same
' mode. The private flag m_OmitReplaceFilePrompt is shared by browsing and editing: a path taken
' from the dialog skips the replace-file question in Validate, and any later edit of the text
' brings that question back.
Imports Galvator.DT.Core
Imports System.ComponentModel

Public Class PalFileSelector

    ''' <summary>
    ''' True only while the text holds a path just picked through the save or open dialog; any edit
    ''' of the text box clears it.
    ''' </summary>
    Private m_OmitReplaceFilePrompt As Boolean

    Public Sub New()

        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        If Not DesignMode Then
            ' Add any initialization after the InitializeComponent() call.
        End If

    End Sub

    Public Event TextChanged As EventHandler

    Public Enum DialogMode As Integer
        OpenFile
        SaveFile
    End Enum

    Public Property FileDialogMode() As PalFileSelector.DialogMode

    Public Overrides Property Text() As String
        Get
            Return DXTextFileLocation.Text
        End Get
        Set(value As String)
            DXTextFileLocation.Text = value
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

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property FileFilter() As String
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property FileDialogTitle() As String

    ''' <summary>
    ''' Returns True only when the path is usable for the current mode; on a failure it shows one
    ''' localized message, puts focus back in the text box and returns False.
    ''' </summary>
    Public Overloads Function Validate(p_Context As WinFormsProductContext) As Boolean

        Dim l_ErrorMessage As String = Nothing
        Dim stringServer = p_Context.CreateStringServer(LocalizedStringCategory.Message, "DT.CoreUI.PalFileSelector_Message")

        Try

            ' Blank or whitespace paths are turned into an exception so that every failure ends in
            ' the same catch-and-message path below.
            If String.IsNullOrWhiteSpace(DXTextFileLocation.Text) Then
                Throw New ArgumentNullException
            End If

            ' Malformed paths can already throw here, and those errors land in the matching catch.
            Dim l_FileInfo As New System.IO.FileInfo(DXTextFileLocation.Text)

            If Not System.IO.Directory.Exists(l_FileInfo.DirectoryName) Then
                Throw New System.IO.DirectoryNotFoundException
            End If

            Select Case FileDialogMode
                Case DialogMode.OpenFile
                    If Not l_FileInfo.Exists Then
                        Throw New System.IO.FileNotFoundException
                    Else
                        ' In OpenFile mode the file is opened briefly with FileShare.None, so a
                        ' file that another process holds open fails with an IOException and is
                        ' reported as in use.
                        Using l_Stream As IO.FileStream = l_FileInfo.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
                            l_Stream.Close()
                        End Using
                    End If
                Case DialogMode.SaveFile
                    ' In SaveFile mode an existing file asks the user before replacing it, unless
                    ' the path came straight from the dialog. A "No" answer returns False with no
                    ' error message and no change of focus.
                    If l_FileInfo.Exists And Not m_OmitReplaceFilePrompt Then
                        If Not p_Context.DisplayFormYesNoQuery(Me.ParentForm,
                                                               stringServer.ResourceString("ReplaceFilePrompt"),
                                                               Nothing, Nothing) Then
                            Return False
                        End If
                    End If
            End Select

        Catch l_ANEx As ArgumentNullException
            l_ErrorMessage = stringServer.ResourceString("BlankFilePath")
        Catch l_FNFEx As System.IO.FileNotFoundException
            l_ErrorMessage = stringServer.ResourceString("FileNotFound")
        Catch l_PTLEx As System.IO.PathTooLongException
            l_ErrorMessage = stringServer.ResourceString("FilePathTooLong")
        Catch l_DNFEx As System.IO.DirectoryNotFoundException
            l_ErrorMessage = stringServer.ResourceString("PathNotFound")
        Catch l_IOEx As System.IO.IOException
            l_ErrorMessage = stringServer.ResourceString("FileInUse")
        Catch l_Ex As Exception
            l_ErrorMessage = stringServer.ResourceString("FileNotValid")
        End Try

        If l_ErrorMessage Is Nothing Then
            Return True
        Else
            p_Context.DisplayFormMessage(Me.ParentForm,
                                         l_ErrorMessage,
                                         Nothing)
            DXTextFileLocation.Focus()
            Return False
        End If

    End Function

    ''' <summary>
    ''' The tooltip shows the full path even when the box is too narrow. Moving the caret to the end
    ''' keeps the file name, not the drive, in view.
    ''' </summary>
    Private Sub UpdateControls(Optional p_MoveCaretToEnd As Boolean = False)

        With DXTextFileLocation
            .ToolTip = .Text
            If p_MoveCaretToEnd Then .Select(.Text.Length, 0)
        End With

    End Sub

    Protected Overrides Sub OnFirstLoad()

        MyBase.OnFirstLoad()
        UpdateControls(True)

    End Sub

    Private Sub DXButtonBrowse_Click(sender As Object, e As EventArgs) Handles DXButtonBrowse.Click

        Dim l_CurrentFilePath As String = DXTextFileLocation.Text
        Dim l_FileDialog As FileDialog

        Select Case FileDialogMode
            Case DialogMode.OpenFile
                l_FileDialog = New OpenFileDialog
            Case DialogMode.SaveFile
                l_FileDialog = New SaveFileDialog
            Case Else
                Throw New ArgumentOutOfRangeException("FileDialogMode")
        End Select

        l_FileDialog.Title = FileDialogTitle

        With l_FileDialog
            ' The dialog starts in the folder of the current file when that file exists, otherwise
            ' in the user's Documents folder.
            .InitialDirectory = If(FileUtil.FileExists(l_CurrentFilePath),
                                   System.IO.Path.GetDirectoryName(l_CurrentFilePath),
                                   KnownFolders.GetPath(KnownFolder.Documents))
            .Filter = FileFilter
            .FilterIndex = 1
            ' RestoreDirectory makes the dialog put the process's current directory back after it
            ' closes.
            .RestoreDirectory = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                DXTextFileLocation.Text = l_FileDialog.FileName
                ' This must follow the Text assignment: if setting Text raises EditValueChanged,
                ' that handler clears the flag, and setting it afterwards keeps the skip in place.
                m_OmitReplaceFilePrompt = True
            End If
        End With

        l_FileDialog.Dispose()

        UpdateControls()

    End Sub

    Private Sub DXTextFileLocation_EditValueChanged(sender As Object, e As EventArgs) Handles DXTextFileLocation.EditValueChanged
        ' A typed path has not been confirmed by the dialog, so Validate must ask again before
        ' replacing an existing file.
        m_OmitReplaceFilePrompt = False
        If TextChangedEvent IsNot Nothing Then
            RaiseEvent TextChanged(Me, e)
        End If
        UpdateControls()
    End Sub

End Class
