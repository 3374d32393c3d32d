Imports System.Collections
Imports System.Resources
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>Finds texts that show a raw resource key ("&lt;key&gt;"), which the string table answers for a key it lacks,
''' and texts that only repeat their own key ("Window caption" for ..._WindowCaption, "File filter" for ..._FileFilter).</summary>
Public Module RawKeyCheck

    Public Function IsRawKey(p_Text As String) As Boolean
        Return Regex.IsMatch(If(p_Text, ""), "<[\w.]+_[\w.]+>")
    End Function

    ''' <summary>Whether the text is an English string table entry that only spells out the end of its key, also as a
    ''' window caption after the product name ("Product - Window caption", as GalvatorForm shows it).</summary>
    Public Function IsKeyEcho(p_Text As String) As Boolean
        Return Not String.IsNullOrEmpty(p_Text) AndAlso (s_EchoTexts.Value.Contains(p_Text) OrElse s_EchoTexts.Value.Contains(Regex.Replace(p_Text, "^.+? - ", "")))
    End Function

    ''' <summary>Whether the text is a raw key or a key echo.</summary>
    Public Function ShowsKey(p_Text As String) As Boolean
        Return IsRawKey(p_Text) OrElse IsKeyEcho(p_Text)
    End Function

    ''' <summary>The control's and its children's texts that are raw keys or key echoes, each as "Name: text".</summary>
    Public Function RawKeys(p_Control As Control) As IEnumerable(Of String)
        Dim l_Own = If(ShowsKey(p_Control.Text), {p_Control.Name & ": " & p_Control.Text}, {})
        Return l_Own.Concat(p_Control.Controls.Cast(Of Control)().SelectMany(AddressOf RawKeys))
    End Function

    ' Entries of the loaded English string tables whose letters are those of a run of whole key parts ending in one that
    ' names a kind of text (caption, title, label, tooltip, prompt, filter, button, exception, tab, dialog ...), a
    ' validation template (WithValidationName) or, after ControlCaption_, a control (LabelX, CheckBoxX, OptionX):
    ' "Title tab" for OptionsDialog_TitleTab_ControlCaption_Text. A newer kind standing alone as a part ("Prompt", a
    ' combo item) and a message that begins with "Option" are no echoes. An enum member's text (EnumText_...) rightly
    ' spells out the member, such as a schedule column named Title.
    Private ReadOnly s_Kind As New Regex("(?i:(Caption|Title|Label|Text|Suffix|Prefix|Tooltip|Message|[a-z](Filter|Button|Prompt|String|Exception|Tab|Dialog|Subject|Keywords))|_WithValidationNames?)$|_ControlCaption_(Label|CheckBox|Option)[A-Z][A-Za-z]*$")

    Private Function Letters(p_Text As String) As String
        Return Regex.Replace(p_Text, "[^A-Za-z]", "").ToLowerInvariant()
    End Function

    Private Function EchoesKey(p_Key As String, p_Text As String) As Boolean
        Dim l_Parts = p_Key.Split("_"c)
        Return Not p_Key.StartsWith("EnumText_") AndAlso Letters(p_Text) <> "" AndAlso Enumerable.Range(1, l_Parts.Length).Any(
            Function(j) s_Kind.IsMatch(String.Join("_", l_Parts, 0, j)) AndAlso
                        Enumerable.Range(0, j).Any(Function(i) Letters(String.Concat(l_Parts.Skip(i).Take(j - i))) = Letters(p_Text)))
    End Function

    Private ReadOnly s_EchoTexts As New Lazy(Of HashSet(Of String))(
        Function()
            Dim l_Echoes As New HashSet(Of String)
            For Each l_Assembly In AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.IsDynamic)
                For Each l_Name In l_Assembly.GetManifestResourceNames().Where(Function(n) n.EndsWith("StringResources_EN.resources"))
                    Using l_Reader As New ResourceReader(l_Assembly.GetManifestResourceStream(l_Name))
                        For Each l_Entry As DictionaryEntry In l_Reader
                            Dim l_Text = TryCast(l_Entry.Value, String)
                            If l_Text IsNot Nothing AndAlso EchoesKey(CStr(l_Entry.Key), l_Text) Then l_Echoes.Add(l_Text)
                        Next
                    End Using
                Next
            Next
            Return l_Echoes
        End Function)

End Module
