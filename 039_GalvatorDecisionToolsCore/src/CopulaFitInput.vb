' Wraps a handle to sample data held by the native fitting library, built either from an in-memory
' matrix with optional names or from bytes read off a stream. Every member forwards to a pair of
' native exports and picks the 64-bit or 32-bit library at each call from
' Environment.Is64BitProcess; most of them pass the returned status code to
' FitLib.HandleException. Stream persistence goes through a temporary file because the native
' interface only offers file-based create and write calls, and WriteToStream produces the bytes
' that the BinaryReader constructor reads back. PerformFit hands the stored data to the native
' fitter and returns a CopulaFitResult that holds either the new fit handle or an error message.
Imports System.Runtime.InteropServices
Imports Galvator

Public Class CopulaFitInput
    ''' <summary>
    ''' Public limits on sample count for callers to check before building an input; 1048576 is
    ''' 2^20.
    ''' </summary>
    Public Const MIN_NUM_SAMPLE_POINTS As Integer = 5
    Public Const MAX_NUM_SAMPLE_POINTS As Integer = 1048576

    ''' <summary>
    ''' Dimension limits per fitting method: the MLE cap of 50 is far tighter than the general and
    ''' KTAU caps of 1000, so a 60-variable input exceeds only the MLE cap.
    ''' </summary>
    Public Const MAX_NUM_FIT_DIMENSIONS As Integer = 1000
    Public Const MAX_NUM_MLE_FIT_DIMENSIONS As Integer = 50
    Public Const MAX_NUM_KTAU_FIT_DIMENSIONS As Integer = 1000

