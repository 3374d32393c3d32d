' Shows a save-file dialog for exporting a graph image and returns the chosen path and format.
' DisplayDialog hands the work to the control host's StartModalDialog as a ThreadStart. The
' threadable routine stores its outcome in fields, which DisplayDialog copies into its ByRef
' arguments after the call returns. StopModalDialog in the Finally block tells the host the dialog
' has finished.
Imports System.Threading

Namespace Dialog

Friend Class SaveImageFileDialog

    Private m_Graph As Graph
    Private m_Owner As Windows.Forms.IWin32Window
    Private m_DialogResult As Windows.Forms.DialogResult
    Private m_DestinationFilePath As String
    Private m_ImageFileFormat As ImageFileFormat

    ''' <summary>
    ''' With no control host the owner stays Nothing, and the file dialog then opens without an
    ''' explicit owner.
    ''' </summary>
    Sub New(p_Graph As Graph)
        m_Graph = p_Graph
        If (Not (m_Graph.ControlHost) Is Nothing) Then
            m_Owner = m_Graph.ControlHost.OwnerWindow
        End If
    End Sub

    ''' <summary>
    ''' The fields are read as soon as StartModalDialog returns, so this depends on that call
    ''' blocking until the threadable routine has stored its results.
    ''' </summary>
    Public Function DisplayDialog(ByRef r_DestinationFilePath As String, ByRef r_ImageFileFormat As ImageFileFormat) As Windows.Forms.DialogResult

        'To support no UI testing, dialogs must call StartModalDialog to notify that they're being displayed (and synchronous)
        m_Graph.ControlHost.StartModalDialog(New ThreadStart(AddressOf DisplayDialog_Threadable))
        r_DestinationFilePath = m_DestinationFilePath
        r_ImageFileFormat = m_ImageFileFormat

        Return m_DialogResult

    End Function

    'this may run on non-UI thread for no-UI testing
    Private Sub DisplayDialog_Threadable()

        Dim theDialog As New Windows.Forms.SaveFileDialog
        Try
            With theDialog
                .Title = m_Graph.GetString("SaveImageFile_DialogTitleText")
                .AddExtension = True
                ' The filter string alternates description and pattern. The order of these four
                ' pairs sets the FilterIndex mapping used below.
                .Filter = m_Graph.GetString("FileFormatDescription_BMP") & "|" + "*.bmp" & "|" &
                          m_Graph.GetString("FileFormatDescription_JPG") & "|" + "*.jpg;*.jpeg;*.jfif" & "|" &
                          m_Graph.GetString("FileFormatDescription_PNG") & "|" + "*.png" & "|" &
                          m_Graph.GetString("FileFormatDescription_EMF") & "|" + "*.emf"
                .FileName = m_Graph.GetString("SaveImageFile_DefaultFileName")
                m_DialogResult = .ShowDialog(m_Owner)
                If m_DialogResult = Windows.Forms.DialogResult.OK Then
                    m_DestinationFilePath = .FileName
                    ' FilterIndex is 1-based, counted in description/pattern pairs. Choosing the
                    ' third pair, PNG, gives 3, which maps to ImageFileFormat.PNG.
                    Select Case .FilterIndex
                        Case 1
                            m_ImageFileFormat = Graphing.ImageFileFormat.BMP
                        Case 2
                            m_ImageFileFormat = Graphing.ImageFileFormat.JPG
                        Case 3
                            m_ImageFileFormat = Graphing.ImageFileFormat.PNG
                        Case 4
                            m_ImageFileFormat = Graphing.ImageFileFormat.EMF
                    End Select
                Else
                    ' On cancel or any other result the path is empty and the format is BMP, so
                    ' callers should check the returned DialogResult.
                    m_DestinationFilePath = ""
                    m_ImageFileFormat = Graphing.ImageFileFormat.BMP
                End If
            End With
            theDialog.Dispose()
            theDialog = Nothing

        Catch ex As Exception

        Finally
            'notify that dialog is closing so that control returns to caller (if sync)
            m_Graph.ControlHost.StopModalDialog()
        End Try

    End Sub

End Class

End Namespace
