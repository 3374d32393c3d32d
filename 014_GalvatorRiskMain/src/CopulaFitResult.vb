' Wraps a native copula-fit result held by the FitLib8 library and exposes the fitted copula and
' its fit statistics to managed code. Every native call is issued through either the x86 or the
' x64 declaration, chosen by the bitness of the running process. An instance is built from an
' existing native handle, as a handle-less error record holding only a copula type and message, or
' from bytes read off a BinaryReader. Statistics are fetched from the native object on each read
' and come back as NaN when there is no handle. WriteToStream and the BinaryReader constructor
' form a round trip keyed by a leading Boolean flag.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
''' <summary>Result of a call to the Fit engine that returns a Copula object.</summary>
''' <remarks></remarks>
Public Class CopulaFitResult
    ' Identifier of the equivalent native CopulaFitResult object
    Private m_Handle As IntPtr

    ' TRUE if this object "owns" the managed CopulaFitResult object (and therefore must free it when done).
    Private m_FreeHandleOnCleanup As Boolean

    ''' <summary>
    ''' For results backed by a handle this is copied from the fitted copula; for error records it
    ''' is the intended type passed in by the caller.
    ''' </summary>
    Private m_CopulaType As CopulaType
    ''' <summary>
    ''' Empty for results backed by a handle; otherwise carries the message supplied or read from
    ''' the stream.
    ''' </summary>
    Private m_ErrorText As String
    ''' <summary>
    ''' Stays Nothing for error records, so callers must check it before use.
    ''' </summary>
    Private m_Copula As Copula
#Region "plb Wrappers"
    'Wrapper for C interface to plb -- CopulaFit functions
    Public Declare Function CopulaFitCreateFromFile86 Lib "FitLib8_x86.dll" Alias "CopulaFitCreateFromFile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String, ByRef p_CopulaFitHandle As IntPtr) As Integer
    ''' <summary>
    ''' Each x86/x64 pair binds the same native export through Alias and differs only in DLL file,
    ''' because a process can load only native code that matches its own bitness.
    ''' </summary>
    Public Declare Function CopulaFitCreateFromFile64 Lib "FitLib8_x64.dll" Alias "CopulaFitCreateFromFile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String, ByRef p_CopulaFitHandle As IntPtr) As Integer
    Public Declare Function CopulaFitFree86 Lib "FitLib8_x86.dll" Alias "CopulaFitFree" (ByVal p_CopulaFitHandle As IntPtr) As Integer
    Public Declare Function CopulaFitFree64 Lib "FitLib8_x64.dll" Alias "CopulaFitFree" (ByVal p_CopulaFitHandle As IntPtr) As Integer
    Public Declare Function CopulaFitGetAIC86 Lib "FitLib8_x86.dll" Alias "CopulaFitGetAIC" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_AIC As Double) As Integer
    Public Declare Function CopulaFitGetAIC64 Lib "FitLib8_x64.dll" Alias "CopulaFitGetAIC" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_AIC As Double) As Integer
    Public Declare Function CopulaFitGetAvLogLikelihood86 Lib "FitLib8_x86.dll" Alias "CopulaFitGetAvLogLikelihood" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_AvLogLikelihood As Double) As Integer
    Public Declare Function CopulaFitGetAvLogLikelihood64 Lib "FitLib8_x64.dll" Alias "CopulaFitGetAvLogLikelihood" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_AvLogLikelihood As Double) As Integer
    Public Declare Function CopulaFitGetBIC86 Lib "FitLib8_x86.dll" Alias "CopulaFitGetBIC" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_BIC As Double) As Integer
    Public Declare Function CopulaFitGetBIC64 Lib "FitLib8_x64.dll" Alias "CopulaFitGetBIC" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_BIC As Double) As Integer
    Public Declare Function CopulaFitGetCopula86 Lib "FitLib8_x86.dll" Alias "CopulaFitGetCopula" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_CopulaHandle As IntPtr) As Integer
    Public Declare Function CopulaFitGetCopula64 Lib "FitLib8_x64.dll" Alias "CopulaFitGetCopula" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_CopulaHandle As IntPtr) As Integer
    Public Declare Function CopulaFitGetFitMethod86 Lib "FitLib8_x86.dll" Alias "CopulaFitGetFitMethod" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_FitMethod As EstimationMethod) As Integer
    Public Declare Function CopulaFitGetFitMethod64 Lib "FitLib8_x64.dll" Alias "CopulaFitGetFitMethod" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_FitMethod As EstimationMethod) As Integer
    Public Declare Function CopulaFitGetNumEstimatedParameters86 Lib "FitLib8_x86.dll" Alias "CopulaFitGetNumEstimatedParameters" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_NumEstimatedParameters As Integer) As Integer
    Public Declare Function CopulaFitGetNumEstimatedParameters64 Lib "FitLib8_x64.dll" Alias "CopulaFitGetNumEstimatedParameters" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_NumEstimatedParameters As Integer) As Integer
    Public Declare Function CopulaFitGetNumSamples86 Lib "FitLib8_x86.dll" Alias "CopulaFitGetNumSamples" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer
    Public Declare Function CopulaFitGetNumSamples64 Lib "FitLib8_x64.dll" Alias "CopulaFitGetNumSamples" (ByVal p_CopulaFitHandle As IntPtr, ByRef p_NumSamples As Integer) As Integer
    Public Declare Function CopulaFitWriteToFile86 Lib "FitLib8_x86.dll" Alias "CopulaFitWriteToFile" (ByVal p_CopulaFitHandle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String) As Integer
    Public Declare Function CopulaFitWriteToFile64 Lib "FitLib8_x64.dll" Alias "CopulaFitWriteToFile" (ByVal p_CopulaFitHandle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String) As Integer
#End Region

    ''' <summary>Constructs a new CopulaFitResult object.</summary>
    ''' <param name="p_Handle">Handle of CopulaFit object</param>
    ''' <param name="p_FreeHandleOnCleanup">TRUE if this object is responsible for freeing p_Handle, FALSE if not.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_Handle As IntPtr, ByVal p_FreeHandleOnCleanup As Boolean)
        m_Handle = p_Handle
        m_FreeHandleOnCleanup = p_FreeHandleOnCleanup
        ' An empty error text marks this as a successful result.
        m_ErrorText = ""

        Dim l_Ret As Integer
        Dim l_CopulaHandle As IntPtr
        If Environment.Is64BitProcess Then
            l_Ret = CopulaFitGetCopula64(m_Handle, l_CopulaHandle)
        Else
            l_Ret = CopulaFitGetCopula86(m_Handle, l_CopulaHandle)
        End If
        ' The return code is passed to FitLib.HandleException before the copula handle it produced
        ' is used.
        FitLib.HandleException(l_Ret, Nothing)
        ' The copula handle comes from inside the fit object, so the Copula wrapper depends on
        ' m_Handle staying valid.
        m_Copula = New Copula(l_CopulaHandle, False)
        ' Reading the type back from the copula keeps m_CopulaType consistent with the copula
        ' actually fitted.
        m_CopulaType = m_Copula.CopulaType
    End Sub

    ''' <summary>Constructs a new CopulaFitResult object</summary>
    ''' <param name="p_CopulaType">CopulaType of intended copula</param>
    ''' <param name="p_ErrorText">Error text to remember</param>
    Public Sub New(ByVal p_CopulaType As CopulaType, ByVal p_ErrorText As String)
        ' A zero handle is what the statistic properties and WriteToStream test to recognise an
        ' error record.
        m_Handle = IntPtr.Zero
        m_FreeHandleOnCleanup = False
        m_CopulaType = p_CopulaType
        m_ErrorText = p_ErrorText
    End Sub

    ''' <summary>Constructs a new CopulaFitResult object from its binary representation.</summary>
    ''' <param name="br">A stream from which to read the CopulaFitResult object.</param>
    ''' <param name="p_NumBytesInStream">Number of bytes expected in the stream.</param>
    Public Sub New(ByVal br As System.IO.BinaryReader, ByVal p_NumBytesInStream As Integer)
        ' The flag is the one written first by WriteToStream: False means an error record follows,
        ' True means raw native fit bytes follow.
        If Not br.ReadBoolean Then
            m_Handle = IntPtr.Zero
            m_FreeHandleOnCleanup = False
            ' The Int32 and the String are read in the same order WriteToStream writes them, so
            ' the two methods must change together.
            m_CopulaType = CType(br.ReadInt32, CopulaType)
            m_ErrorText = br.ReadString
            m_Copula = Nothing
        Else
            ' Write the binary stream to a temporary file.  Use it with the fit library to create a CopulaFit object.
            Dim l_TempPath As String = IO.Path.GetTempFileName()
            ' Removes the empty file that GetTempFileName creates. File.Delete does not throw if the file
            ' is absent.
            System.IO.File.Delete(l_TempPath)
            ' FileMode.Create makes a fresh file at the path just freed by the Delete above.
            Dim l_File As System.IO.Stream = System.IO.File.Open(l_TempPath, IO.FileMode.Create, IO.FileAccess.Write)

            Try
                ' Read the CopulaFit object, write into the temp file.
                Dim l_Data() As Byte = br.ReadBytes(p_NumBytesInStream)
                ' The stream carries no length of its own, so p_NumBytesInStream must match the
                ' byte count WriteToStream copied; ReadBytes returns a shorter array if the stream
                ' ends first, and only what it returned is written.
                l_File.Write(l_Data, 0, l_Data.Length)
                ' The file is closed before the native library opens it so all bytes are flushed
                ' and the handle is released; the Finally block closes it again to cover a failure
                ' in ReadBytes or Write.
                l_File.Close()

                ' Call CopulaFitCreateFromFile to read a CopulaFit object from the temporary file.
                Dim l_Ret As Integer
                If Environment.Is64BitProcess Then
                    l_Ret = CopulaFitCreateFromFile64(l_TempPath, m_Handle)
                Else
                    l_Ret = CopulaFitCreateFromFile86(l_TempPath, m_Handle)
                End If
                ' If creation fails, HandleException runs before ownership is recorded, so a
                ' failed create is never marked as owned.
                FitLib.HandleException(l_Ret, Nothing)
                ' Ownership is set only here because this object created the native handle itself,
                ' unlike the handle constructor where the caller decides.
                m_FreeHandleOnCleanup = True
                ' The copula is contained in the CopulaFit object.
                Dim l_CopulaHandle As IntPtr
                If Environment.Is64BitProcess Then
                    l_Ret = CopulaFitGetCopula64(m_Handle, l_CopulaHandle)
                Else
                    l_Ret = CopulaFitGetCopula86(m_Handle, l_CopulaHandle)
                End If
                ' Same extraction as in the handle constructor; the copula lives inside the fit
                ' object just created.
                FitLib.HandleException(l_Ret, Nothing)
                m_Copula = New Copula(l_CopulaHandle, False)
                m_CopulaType = m_Copula.CopulaType
                m_ErrorText = ""
            Finally
                l_File.Close()
                ' The temporary file is deleted whether or not the native read succeeded, so no
                ' copy is left behind on error.
                System.IO.File.Delete(l_TempPath)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Empty for successful fits; holds the stored message for error records.
    ''' </summary>
    Public ReadOnly Property ErrorText() As String
        Get
            Return m_ErrorText
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the result is an error record.
    ''' </summary>
    Public ReadOnly Property Copula() As Copula
        Get
            Return m_Copula
        End Get
    End Property

    ''' <summary>
    ''' Available even for error records, where it reports the type that was intended rather than
    ''' fitted.
    ''' </summary>
    Public ReadOnly Property CopulaType() As CopulaType
        Get
            Return m_CopulaType
        End Get
    End Property

    Public ReadOnly Property AvLogLikelihood() As Double
        Get
            ' Returning NaN instead of calling native code lets callers read statistics from error
            ' records without a handle check of their own.
            If m_Handle = IntPtr.Zero Then
                Return Double.NaN
            Else
                Dim l_AvLogLikelihood As Double
                Dim l_Ret As Integer
                If Environment.Is64BitProcess Then
                    l_Ret = CopulaFitGetAvLogLikelihood64(m_Handle, l_AvLogLikelihood)
                Else
                    l_Ret = CopulaFitGetAvLogLikelihood86(m_Handle, l_AvLogLikelihood)
                End If
                FitLib.HandleException(l_Ret, Nothing)
                Return l_AvLogLikelihood
            End If
        End Get
    End Property

    Public ReadOnly Property AIC() As Double
        Get
            ' Same zero-handle guard as AvLogLikelihood; an error record yields NaN.
            If m_Handle = IntPtr.Zero Then
                Return Double.NaN
            Else
                Dim l_AIC As Double
                Dim l_Ret As Integer
                If Environment.Is64BitProcess Then
                    l_Ret = CopulaFitGetAIC64(m_Handle, l_AIC)
                Else
                    l_Ret = CopulaFitGetAIC86(m_Handle, l_AIC)
                End If
                FitLib.HandleException(l_Ret, Nothing)
                Return l_AIC
            End If
        End Get
    End Property

    Public ReadOnly Property BIC() As Double
        Get
            ' Same zero-handle guard as AvLogLikelihood; an error record yields NaN.
            If m_Handle = IntPtr.Zero Then
                Return Double.NaN
            Else
                Dim l_BIC As Double
                Dim l_Ret As Integer
                If Environment.Is64BitProcess Then
                    l_Ret = CopulaFitGetBIC64(m_Handle, l_BIC)
                Else
                    l_Ret = CopulaFitGetBIC86(m_Handle, l_BIC)
                End If
                FitLib.HandleException(l_Ret, Nothing)
                Return l_BIC
            End If
        End Get
    End Property

    ''' <summary>
    ''' Writes the format the BinaryReader constructor reads: a Boolean flag, then either the copula
    ''' type and error text or the native fit file's raw bytes.
    ''' </summary>
    Public Sub WriteToStream(ByVal bw As System.IO.BinaryWriter)
        If m_Handle = IntPtr.Zero Then
            bw.Write(False)
            ' The enum is written as Int32 to match the ReadInt32 cast on the reading side.
            bw.Write(CInt(m_CopulaType))
            bw.Write(m_ErrorText)
        Else
            ' No byte count is written after the flag, so whoever reads this data must know how
            ' many bytes follow.
            bw.Write(True)

            ' Write the current CopulaFitResult to a temporary file.
            Dim l_TempPath As String = IO.Path.GetTempFileName()
            ' Clears the empty file that GetTempFileName creates so the copy below sees only this write.
            System.IO.File.Delete(l_TempPath)
            Dim l_Ret As Integer
            If Environment.Is64BitProcess Then
                l_Ret = CopulaFitWriteToFile64(m_Handle, l_TempPath)
            Else
                l_Ret = CopulaFitWriteToFile86(m_Handle, l_TempPath)
            End If
            ' A failed native write is reported before the temporary file is opened for copying.
            FitLib.HandleException(l_Ret, Nothing)

            ' Copy the tempfile to the binary stream.
            Dim l_File As System.IO.Stream = System.IO.File.Open(l_TempPath, IO.FileMode.Open, IO.FileAccess.Read)
            Try
                ' The bytes go straight onto the writer's underlying stream, right after the True
                ' flag, with nothing in between.
                l_File.CopyTo(bw.BaseStream)
            Finally
                l_File.Close()
                ' The temporary file is removed even if the copy throws.
                System.IO.File.Delete(l_TempPath)
            End Try
        End If
    End Sub
End Class