#Region "Declares"
    ''' <summary>
    ''' Each native entry point is declared twice with the same Alias, once per DLL bitness, and the
    ''' members below choose one at runtime, so a new export needs both declarations. Every call
    ''' returns an integer status, and PerformFit treats 0 as success.
    ''' </summary>
    Declare Function CopulaFitInputContainsTies86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputContainsTies" (p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer
    Declare Function CopulaFitInputContainsTies64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputContainsTies" (p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer

    Declare Function CopulaFitInputCreateFromFile86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputCreateFromFile" (<MarshalAs(UnmanagedType.LPWStr)> p_FileName As String, ByRef p_CopulaFitInputHandle As IntPtr) As Integer
    Declare Function CopulaFitInputCreateFromFile64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputCreateFromFile" (<MarshalAs(UnmanagedType.LPWStr)> p_FileName As String, ByRef p_CopulaFitInputHandle As IntPtr) As Integer

    Declare Function CopulaFitInputFree86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputFree" (p_CopulaFitInputHandle As IntPtr) As Integer
    Declare Function CopulaFitInputFree64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputFree" (p_CopulaFitInputHandle As IntPtr) As Integer

    ''' <summary>
    ''' The VB-suffixed export hands back a natively allocated SafeArray through the ByRef array, so
    ''' the caller passes Nothing and receives a filled Double(,).
    ''' </summary>
    Declare Function CopulaFitInputGetDataPair86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputGetDataPairVB" (p_CopulaFitInputHandle As IntPtr, p_FirstVariableIndex As Integer, p_SecondVariableIndex As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double) As Integer
    Declare Function CopulaFitInputGetDataPair64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputGetDataPairVB" (p_CopulaFitInputHandle As IntPtr, p_FirstVariableIndex As Integer, p_SecondVariableIndex As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double) As Integer

    Declare Function CopulaFitInputGetNumSamples86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputGetNumSamples" (p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer
    Declare Function CopulaFitInputGetNumSamples64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputGetNumSamples" (p_CopulaFitInputHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer

    Declare Function CopulaFitInputGetNumVariables86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputGetNumVariables" (p_CopulaFitInputHandle As IntPtr, ByRef p_NumVariables As Integer) As Integer
    Declare Function CopulaFitInputGetNumVariables64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputGetNumVariables" (p_CopulaFitInputHandle As IntPtr, ByRef p_NumVariables As Integer) As Integer

    Declare Unicode Function CopulaFitInputGetVariableName86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputGetVariableNameUnicode" (p_CopulaFitInputHandle As IntPtr, p_VaribaleIndex As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_VariableName As String) As Integer
    Declare Function CopulaFitInputGetVariableName64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputGetVariableNameUnicode" (p_CopulaFitInputHandle As IntPtr, p_VaribaleIndex As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_VariableName As String) As Integer

    ''' <summary>
    ''' Data and names cross as SafeArrays, with the names as BSTR elements. The demarginalized flag
    ''' is an Integer (1 or 0), and the new handle comes back ByRef.
    ''' </summary>
    Declare Unicode Function CopulaFitInputNew86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputNewUnicode" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef p_Names() As String, p_DataIsAlreadyDemarginalized As Integer, ByRef p_CopulaFitInputHandle As IntPtr) As Integer
    Declare Unicode Function CopulaFitInputNew64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputNewUnicode" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef p_Names() As String, p_DataIsAlreadyDemarginalized As Integer, ByRef p_CopulaFitInputHandle As IntPtr) As Integer

    Declare Function CopulaFitInputPerformFit86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputPerformFit" (p_CopulaFitInputHandle As IntPtr, p_TypeOfCopula As Integer, p_FittingMethod As Integer, p_ProgressMonitorHandle As IntPtr, ByRef p_CopulaFitHandle As IntPtr) As Integer
    Declare Function CopulaFitInputPerformFit64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputPerformFit" (p_CopulaFitInputHandle As IntPtr, p_TypeOfCopula As Integer, p_FittingMethod As Integer, p_ProgressMonitorHandle As IntPtr, ByRef p_CopulaFitHandle As IntPtr) As Integer

    Declare Function CopulaFitInputWriteToFile86 Lib "FitLib7_x86.dll" Alias "CopulaFitInputWriteToFile" (p_CopulaFitHandle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> p_FileName As String) As Integer
    Declare Function CopulaFitInputWriteToFile64 Lib "FitLib7_x64.dll" Alias "CopulaFitInputWriteToFile" (p_CopulaFitHandle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> p_FileName As String) As Integer
#End Region


    ''' <summary>
    ''' Native handle set by one of the constructors through a ByRef argument and passed to every
    ''' later call; nothing else in the class assigns it.
    ''' </summary>
    Private m_Handle As IntPtr

    ''' <summary>
    ''' Builds the native input directly from a samples matrix whose second dimension is the
    ''' variable count, which the name fallback below relies on.
    ''' </summary>
    Public Sub New(
        ByVal p_Data(,) As Double,
        ByVal p_Names() As String,
        ByVal p_DataIsAlreadyDemarginalized As Boolean)

        Dim l_Result As Integer
        ' Without names, one empty string per column is supplied so the names array still matches
        ' the variable count; a 100 by 3 matrix gets three empty names.
        If p_Names Is Nothing Then
            ReDim p_Names(0 To p_Data.GetLength(1) - 1)
            For i As Integer = 0 To p_Data.GetLength(1) - 1
                p_Names(i) = ""
            Next
        End If
        ' The Boolean flag is converted to 1 or 0 for the native Integer parameter.
        If System.Environment.Is64BitProcess Then
            l_Result = CopulaFitInputNew64(p_Data, p_Names, IIf(p_DataIsAlreadyDemarginalized, 1, 0), m_Handle)
        Else
            l_Result = CopulaFitInputNew86(p_Data, p_Names, IIf(p_DataIsAlreadyDemarginalized, 1, 0), m_Handle)
        End If
        FitLib.HandleException(l_Result, PalLanguageID.English, "")

    End Sub

    ''' <summary>
    ''' Rebuilds an input from bytes produced by WriteToStream: everything left in the reader's base
    ''' stream is copied to a temporary file, which the native library then loads. Reading runs to
    ''' the end of the stream, so the copula input must be the last data in it.
    ''' </summary>
    Public Sub New(ByVal br As System.IO.BinaryReader, ByVal p_NumBytesInStream As Long)
        Dim FILENAME As String
        FILENAME = System.IO.Path.GetTempPath() & "PalCopulaFitInput.tmp"
        ' Clears a leftover file from an earlier run; File.Delete does not throw when the file is
        ' absent. WriteToStream uses the same path.
        System.IO.File.Delete(FILENAME)

        Dim os As System.IO.Stream
        os = System.IO.File.Open(FILENAME, IO.FileMode.Create, IO.FileAccess.Write)
        Try
            'som binary reader does not tell us how many bytes are left, so let us read until EOF
            Dim buffer(0 To 9999) As Byte
            Dim l_NumRead As Integer
            Do
                ' Copies chunks of up to 10000 bytes until Read returns 0; a 25000-byte remainder
                ' takes reads of 10000, 10000 and 5000, then a fourth read that returns 0.
                l_NumRead = br.BaseStream.Read(buffer, 0, 10000)
                If l_NumRead = 0 Then Exit Do
                os.Write(buffer, 0, l_NumRead)
            Loop
            ' Closed before the native call so the written bytes are flushed and the file is not
            ' held open while the library reads it.
            os.Close()

            Dim l_ReturnValue As Integer
            If System.Environment.Is64BitProcess Then
                l_ReturnValue = CopulaFitInputCreateFromFile64(FILENAME, m_Handle)
            Else
                l_ReturnValue = CopulaFitInputCreateFromFile86(FILENAME, m_Handle)
            End If
            FitLib.HandleException(l_ReturnValue, PalLanguageID.English, "")
        Finally
            ' Closing a second time is harmless and covers a failure during copying; the temporary
            ' file is removed whether or not loading succeeded.
            os.Close()
            System.IO.File.Delete(FILENAME)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the native library whether the samples contain ties. The answer comes back as a count
    ''' written to l_NumSamples, and any nonzero count means True; any exception from the call or
    ''' from HandleException is caught and yields False.
    ''' </summary>
    Public Function ContainsTies() As Boolean
        Dim l_Result As Integer
        Dim l_NumSamples As Integer
        Try
            If System.Environment.Is64BitProcess Then
                l_Result = CopulaFitInputContainsTies64(m_Handle, l_NumSamples)
            Else
                l_Result = CopulaFitInputContainsTies86(m_Handle, l_NumSamples)
            End If
            FitLib.HandleException(l_Result, PalLanguageID.English, "")
        Catch E As Exception
            l_NumSamples = 0
        End Try
        Return (l_NumSamples <> 0)
    End Function
    ''' <summary>
    ''' Returns the samples of two variables as a 2-D array allocated on the native side; p_Data
    ''' starts as Nothing and is replaced through the ByRef SafeArray.
    ''' </summary>
    Public Function GetDataPair(ByVal p_FirstVariableIndex As Integer, ByVal p_SecondVariableIndex As Integer) As Double(,)
        Dim p_Data As Double(,) = Nothing
        Dim l_Result As Integer
        If System.Environment.Is64BitProcess Then
            l_Result = CopulaFitInputGetDataPair64(m_Handle, p_FirstVariableIndex, p_SecondVariableIndex, p_Data)
        Else
            l_Result = CopulaFitInputGetDataPair86(m_Handle, p_FirstVariableIndex, p_SecondVariableIndex, p_Data)
        End If
        FitLib.HandleException(l_Result, PalLanguageID.English, "")
        Return p_Data
    End Function

    ''' <summary>
    ''' Default property, so input(i) reads the name of variable i, which the native side writes
    ''' into the ByRef string.
    ''' </summary>
    Default Public ReadOnly Property VariableName(ByVal p_Index As Integer) As String
        Get
            Dim p_VariableName As String = ""
            Dim l_Result As Integer
            If System.Environment.Is64BitProcess Then
                l_Result = CopulaFitInputGetVariableName64(m_Handle, p_Index, p_VariableName)
            Else
                l_Result = CopulaFitInputGetVariableName86(m_Handle, p_Index, p_VariableName)
            End If
            FitLib.HandleException(l_Result, PalLanguageID.English, "")
            Return p_VariableName
        End Get
    End Property

    ''' <summary>
    ''' Queried from the native handle on every access rather than cached; NumVariables follows the
    ''' same pattern.
    ''' </summary>
    Public ReadOnly Property NumSamples() As Integer
        Get
            Dim l_Result As Integer
            Dim p_NumSamples As Integer
            If System.Environment.Is64BitProcess Then
                l_Result = CopulaFitInputGetNumSamples64(m_Handle, p_NumSamples)
            Else
                l_Result = CopulaFitInputGetNumSamples86(m_Handle, p_NumSamples)
            End If
            FitLib.HandleException(l_Result, PalLanguageID.English, "")
            Return p_NumSamples
        End Get
    End Property

    Public ReadOnly Property NumVariables() As Integer
        Get
            Dim l_Result As Integer
            Dim p_NumVariables As Integer
            If System.Environment.Is64BitProcess Then
                l_Result = CopulaFitInputGetNumVariables64(m_Handle, p_NumVariables)
            Else
                l_Result = CopulaFitInputGetNumVariables86(m_Handle, p_NumVariables)
            End If
            FitLib.HandleException(l_Result, PalLanguageID.English, "")
            Return p_NumVariables
        End Get
    End Property

    ''' <summary>
    ''' Runs the fit on the native side, optionally reporting to a progress monitor. Unlike the
    ''' other members, this one does not send a failure status to HandleException: a user cancel
    ''' becomes OperationCanceledException, and any other nonzero code becomes a CopulaFitResult
    ''' carrying the copula type and the error text in p_Language.
    ''' </summary>
    Public Function PerformFit( _
        ByVal p_CopulaType As CopulaType, _
        ByVal p_FittingMethod As EstimationMethod, _
        ByVal p_ProgressMonitor As FitLibProgressMonitor, _
        ByVal p_Language As PalLanguageID) As CopulaFitResult

        Dim l_Result As Integer
        Dim p_CopulaFitHandle As IntPtr
        Dim l_ProgressMonitorHandle As IntPtr
        ' Without a monitor, IntPtr.Zero is passed as the monitor handle.
        If p_ProgressMonitor Is Nothing Then
            l_ProgressMonitorHandle = IntPtr.Zero
        Else
            l_ProgressMonitorHandle = p_ProgressMonitor.Handle
        End If

        If System.Environment.Is64BitProcess Then
            ' The enum arguments cross as their Integer values.
            l_Result = CopulaFitInputPerformFit64(m_Handle, p_CopulaType, p_FittingMethod, l_ProgressMonitorHandle, p_CopulaFitHandle)
        Else
            l_Result = CopulaFitInputPerformFit86(m_Handle, p_CopulaType, p_FittingMethod, l_ProgressMonitorHandle, p_CopulaFitHandle)
        End If
        ' The cancel test comes first, so a cancel code is never turned into an error result.
        If FitLib.ExceptionIsUserCancel(l_Result) Then
            Throw New OperationCanceledException
        ElseIf l_Result = 0 Then
            Return New CopulaFitResult(p_CopulaFitHandle, True)
        Else
            Return New CopulaFitResult(p_CopulaType, FitLib.ExceptionText(l_Result, p_Language))
        End If
    End Function

    ''' <summary>
    ''' Serializes the input through the native file writer, then copies the file's bytes to the
    ''' current position of the writer's base stream, where the BinaryReader constructor can read
    ''' them back.
    ''' </summary>
    Public Sub WriteToStream(ByVal bw As System.IO.BinaryWriter)

        Dim FILENAME As String = System.IO.Path.GetTempPath() & "PalCopulaFitInput.tmp"
        System.IO.File.Delete(FILENAME)

        Dim l_ReturnValue As Integer
        If System.Environment.Is64BitProcess Then
            l_ReturnValue = CopulaFitInputWriteToFile64(m_Handle, FILENAME)
        Else
            l_ReturnValue = CopulaFitInputWriteToFile86(m_Handle, FILENAME)
        End If
        FitLib.HandleException(l_ReturnValue, PalLanguageID.English, "")
        ' Opened only after the native write has returned, so the file is complete; the Finally
        ' deletes it even if copying fails.
        Dim istream As System.IO.Stream = System.IO.File.Open(FILENAME, IO.FileMode.Open, IO.FileAccess.Read)
        Try
            istream.CopyTo(bw.BaseStream)
        Finally
            istream.Close()
            System.IO.File.Delete(FILENAME)
        End Try
    End Sub

End Class
