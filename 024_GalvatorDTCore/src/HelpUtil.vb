''' <summary>
''' Shows product help either online, by launching a URL with the context id appended, or locally
''' through HtmlHelp in Hhctrl.ocx. A context of 0 means no topic: the URL is opened unchanged, or
''' the local file opens at its table of contents.
''' </summary>
Public Class HelpUtil

    Private Declare Ansi Function HtmlHelp Lib "Hhctrl.ocx" Alias "HtmlHelpA" (
        ByVal hWndCaller As Integer,
        ByVal pszFile As String,
        ByVal uCommand As Integer,
        ByVal dwData As Integer) As Integer

    Private Const HH_DISPLAY_TOC As Integer = &H1

    '   displays a Topic identified by the mapped number
    Private Const HH_HELP_CONTEXT As Integer = &HF

    Public Shared Sub DisplayHelp_Online(ByVal p_HelpContext As Integer, ByVal p_HelpURL As String)

        If p_HelpContext <> 0 Then
            ' Context 42, for example, turns the URL into URL#cshid=42.
            p_HelpURL &= "#cshid=" & p_HelpContext
        End If

        Process.Start(p_HelpURL)

    End Sub

    Public Shared Sub DisplayHelp_Local(ByVal p_HelpContext As Integer, ByVal p_HelpLocalFilePath As String, ByVal p_Language As Language)

        Dim _command As Integer
        If p_HelpContext = 0 Then
            _command = HH_DISPLAY_TOC
        Else
            _command = HH_HELP_CONTEXT
        End If

        Dim _ret As Integer = HtmlHelp(0, p_HelpLocalFilePath, _command, p_HelpContext)

        ' HtmlHelp returns 0 when nothing was shown, and that case becomes a localized exception.
        If _ret = 0 Then

            '   failed to display
            Throw New Exception(Localization.CommonString(CommonString.MessageUnableToDisplayX, p_Language, "Context Help File", Nothing, Nothing))

        End If

    End Sub

End Class
