Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.Core.WebUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' Progress states of the download; each selects the status text in UpdateDialog and is passed to
''' the dialog's ConfigureDialogState. The controller moves from Initializing to Starting, then
''' InProgress, and ends in Failed, CanceledByUser or Success.
''' </summary>
Public Enum DownloadProgressMode
    None
    Initializing
    Starting
    InProgress
    Failed
    CanceledByUser
    Success
End Enum

''' <summary>
''' Runs a DownloadProgressDialog through two requests to the same URL. The first is synchronous and
''' learns the installer's file name. The second is an asynchronous WebClient download that reports
''' progress. On success it hands over to InstallDialogController.
''' </summary>
Public Class DownloadProgressDialogController
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the dialog's cancel, closing, closed and
    ''' activation events.
    ''' </summary>
    Private WithEvents m_dialog As DownloadProgressDialog
    ''' <summary>
    ''' Used only for the asynchronous download; it is disposed and cleared in Dialog_Closing.
    ''' </summary>
    Private m_WebClient As New WebClient
    Private ReadOnly m_DownloadURL As String
    Private ReadOnly m_LastPercent As Integer
    Private m_DownloadProgressMode As DownloadProgressMode
    Private ReadOnly m_Localizer As FormLocalizer
    Private ReadOnly m_AutoDownload As Boolean

    ''' <summary>
    ''' After this returns, the controller stays reachable through the event handlers it registered
    ''' on the dialog, progress bar and WebClient.
    ''' </summary>
    Public Shared Sub Display(ByVal p_AutoDownload As Boolean)
        Dim l_Dialog As New DownloadProgressDialog
        Dim l_controller = New DownloadProgressDialogController(l_Dialog, p_AutoDownload)
        l_controller.DisplayDialog()
    End Sub

    ''' <summary>
    ''' Order matters: the localizer and the Initializing mode must be set before any UpdateDialog
    ''' call, and the URL is built once here for both downloads and the status texts.
    ''' </summary>
    Friend Sub New(ByVal p_Dialog As DownloadProgressDialog, ByVal p_AutoDownload As Boolean)
        m_dialog = p_Dialog
        m_Localizer = m_dialog.Localizer
        m_AutoDownload = p_AutoDownload

        m_DownloadProgressMode = DownloadProgressMode.Initializing
        m_DownloadURL = BuildURL()

        ' The 0 to 100 range matches WebClient's ProgressPercentage, so percentages can be
        ' assigned to Position directly.
        Dim l_ProgressBar = m_dialog.DXProgressDownload
        l_ProgressBar.Properties.PercentView = True
        l_ProgressBar.Properties.Minimum = 0
        l_ProgressBar.Properties.Maximum = 100
        l_ProgressBar.Properties.ShowTitle = True

        AddHandler m_WebClient.DownloadFileCompleted, AddressOf DownloadFileCompleteCallback
        AddHandler m_WebClient.DownloadProgressChanged, AddressOf DownloadProgressCallback
        AddHandler m_dialog.DXProgressDownload.CustomDisplayText, AddressOf DXProgressDownload_CustomDisplayText
    End Sub

    Public Sub DisplayDialog()
        g_DebugLog.WriteText("DownloadProgressDialogController::DisplayDialog", False)
        UpdateDialog()
        ' Shows the dialog modeless, anchored at the upper right of the parent window whose handle
        ' comes from configuration.
        g_Context.DisplayModelessWindow(m_dialog, Nothing, New FormPosition(g_Configuration.ParentHwnd, m_dialog, FormPosition.AnchorPoint.UpperRight))
        ' With auto-download the download starts as soon as the window is shown.
        If m_AutoDownload Then
            Dialog_DownloadStarted()
        End If
    End Sub

    ''' <summary>
    ''' Maps the current mode to a localized status key. The URL is passed as the argument only for
    ''' the Initializing, Starting, InProgress and Failed texts.
    ''' </summary>
    Private Sub UpdateDialog()
        Dim l_Status As String
        Select Case m_DownloadProgressMode
            Case DownloadProgressMode.None
                l_Status = m_Localizer.ControlText("DXLabelInfo", "DownloadStatus_None", Nothing, Nothing, Nothing, Nothing)
            Case DownloadProgressMode.Initializing
                l_Status = m_Localizer.ControlText("DXLabelInfo", "DownloadStatus_Initializing", m_DownloadURL, Nothing, Nothing, Nothing)
            Case DownloadProgressMode.Starting
                l_Status = m_Localizer.ControlText("DXLabelInfo", "DownloadStatus_Searching", m_DownloadURL, Nothing, Nothing, Nothing)
            Case DownloadProgressMode.InProgress
                l_Status = m_Localizer.ControlText("DXLabelInfo", "DownloadStatus_Downloading", m_DownloadURL, Nothing, Nothing, Nothing)
            Case DownloadProgressMode.Failed
                l_Status = m_Localizer.ControlText("DXLabelInfo", "DownloadStatus_Failed", m_DownloadURL, Nothing, Nothing, Nothing)
            Case DownloadProgressMode.CanceledByUser
                l_Status = m_Localizer.ControlText("DXLabelInfo", "DownloadStatus_CanceledByUser", Nothing, Nothing, Nothing, Nothing)
            Case DownloadProgressMode.Success
                l_Status = m_Localizer.ControlText("DXLabelInfo", "DownloadStatus_Complete", Nothing, Nothing, Nothing, Nothing)
            Case Else
                l_Status = ""
        End Select
        m_dialog.ConfigureDialogState(l_Status, m_DownloadProgressMode)
        ' Refresh repaints at once, so a new status shows even when the caller goes on to block
        ' the same thread.
        m_dialog.Refresh()
    End Sub

    ''' <summary>
    ''' Example of the chosen text: Position 0 gives the Initializing text, 100 gives Complete, and
    ''' 42 gives the Running text with "42" as its argument.
    ''' </summary>
    Private Sub DXProgressDownload_CustomDisplayText(sender As Object, e As CustomDisplayTextEventArgs)
        Dim l_DisplayText As String

        Select Case m_dialog.DXProgressDownload.Position
            Case 0
                l_DisplayText = m_Localizer.ControlText("DXProgressDownload", "Initializing", Nothing, Nothing, Nothing, Nothing)
            Case 100
                l_DisplayText = m_Localizer.ControlText("DXProgressDownload", "Complete", Nothing, Nothing, Nothing, Nothing)
            Case Else
                l_DisplayText = m_Localizer.ControlText("DXProgressDownload", "Running", m_dialog.DXProgressDownload.Position.ToString, Nothing, Nothing, Nothing)
        End Select

        e.DisplayText = l_DisplayText
    End Sub

    ''' <summary>
    ''' Only closes the dialog; stopping a running download is left to Dialog_Closing.
    ''' </summary>
    Private Sub Dialog_DownloadCancelledByUser() Handles m_dialog.DownloadCancelledByUser
        g_DebugLog.WriteText("DownloadProgressDialogController::Dialog_DownloadCancelledByUser", False)
        Dialog_CloseAndDispose()
    End Sub

    ''' <summary>
    ''' The renamed file from the first request becomes the target of the second, asynchronous
    ''' download, which writes to the same path.
    ''' </summary>
    Private Sub Dialog_DownloadStarted()
        g_DebugLog.WriteText("DownloadProgressDialogController::Dialog_DownloadStartedByUser", False)
        m_DownloadProgressMode = DownloadProgressMode.Starting
        UpdateDialog()

        ' Generate a temporary name for out tempory download file.
        g_TempDownloadFullPath = Path.GetTempFileName  ' this will produce something like ...\AppData\Local\Temp\dddmp8q0.tmp, though it is guaranteed to be unique

        ' GetTempFileName has already created an empty unique file, so the synchronous download
        ' has a target to write to.
        Try
            ' Now we know what the file is going to be called, rename our temp name, as sometimes it can cause an issue when there is a dot in the file (e.g. setupname-2.7.exe)

            Dim l_WebClientEx = New WebClientEx(WebClientEx.WebRequestMethod.GET)

            ' Synchronous request; the server-supplied file name is read from the WebClientEx
            ' afterwards.
            l_WebClientEx.DownloadFile(m_DownloadURL, g_TempDownloadFullPath)

            ' we now know what the file is going to be called (setupname-2.7.exe)
            g_DownloadFileName = Path.GetFileName(l_WebClientEx.FileName)

            ' Rename it to the actual installer file name we got back from the server
            Dim l_TempFolder As String = Path.GetFullPath(Path.GetTempPath)
            ' GetFullPath resolves relative segments. For a temp folder C:\T\ and the name
            ' setup-2.7.exe the result is C:\T\setup-2.7.exe, whose directory C:\T equals the
            ' trimmed temp folder. A name of ".." resolves to C:\, which does not match, so the
            ' code throws and the Catch sets Failed.
            Dim l_NewFilename As String = Path.GetFullPath(Path.Combine(l_TempFolder, g_DownloadFileName))
            If Not String.Equals(Path.GetDirectoryName(l_NewFilename), l_TempFolder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidDataException("Unexpected installer file name.")
            End If

            ' Copy the temp file to a PROPER temp name
            Dim l_File As New FileInfo(g_TempDownloadFullPath)
            ' Overwrite is true, so an earlier installer with the same name in the temp folder is
            ' replaced; the GetTempFileName file is then deleted.
            l_File.CopyTo(l_NewFilename, True)
            l_File.Delete() ' get rid of the original 
            ' From here on, the asynchronous download and CleanUpTempFile both use the renamed
            ' path.
            g_TempDownloadFullPath = l_NewFilename   ' update the path 

            DownLoadFileInBackground(m_DownloadURL)
        Catch e As Exception
            m_DownloadProgressMode = DownloadProgressMode.Failed
            UpdateDialog()
        End Try
    End Sub

    Private Sub Dialog_Closing() Handles m_dialog.DialogClosing
        g_DebugLog.WriteText("DownloadProgressDialogController::Dialog_Closing", False)

        ' Cancels a running asynchronous download before the client is disposed and cleared.
        If m_WebClient.IsBusy Then
            m_WebClient.CancelAsync()
        End If
        m_WebClient.Dispose()
        m_WebClient = Nothing
    End Sub

    Private Sub Dialog_DialogClosedByUser() Handles m_dialog.DialogClosedByUser
        g_DebugLog.WriteText("DownloadProgressDialogController::Dialog_DialogClosedByUser", False)
        Dialog_CloseAndDispose()
    End Sub

    ''' <summary>
    ''' StartupForm.DialogCount goes up on activation and down on deactivation, so it stays balanced
    ''' only if both events arrive in pairs.
    ''' </summary>
    Private Sub Dialog_DialogActivated(p_Active As Boolean) Handles m_dialog.DialogActivated
        g_DebugLog.WriteText($"DownloadProgressDialogController::Dialog_DialogActivated: {p_Active}", False)
        If p_Active Then
            StartupForm.DialogCount += 1
        Else
            StartupForm.DialogCount -= 1
        End If
    End Sub

    ''' <summary>
    ''' UpdateURL is joined with "&amp;", so it must already carry a query string. For example
    ''' "base?p=1" with version 2.7 and build 15 gives
    ''' "base?p=1&amp;installed_version=2.7&amp;installed_build=15". UpdateURL is part of the format
    ''' string, so it must not contain braces.
    ''' </summary>
    Public Function BuildURL() As String
        Dim l_Url As String = String.Format(g_Configuration.UpdateURL & "&installed_version={0}&installed_build={1}", g_Configuration.UpdateVersion, g_Configuration.UpdateBuildNumber)
        g_DebugLog.WriteText($"DownloadProgressDialogController::BuildURL:URL={l_Url}", False)
        Return l_Url
    End Function

    ''' <summary>
    ''' DownloadFileAsync returns at once; progress and completion arrive through the handlers
    ''' registered in the constructor. If starting it throws, CancelAsync is called.
    ''' </summary>
    Public Sub DownLoadFileInBackground(address As String)
        Try
            m_DownloadProgressMode = DownloadProgressMode.InProgress
            UpdateDialog()

            m_WebClient.DownloadFileAsync(New Uri(address), g_TempDownloadFullPath)
        Catch e As Exception
            m_WebClient.CancelAsync()
        End Try
    End Sub

    ''' <summary>
    ''' Cancelled is checked before Error, so a cancelled download counts as CanceledByUser even if
    ''' an error is also set. A partial file is deleted only on cancel or failure. On success the
    ''' file is kept for the install dialog.
    ''' </summary>
    Private Sub DownloadFileCompleteCallback(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        g_DebugLog.WriteText("DownloadProgressDialogController::DownloadFileCompleteCallback", False)
        ' Handle any exceptions that may have occured and clean up the file (partially downloaded)
        If e.Cancelled Then
            m_DownloadProgressMode = DownloadProgressMode.CanceledByUser
            UpdateDialog()
            CleanUpTempFile()
        ElseIf e.Error IsNot Nothing Then
            m_DownloadProgressMode = DownloadProgressMode.Failed
            UpdateDialog()
            CleanUpTempFile()
        Else
            m_DownloadProgressMode = DownloadProgressMode.Success
            UpdateDialog()
            InstallDialogController.Display()
            Dialog_CloseAndDispose()
        End If
    End Sub

    ''' <summary>
    ''' Deletes only when the file exists, so calling it again does no harm.
    ''' </summary>
    Private Sub CleanUpTempFile()
        g_DebugLog.WriteText("DownloadProgressDialogController::CleanUpTempFile", False)
        Dim l_TempfileInfo As New FileInfo(g_TempDownloadFullPath)
        If l_TempfileInfo.Exists Then
            l_TempfileInfo.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Setting Position makes the progress bar raise CustomDisplayText, which rebuilds the
    ''' percentage text.
    ''' </summary>
    Private Sub DownloadProgressCallback(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        ' Update the download progress bar
        m_dialog.DXProgressDownload.Position = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Disposes only if Close left the dialog undisposed, so Dispose is not called on an already
    ''' disposed form.
    ''' </summary>
    Private Sub Dialog_CloseAndDispose()
        g_DebugLog.WriteText("DownloadProgressDialogController::Dialog_CloseAndDispose", False)
        m_dialog.Close()
        If Not m_dialog.IsDisposed Then
            m_dialog.Dispose()
        End If
    End Sub
End Class
