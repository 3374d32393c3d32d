''' <summary>Numbers as the dialogs written for this part show and read them in plain text fields.</summary>
Friend Module DialogNumberText

    ''' <summary>Reads a number; a trailing "%" divides it by 100 ("75%" is 0.75).</summary>
    Friend Function TryReadNumber(p_Text As String, ByRef p_Value As Double) As Boolean
        Dim l_Text = If(p_Text, "").Trim()
        Dim l_Percent = l_Text.EndsWith("%")
        If Not Double.TryParse(l_Text.TrimEnd("%"c).Trim(), p_Value) OrElse Double.IsNaN(p_Value) Then Return False
        If l_Percent Then p_Value /= 100
        Return True
    End Function

    ''' <summary>Reads numbers separated by semicolons; Nothing when one does not read.</summary>
    Friend Function TryReadNumbers(p_Text As String) As Double()
        Dim l_Values As New List(Of Double)
        For Each l_Part In If(p_Text, "").Split(";"c).Where(Function(s) s.Trim() <> "")
            Dim l_Value As Double
            If Not TryReadNumber(l_Part, l_Value) Then Return Nothing
            l_Values.Add(l_Value)
        Next
        Return l_Values.ToArray()
    End Function

End Module
