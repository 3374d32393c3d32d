' Holds report page settings (paper kind, page size, orientation and four margins) and converts
' them to and from one string. Each value is written as its label, the value's length, "DAT:" and
' the value, and the entries are concatenated. Reading searches for each label and falls back to a
' default when the entry is missing, empty or unreadable. The constructor's defaults describe
' Letter paper with 0.25 margins.
Imports System.Drawing.Printing
Imports System.Windows.Forms.Design


Public Class ReportPreviewPageSettings

    Public Const INTERNAL_RANGE_NAME_REPORT_PREVIEW_PREFIX As String = "_Galvator_ReportPreview_"

    Public Property PaperKind As PaperKind
    Public Property PageWidth As Integer
    Public Property PageHeight As Integer
    Public Property PageOrientationLandscape As Boolean
    Public Property MarginLeft As Single
    Public Property MarginTop As Single
    Public Property MarginRight As Single
    Public Property MarginBottom As Single

    Public Sub New()
        'defaults
        MarginLeft = 0.25F
        MarginTop = 0.25F
        MarginRight = 0.25F
        MarginBottom = 0.25F
        PaperKind = Printing.PaperKind.Letter
        ' PaperSize dimensions are in hundredths of an inch, so 850 x 1100 is 8.5 x 11 inch
        ' Letter; its width and height become the default page size.
        Dim defaultPaperSize As New PaperSize("Letter", 850, 1100)
        defaultPaperSize.RawKind = PaperKind
        PageWidth = defaultPaperSize.Width
        PageHeight = defaultPaperSize.Height
    End Sub

    ' read report page options from a concatenated serial string
    Public Shared Sub RestoreStoredSettings(ByVal p_SerialString As String, ByVal p_PageSettings As ReportPreviewPageSettings)
        If p_PageSettings Is Nothing Then
            p_PageSettings = New ReportPreviewPageSettings
        End If
        p_PageSettings.PaperKind = GetParameterFromString(Of Printing.PaperKind)(p_SerialString, "PPK:", Printing.PaperKind.Letter)
        ' Nothing as an Integer default means 0 when the entry is absent.
        p_PageSettings.PageWidth = GetParameterFromString(Of Integer)(p_SerialString, "PGW:", Nothing)
        p_PageSettings.PageHeight = GetParameterFromString(Of Integer)(p_SerialString, "PGH:", Nothing)
        p_PageSettings.PageOrientationLandscape = GetParameterFromString(Of Boolean)(p_SerialString, "PGO:", False)
        p_PageSettings.MarginLeft = GetParameterFromString(Of Single)(p_SerialString, "MGL:", 0.25F)
        p_PageSettings.MarginRight = GetParameterFromString(Of Single)(p_SerialString, "MGR:", 0.25F)
        p_PageSettings.MarginTop = GetParameterFromString(Of Single)(p_SerialString, "MGT:", 0.25F)
        p_PageSettings.MarginBottom = GetParameterFromString(Of Single)(p_SerialString, "MGB:", 0.25F)
    End Sub


    Public Shared Function GetParameterFromString(Of T)(p_SerialString As String, p_ParameterLabel As String, p_DefaultValue As T) As T
        Try
            ' InStr is 1-based and returns 0 when the label is absent, which leads to the default.
            Dim positionStart As Integer = InStr(p_SerialString, p_ParameterLabel)
            If positionStart <> 0 Then
                Dim positionData As Integer = InStr(positionStart, p_SerialString, "DAT:")
                If positionData <> 0 Then
                    ' The digits between the label and the first following DAT: give the value
                    ' length; for "PGW:3DAT:850" the label is at 1 and DAT: at 6, so Mid reads 1
                    ' character from position 5, giving 3.
                    Dim ValueLength As Integer = CInt(Mid(p_SerialString, positionStart + Len(p_ParameterLabel), positionData - (positionStart + 4)))
                    If ValueLength <> 0 Then
                        Dim v As String = Mid(p_SerialString, positionData + 4, ValueLength)
                        ' Booleans are stored as T or F; anything other than T reads as False.
                        If GetType(T) Is GetType(Boolean) Then
                            If v = "T" Then
                                Return CType(CObj(True), T)
                            Else
                                Return CType(CObj(False), T)
                            End If
                        End If
                        ' Other types go through the Object-to-T conversion; a failure there, or a
                        ' non-numeric length above, is caught below and yields the default.
                        Return CType(CObj(v), T)
                    End If
                End If
            End If
            Return p_DefaultValue
        Catch ex As Exception
            Return p_DefaultValue
        End Try
    End Function


    ' return a concatenated serial string containing report page options
    Public Shared Function GenerateSerializedStringFromSettings(p_Settings As ReportPreviewPageSettings) As String
        Dim serial As String = Nothing
        ' PaperKind is written as its integer value; the entries are appended in turn, and &
        ' treats the initial Nothing as an empty string.
        serial &= StringParameterFromValue(CInt(p_Settings.PaperKind), "PPK:")
        serial &= StringParameterFromValue(p_Settings.PageWidth, "PGW:")
        serial &= StringParameterFromValue(p_Settings.PageHeight, "PGH:")
        serial &= StringParameterFromValue(p_Settings.PageOrientationLandscape, "PGO:")
        serial &= StringParameterFromValue(p_Settings.MarginLeft, "MGL:")
        serial &= StringParameterFromValue(p_Settings.MarginTop, "MGT:")
        serial &= StringParameterFromValue(p_Settings.MarginRight, "MGR:")
        serial &= StringParameterFromValue(p_Settings.MarginBottom, "MGB:")
        Return serial
    End Function

    ''' <summary>
    ''' Formats one entry as label, character count of the value text, "DAT:", then the value;
    ''' PageWidth 850 with "PGW:" gives "PGW:3DAT:850", and True with "PGO:" gives "PGO:1DAT:T".
    ''' </summary>
    Public Shared Function StringParameterFromValue(Of T)(p_Value As T, p_ParameterLabel As String) As String
        Dim v As String
        If GetType(T) Is GetType(Boolean) Then
            ' Boolean.ToString gives True or False, which CBool parses back before the one-letter
            ' form is chosen.
            If CBool(p_Value.ToString) Then
                v = "T"
            Else
                v = "F"
            End If
        Else
            v = p_Value.ToString
        End If
        Return p_ParameterLabel & Len(v).ToString & "DAT:" & v
    End Function

End Class
