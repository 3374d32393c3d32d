''' <summary>
''' Reads a fixed sequence of string fields from an array and returns each one as a plain string,
''' formula text, worksheet range, integer or correlation method. Every getter reads through
''' GetString, which advances one shared cursor. Callers must therefore request fields in exactly
''' the order they appear in the array. The constructor reads Excel's list and decimal separators
''' once from the worksheet's application. GetResolvedFunction later uses them to turn
''' locale-formatted formula text into comma and period form.
''' </summary>
Public Class CorrelationScanConstructorInfo

    Public Sub New(ByVal p_Info As String(), ByVal p_ExcelContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet)

        m_Info = p_Info
        m_CurrentIndex = 0

        Dim application As Microsoft.Office.Interop.Excel.Application = p_ExcelContextWorksheet.Application
        m_ListSeparator = application.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlListSeparator)
        m_DecimalSeparator = application.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlDecimalSeparator)
        application = Nothing

        ' Translation is skipped when both separators already match the US English comma and
        ' period.
        m_FunctionsNeedTranslation = (m_ListSeparator <> ",") Or (m_DecimalSeparator <> ".")

    End Sub

    Public Function GetString() As String
        ' There is no bounds check, so reading past the last field throws
        ' IndexOutOfRangeException.
        Dim value As String = m_Info(m_CurrentIndex)
        m_CurrentIndex += 1
        Return value
    End Function

    Public Function GetResolvedFunction() As String

        Dim function_name As String = GetString()

        If (m_FunctionsNeedTranslation) Then
            ' The placeholder characters stop the two swaps from colliding. With list ";" and
            ' decimal ",", the text "1,5;2" becomes "1.5,2". Direct replacement would first give
            ' "1,5,2" and then "1.5.2".
            function_name = function_name.Replace(m_ListSeparator, ChrW(1))
            function_name = function_name.Replace(m_DecimalSeparator, ChrW(2))
            function_name = function_name.Replace(ChrW(1), ",")
            function_name = function_name.Replace(ChrW(2), ".")
        End If

        Return function_name

    End Function

    Public Function GetRange(ByVal p_ExcelContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet) As Microsoft.Office.Interop.Excel.Range
        Return Galvator.DT.XLUtil.XLRange.FromUSEnglishString(Me.GetString(), p_ExcelContextWorksheet)
    End Function

    Public Function GetInteger() As Integer
        Dim int_value_string As String = Me.GetString()
        If (Not Galvator.DT.Core.StringUtil.IsInteger(int_value_string, 0, Integer.MaxValue)) Then
            Throw New InvalidOperationException("Unable to read integer value.")
        Else
            Return CInt(int_value_string)
        End If
    End Function

    Public Function GetCorrelationMethod() As CorrelationMethod

        Dim method As CorrelationMethod

        ' UCase makes the match case-insensitive, so "copula" and "Copula" both map to Copula.
        Select Case UCase(Me.GetString())
            Case "COPULA"
                method = CorrelationMethod.Copula
            Case "CORRMAT"
                method = CorrelationMethod.Matrix
            Case Else
                Throw New InvalidOperationException("Unable to read correlation method.")
        End Select

        Return method

    End Function

#Region " Private Member Variables "

    Private m_Info As String()
    Private m_CurrentIndex As Integer
    Private m_FunctionsNeedTranslation As Boolean
    Private m_DecimalSeparator As String
    Private m_ListSeparator As String

#End Region

End Class
