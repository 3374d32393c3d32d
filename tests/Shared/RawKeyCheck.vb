Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>Finds texts that show a raw resource key ("&lt;key&gt;"), which the string table answers for a key it lacks.</summary>
Public Module RawKeyCheck

    Public Function IsRawKey(p_Text As String) As Boolean
        Return Regex.IsMatch(If(p_Text, ""), "<[\w.]+_[\w.]+>")
    End Function

    ''' <summary>The control's and its children's texts that are raw keys, each as "Name: text".</summary>
    Public Function RawKeys(p_Control As Control) As IEnumerable(Of String)
        Dim l_Own = If(IsRawKey(p_Control.Text), {p_Control.Name & ": " & p_Control.Text}, {})
        Return l_Own.Concat(p_Control.Controls.Cast(Of Control)().SelectMany(AddressOf RawKeys))
    End Function

End Module
