' Gets a localized description of one argument of a named distribution from a native library. The
' two Declare statements bind the same exported function from the 32-bit and 64-bit DLLs. The
' shared wrapper picks the binding that matches the running process, passes a 1024-character
' buffer with its size and the language value, and returns what the native code wrote.
Imports System.Runtime.InteropServices
Imports System.Text

Public Class PdfLib

    ''' <summary>
    ''' Without an Ansi or Unicode keyword the Declare marshals as ANSI, and the buffer is passed as
    ''' an LPStr the native code writes into.
    ''' </summary>
    Private Declare Function pdfGetDistributionArgDescription86 Lib "pdflib8_x86.dll" Alias "pdfGetDistributionArgDescription" (ByVal p_DistributionName As String, ByVal p_ArgNum As Short, _
                                    ByVal p_LanguageID As Integer, ByVal p_MaxDescriptionLength As Integer, _
                                    <MarshalAs(UnmanagedType.LPStr)> ByVal p_Desciption As StringBuilder) _
                            As Integer

    Private Declare Function pdfGetDistributionArgDescription64 Lib "pdflib8_x64.dll" Alias "pdfGetDistributionArgDescription" (ByVal p_DistributionName As String, ByVal p_ArgNum As Short, _
                                ByVal p_LanguageID As Integer, ByVal p_MaxDescriptionLength As Integer, _
                                <MarshalAs(UnmanagedType.LPStr)> ByVal p_Desciption As StringBuilder) _
                        As Integer

    Public Shared Function pdfGetDistributionArgDescription(ByVal p_Language As Language, ByVal p_FunctionName As String, _
                            ByVal p_ArgIndex As Integer) As String

        Const p_MaxDescriptionLength As Integer = 1024
        Dim sb As New StringBuilder(p_MaxDescriptionLength)

        ' A process can only load a DLL of its own bitness, so the process bitness picks the
        ' binding.
        If Environment.Is64BitProcess Then
            ' The integer result is not read, the index narrows to Short, and the language enum
            ' passes as its integer value.
            pdfGetDistributionArgDescription64(p_FunctionName, p_ArgIndex, p_Language, p_MaxDescriptionLength, sb)
        Else
            pdfGetDistributionArgDescription86(p_FunctionName, p_ArgIndex, p_Language, p_MaxDescriptionLength, sb)
        End If

        If True Then
            Return sb.ToString()
        End If

    End Function


End Class
