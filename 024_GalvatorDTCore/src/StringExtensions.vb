Imports System.Runtime.CompilerServices

''' <summary>
''' StringUtil's leading/trailing removal as String extension methods.
''' </summary>
Public Module StringExtensions

    ''' <summary>
    ''' Called as text.RemoveLeadingString(prefix); the receiver becomes the string searched, and a
    ''' Nothing receiver still reaches StringUtil because extension calls do not dereference it.
    ''' </summary>
    <Extension>
    Public Function RemoveLeadingString(p_StringToSearch As String, p_StringToRemove As String) As String
        Return StringUtil.RemoveLeadingString(p_StringToSearch, p_StringToRemove)
    End Function

    ''' <summary>
    ''' Mirror of the leading version; the trailing rule is StringUtil's.
    ''' </summary>
    <Extension>
    Public Function RemoveTrailingString(p_StringToSearch As String, p_StringToRemove As String) As String
        Return StringUtil.RemoveTrailingString(p_StringToSearch, p_StringToRemove)
    End Function

End Module
