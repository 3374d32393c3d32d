''' <summary>
''' Splits one delimited string into pieces once, then hands them out in order through the GetNext
''' methods. Each GetNext call consumes exactly one piece and advances the shared cursor, so callers
''' must read fields in the order they appear in the text.
''' </summary>
Public Class OptionStringReader

    Dim m_TranslateVB6StyleSpecialDoubleValues As Boolean
    Dim m_Pieces As String()
    Dim m_CurrentIndex As Integer

    Public Sub New(ByVal p_SourceText As String, ByVal p_Delimiter As Char, Optional ByVal p_TranslateVB6StyleSpecialDoubleValues As Boolean = True)
        Me.m_TranslateVB6StyleSpecialDoubleValues = p_TranslateVB6StyleSpecialDoubleValues
        ' Split keeps empty pieces, so "a;;b" gives three items and an empty source gives one
        ' empty item.
        Me.m_Pieces = p_SourceText.Split(p_Delimiter)
        Me.m_CurrentIndex = 0
    End Sub

    Public Function GetNextString() As String
        ' There is no bounds check. Reading past NumItems raises IndexOutOfRangeException before
        ' the increment, so the cursor stays where it was.
        Dim l_Result = m_Pieces(m_CurrentIndex)
        m_CurrentIndex += 1
        Return l_Result
    End Function

    Public Function GetNextBoolean() As Boolean
        Dim l_TempNumber As String = GetNextString()
        ' Numeric text is rounded by CInt, so "0.4" reads as False and "2" as True. Any other text
        ' is handed to StringUtil.BoolFromSerializedString.
        If IsNumeric(l_TempNumber) Then
            Return CInt(l_TempNumber) <> 0
        Else
            Return StringUtil.BoolFromSerializedString(l_TempNumber)
        End If
    End Function

    Public Function GetNextInteger() As Integer
        Return CInt(GetNextString())
    End Function

    Public Function GetNextDouble() As Double
        Dim l_Result As Double = StringUtil.InvariantTextToDouble(GetNextString)
        If m_TranslateVB6StyleSpecialDoubleValues Then
            l_Result = FitLib.TranslateFromFitLibDouble(l_Result)
        End If
        Return l_Result
    End Function

    Public ReadOnly Property CurrentIndex() As Integer
        Get
            Return Me.m_CurrentIndex
        End Get
    End Property

    Public ReadOnly Property NumItems() As Integer
        Get
            Return m_Pieces.Count
        End Get
    End Property

End Class
