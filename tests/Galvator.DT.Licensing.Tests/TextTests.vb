Imports System.Text.RegularExpressions

' The licence manager and borrow dialog show English text: a key the string table lacks would show as "<key>".
Public Class TextTests

    <Fact>
    Public Sub LicenceManagerAndBorrowDialogShowNoRawKey()
        Dim l_Context As New TestContext()
        Dim l_Raw As New List(Of String)
        Dim l_HelpTip As String = Nothing
        Using New UiScript(UiScript.On(Of LicenseDisplayDialog)(Sub(f)
                                                                     l_Raw.AddRange(RawKeys(f))
                                                                     ' The bottom-left button is the image-only Help button: its tooltip names it.
                                                                     l_HelpTip = Find(Of DevExpress.XtraEditors.SimpleButton)(f, "DXButtonHelp").ToolTip
                                                                     f.Close()
                                                                 End Sub))
            LicenseDisplayDialogController.Display(l_Context, IntPtr.Zero)
        End Using
        Library.Initialize(LibraryMode.ClientSoftware, l_Context.Language, IntPtr.Zero)
        Try
            Using l_Script As New UiScript(UiScript.On(Of BorrowDialog)(Sub(f)
                                                                            l_Raw.AddRange(RawKeys(f))
                                                                            Click(f, "DXButtonCancel")
                                                                        End Sub))
                BorrowDialog.DisplayDialog(Nothing, New License(LicenseInfo(LicenseSource.ConcurrentNetwork)))
                ' A message the dialogs show is text too.
                l_Raw.AddRange(l_Script.Messages.Where(Function(m) Regex.IsMatch(m, "<[\w.]+_[\w.]+>")))
            End Using
        Finally
            Library.Free()
        End Try
        Assert.Equal("Help", l_HelpTip)
        Assert.Empty(l_Raw)
    End Sub

End Class
