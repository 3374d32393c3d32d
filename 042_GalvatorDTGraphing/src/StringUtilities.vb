' Provides string helpers for the graphing code: splitting off delimited tokens, parsing numbers
' with an optional percent sign, and guarding Replace against empty input.
Option Explicit On
Option Strict On

''' <summary>
''' Contains utility functions pertaining to <see cref="System.String"/> objects.
''' </summary>
Friend Module StringUtilities

#Region " Public Interface "

    ''' <summary>
    ''' Returns the text before the first case-insensitive match of the delimiter and removes both
    ''' from s. For example, s "aXbxc" with delimiter "x" returns "a" and leaves "bxc". Without a
    ''' match, it returns all of s and empties it. An empty s returns "" before the delimiter is
    ''' checked.
    ''' </summary>
    Public Function NextSubString(ByRef s As String, p_Delimiter As String) As String
        Dim subStrEnd As Integer

        If s = "" Then
            Return ""
        End If

        If p_Delimiter = "" Then
            Throw New ArgumentException("Delimiter")
        End If

        subStrEnd = InStr(UCase(s), UCase(p_Delimiter))

        If subStrEnd = 0 Then
            Dim retVal As String = s
            s = ""
            Return retVal
        Else
            Dim retVal As String = Left(s, subStrEnd - 1)

            If subStrEnd + Len(p_Delimiter) <= Len(s) Then
                s = Mid(s, subStrEnd + Len(p_Delimiter))
            Else
                s = ""
            End If

            Return retVal
        End If
    End Function

    ''' <summary>
    ''' Removes a trailing "%" and divides by 100, so " 25% " gives 0.25. Text that is not numeric
    ''' returns NaN instead of throwing. IsNumeric and CDbl both parse with the current culture.
    ''' </summary>
    Public Function ParseDouble(p_String As String, p_PercentageAllowed As Boolean) As Double
        Dim percentage As Boolean

        p_String = Trim(p_String)

        If p_PercentageAllowed AndAlso
                p_String.EndsWith("%") Then
            percentage = True
            p_String = p_String.Remove(Len(p_String) - 1, 1)
        End If

        If Not IsNumeric(p_String) Then
            Return Double.NaN

        ElseIf percentage Then
            Return CDbl(p_String) / 100

        Else
            Return CDbl(p_String)

        End If
    End Function

    Public Function SafeReplace(p_Expression As String, p_Find As String, p_ReplaceWith As String) As String
        ' Empty or Nothing input returns "" without calling Replace.
        If p_Expression = "" Then
            Return ""
        Else
            Return Replace(p_Expression, p_Find, p_ReplaceWith)
        End If
    End Function

    ''' <summary>
    ''' Returns its argument unchanged.
    ''' </summary>
    Public Function UTStr(p_String As String) As String
        Return p_String
    End Function

#End Region

End Module
