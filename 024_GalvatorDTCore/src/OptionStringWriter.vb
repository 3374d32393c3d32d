''' <summary>
''' Builds one delimited text line from typed values, added in call order. Booleans and doubles are
''' first turned into text according to the flags given to the constructor; strings pass through
''' unchanged.
''' </summary>
Public Class OptionStringWriter

    Private m_Delimiter As Char
    Private m_TranslateVB6StyleSpecialDoubleValues As Boolean
    Private m_BooleansEncodedAsNumbers As Boolean
    Private m_Items As List(Of String)

    Public Sub New(p_Delimiter As Char, Optional p_TranslateVB6StyleSpecialDoubleValues As Boolean = True, Optional p_BooleansEncodedAsNumbers As Boolean = False)
        m_Delimiter = p_Delimiter
        m_TranslateVB6StyleSpecialDoubleValues = p_TranslateVB6StyleSpecialDoubleValues
        m_BooleansEncodedAsNumbers = p_BooleansEncodedAsNumbers
        m_Items = New List(Of String)
    End Sub

    ReadOnly Property Text As String
        Get
            ' With no items this returns an empty string.
            Return String.Join(m_Delimiter, m_Items)
        End Get
    End Property

    Public Sub Add(p_Value As Boolean)
        If m_BooleansEncodedAsNumbers Then
            ' Booleans become "1"/"0" in numeric mode, otherwise the serialized form.
            m_Items.Add(If(p_Value, "1", "0"))
        Else
            m_Items.Add(StringUtil.BoolToSerializedString(p_Value))
        End If
    End Sub

    Public Sub Add(p_Value As Double)
        ' Optionally maps the special sentinel values before writing culture-independent text.
        If m_TranslateVB6StyleSpecialDoubleValues Then p_Value = FitLib.TranslateToFitLibDouble(p_Value)
        m_Items.Add(StringUtil.DoubleToInvariantText(p_Value))
    End Sub

    Public Sub Add(p_Value As Integer)
        m_Items.Add(p_Value)
    End Sub

    Public Sub Add(p_Value As String)
        ' Nothing is written as an empty field, so the field count still matches the number of
        ' calls.
        m_Items.Add(If(p_Value Is Nothing, "", p_Value))
    End Sub

End Class
