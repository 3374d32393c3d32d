' Holds the result of fitting one copula type, in one of two states: backed by a native fit
' handle, or carrying only a copula type and an error text, with m_Handle left at zero. In the
' handle-backed state it exposes the fitted Copula, wrapped as a borrowed pointer that the fit
' owns, and reads AvLogLikelihood, AIC and BIC from the native fit; in the error state those
' return NaN. WriteToStream and the BinaryReader constructor form a matched pair: a Boolean flag,
' then either the type and error text or the native fit's file bytes, moved through a temporary
' file with the native write and load functions. As in Copula, each native function is declared
' for both DLLs and chosen with Environment.Is64BitProcess.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Public Class CopulaFitResult

  ''' <summary>
  ''' IntPtr.Zero marks the error-only state; the statistic getters and WriteToStream test for it
  ''' before any native call.
  ''' </summary>
  Private m_Handle As IntPtr          'Handle to the Copula Fit Result
  ''' <summary>
  ''' Set True only in the stream constructor once the load status has passed the check, False in
  ''' the error-only paths, and taken from the caller in the handle constructor.
  ''' </summary>
  Private m_FreeHandleOnCleanup As Boolean 'True if to release the Handle

  ''' <summary>
  ''' Stored once at construction, unlike Copula.CopulaType, which queries native code on every
  ''' read; for handle-backed results it is copied from the wrapped Copula.
  ''' </summary>
  Private m_CopulaType As CopulaType  'Copula Type
  ''' <summary>
  ''' Empty for handle-backed results; it round-trips through the stream as a length-prefixed
  ''' BinaryWriter string.
  ''' </summary>
  Private m_ErrorText As String       'Error text (if we don't have a handle)
  ''' <summary>
  ''' Nothing in the error-only state; otherwise a Copula built with ownership False, because its
  ''' pointer is obtained from the fit handle and is not freed on its own.
  ''' </summary>
  Private m_Copula As Copula          'Copula defined by the Fit Result

  '-------------------------------------
  '---------- DLL calls 

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitCreateFromFile",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitCreateFromFile86(<MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String,
                                     ByRef p_CopulaFitHandle As IntPtr) As Integer
  End Function

  ''' <summary>
  ''' LPWStr overrides the Ansi CharSet for this parameter, so in both DLL variants the file path
  ''' crosses as a UTF-16 string.
  ''' </summary>
  <DllImport("FitLib7_x64.dll",
           EntryPoint:="CopulaFitCreateFromFile",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitCreateFromFile64(<MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String,
                                   ByRef p_CopulaFitHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitFree",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitFree86(ByVal p_CopulaFitHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaFitFree",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitFree64(ByVal p_CopulaFitHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitGetAIC",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitGetAIC86(ByVal p_CopulaFitHandle As IntPtr,
                                            ByRef p_AIC As Double) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
           EntryPoint:="CopulaFitGetAIC",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitGetAIC64(ByVal p_CopulaFitHandle As IntPtr,
                                          ByRef p_AIC As Double) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitGetAvLogLikelihood",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitGetAvLogLikelihood86(ByVal p_CopulaFitHandle As IntPtr,
                                              ByRef p_AvLogLikelihood As Double) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
           EntryPoint:="CopulaFitGetAvLogLikelihood",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitGetAvLogLikelihood64(ByVal p_CopulaFitHandle As IntPtr,
                                            ByRef p_AvLogLikelihood As Double) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitGetBIC",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitGetBIC86(ByVal p_CopulaFitHandle As IntPtr,
                                            ByRef p_BIC As Double) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
           EntryPoint:="CopulaFitGetBIC",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitGetBIC64(ByVal p_CopulaFitHandle As IntPtr,
                                         ByRef p_BIC As Double) As Integer
  End Function

  ''' <summary>
  ''' Returns a pointer to the copula inside the fit; both handle-backed constructors wrap it as
  ''' borrowed.
  ''' </summary>
  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitGetCopula",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitGetCopula86(ByVal p_CopulaFitHandle As IntPtr,
                                ByRef p_CopulaHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaFitGetCopula",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitGetCopula64(ByVal p_CopulaFitHandle As IntPtr,
                                ByRef p_CopulaHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
           EntryPoint:="CopulaFitGetFitMethod",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitGetFitMethod86(ByVal p_CopulaFitHandle As IntPtr,
                                    ByRef p_FitMethod As EstimationMethod) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
           EntryPoint:="CopulaFitGetFitMethod",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitGetFitMethod64(ByVal p_CopulaFitHandle As IntPtr,
                                  ByRef p_FitMethod As EstimationMethod) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitGetNumEstimatedParameters",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitGetNumEstimatedParameters86(ByVal p_CopulaFitHandle As IntPtr,
                                  ByRef p_NumEstimatedParameters As Integer) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
           EntryPoint:="CopulaFitGetNumEstimatedParameters",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitGetNumEstimatedParameters64(ByVal p_CopulaFitHandle As IntPtr,
                                ByRef p_NumEstimatedParameters As Integer) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFitGetNumSamples",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Public Shared Function CopulaFitGetNumSamples86(ByVal p_CopulaFitHandle As IntPtr,
                                  ByRef p_NumSamples As Integer) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
           EntryPoint:="CopulaFitGetNumSamples",
           CharSet:=CharSet.Ansi, SetLastError:=True,
           ExactSpelling:=True)>
  Public Shared Function CopulaFitGetNumSamples64(ByVal p_CopulaFitHandle As IntPtr,
                                ByRef p_NumSamples As Integer) As Integer
  End Function

  ''' <summary>
  ''' Writes the fit to a named file; WriteToStream then copies that file's bytes into the caller's
  ''' stream.
  ''' </summary>
  <DllImport("FitLib7_x86.dll",
            EntryPoint:="CopulaFitWriteToFile",
            CharSet:=CharSet.Ansi, SetLastError:=True,
            ExactSpelling:=True)>
  Public Shared Function CopulaFitWriteToFile86(ByVal p_CopulaFitHandle As IntPtr,
                                                <MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
          EntryPoint:="CopulaFitWriteToFile",
          CharSet:=CharSet.Ansi, SetLastError:=True,
          ExactSpelling:=True)>
  Public Shared Function CopulaFitWriteToFile64(ByVal p_CopulaFitHandle As IntPtr,
                                                <MarshalAs(UnmanagedType.LPWStr)> ByVal p_FileName As String) As Integer
  End Function

  '---------- end of dll calls

  '-------------------------------------
  '    Constructors
  '-------------------------------------

  Public Sub New(ByVal p_Handle As IntPtr, ByVal p_FreeHandleOnCleanup As Boolean)

    ' Wraps an existing fit handle and fetches its copula at once, so Copula and CopulaType are
    ' ready without further lookups.
    m_Handle = p_Handle
    m_FreeHandleOnCleanup = p_FreeHandleOnCleanup
    m_ErrorText = ""

    Dim Result As Integer, CopulaHandle As IntPtr
    If System.Environment.Is64BitProcess() Then
      Result = CopulaFitGetCopula64(m_Handle, CopulaHandle)
    Else
      Result = CopulaFitGetCopula86(m_Handle, CopulaHandle)
    End If
    FitLib.HandleException(Result, PalLanguageID.English, "")

    m_Copula = New Copula(CopulaHandle, False)
    ' Reading the type through the new Copula makes one native call and fixes the result in
    ' m_CopulaType for the life of this object.
    m_CopulaType = m_Copula.CopulaType

  End Sub

  Public Sub New(ByVal p_CopulaType As CopulaType, ByVal p_ErrorText As String)

    ' Error-only result: no handle and no Copula, so the statistics return NaN and the Copula
    ' property returns Nothing.
    m_Handle = IntPtr.Zero
    m_FreeHandleOnCleanup = False

    m_CopulaType = p_CopulaType
    m_ErrorText = p_ErrorText

  End Sub

  Public Sub New(ByVal br As System.IO.BinaryReader, ByVal p_NumBytesInStream As Integer)

    ' Reads the layout written by WriteToStream, and the leading Boolean chooses the branch. The
    ' true branch carries no length of its own, so p_NumBytesInStream must equal the number of
    ' file bytes WriteToStream appended; a larger value would consume whatever follows in the
    ' stream.
    If Not br.ReadBoolean() Then
      m_Handle = IntPtr.Zero
      m_FreeHandleOnCleanup = False
      ' Error branch: an Int32 type, then a length-prefixed string, in the same order
      ' WriteToStream writes them.
      m_CopulaType = CType(br.ReadInt32, CopulaType)
      m_ErrorText = br.ReadString
      m_Copula = Nothing
    Else
      ' The shown native API loads a fit only from a file, so the bytes pass through a temp file
      ' of this call's own.
      Dim FilePath As String = System.IO.Path.GetTempFileName()
      ' Removes the empty file that GetTempFileName creates.
      System.IO.File.Delete(FilePath)
      ' FileMode.Create creates the file again at the path just deleted and opens it for writing.
      Dim Outfile As System.IO.Stream = System.IO.File.Open(FilePath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
      Try
        ' ReadBytes can return fewer bytes than requested if the stream ends early; the write uses
        ' Data.Length, not p_NumBytesInStream.
        Dim Data() As Byte = br.ReadBytes(p_NumBytesInStream)
        Outfile.Write(Data, 0, Data.Length)
        ' Closing before the native call flushes the bytes and releases the file so the native
        ' library can open it; the second Close in Finally does nothing on an already closed
        ' stream.
        Outfile.Close()
        Dim Result As Integer
        If System.Environment.Is64BitProcess() Then
          Result = CopulaFitCreateFromFile64(FilePath, m_Handle)
        Else
          Result = CopulaFitCreateFromFile86(FilePath, m_Handle)
        End If
        FitLib.HandleException(Result, PalLanguageID.English, "")
        ' Ownership is claimed only after the load status has been checked, and before the copula
        ' lookup that follows.
        m_FreeHandleOnCleanup = True
        Dim CopulaHandle As IntPtr
        If System.Environment.Is64BitProcess() Then
          Result = CopulaFitGetCopula64(m_Handle, CopulaHandle)
        Else
          Result = CopulaFitGetCopula86(m_Handle, CopulaHandle)
        End If
        FitLib.HandleException(Result, PalLanguageID.English, "")
        m_Copula = New Copula(CopulaHandle, False)
        m_CopulaType = m_Copula.CopulaType
        m_ErrorText = ""
      Finally
        ' Runs on every path, so the temporary file is removed even when reading the bytes or the
        ' native load fails.
        Outfile.Close()
        System.IO.File.Delete(FilePath)
      End Try
    End If

  End Sub

  '-------------------------------------
  '    Properties
  '-------------------------------------

  Public ReadOnly Property ErrorText() As String
    Get
      Return m_ErrorText
    End Get
  End Property

  Public ReadOnly Property Copula() As Copula
    Get
      Return m_Copula
    End Get
  End Property

  Public ReadOnly Property CopulaType() As CopulaType
    Get
      Return m_CopulaType
    End Get
  End Property

  Public ReadOnly Property AvLogLikelihood() As Double
    Get
      ' Returns NaN in the error-only state instead of calling native code with a zero handle; AIC
      ' and BIC follow the same rule.
      If m_Handle = IntPtr.Zero Then
        Return Double.NaN
      Else
        Dim Result As Integer
        Dim AvLogLValue As Double
        If System.Environment.Is64BitProcess() Then
          Result = CopulaFitGetAvLogLikelihood64(m_Handle, AvLogLValue)
        Else
          Result = CopulaFitGetAvLogLikelihood86(m_Handle, AvLogLValue)
        End If
        FitLib.HandleException(Result, PalLanguageID.English, "")
        Return AvLogLValue
      End If
    End Get
  End Property

  Public ReadOnly Property AIC() As Double
    Get
      If m_Handle = IntPtr.Zero Then
        Return Double.NaN
      Else
        Dim Result As Integer
        Dim AICValue As Double
        If System.Environment.Is64BitProcess() Then
          Result = CopulaFitGetAIC64(m_Handle, AICValue)
        Else
          Result = CopulaFitGetAIC86(m_Handle, AICValue)
        End If
        FitLib.HandleException(Result, PalLanguageID.English, "")
        Return AICValue
      End If
    End Get
  End Property


  Public ReadOnly Property BIC() As Double
    Get
      If m_Handle = IntPtr.Zero Then
        Return Double.NaN
      Else
        Dim Result As Integer
        Dim BICValue As Double
        If System.Environment.Is64BitProcess() Then
          Result = CopulaFitGetBIC64(m_Handle, BICValue)
        Else
          Result = CopulaFitGetBIC86(m_Handle, BICValue)
        End If
        FitLib.HandleException(Result, PalLanguageID.English, "")
        Return BICValue
      End If
    End Get
  End Property

  '-------------------------------------
  ' Methods
  '-------------------------------------

  Public Sub WriteToStream(ByVal bw As System.IO.BinaryWriter)

    ' Error-only state: flag False, then the type as an Int32 and the error text, matching the
    ' reader's false branch.
    If m_Handle = IntPtr.Zero Then
      bw.Write(False)
      bw.Write(CInt(m_CopulaType))
      bw.Write(m_ErrorText)
    Else
      bw.Write(True)
      Dim FilePath As String = System.IO.Path.GetTempFileName()
      ' Removes the empty file GetTempFileName creates, so the native write starts from a path
      ' with no existing file.
      System.IO.File.Delete(FilePath)
      Dim Result As Integer
      If System.Environment.Is64BitProcess() Then
        Result = CopulaFitWriteToFile64(m_Handle, FilePath)
      Else
        Result = CopulaFitWriteToFile86(m_Handle, FilePath)
      End If
      FitLib.HandleException(Result, PalLanguageID.English, "")
      Dim SourceStream As System.IO.Stream = System.IO.File.Open(FilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
      Try
        ' The file bytes go straight into the underlying stream with no length prefix, so the
        ' caller must record how many bytes this adds and pass that count to the stream
        ' constructor when reading it back.
        SourceStream.CopyTo(bw.BaseStream)
      Finally
        SourceStream.Close()
        ' Deleted in Finally so the temporary file is removed even when the copy fails.
        System.IO.File.Delete(FilePath)
      End Try
    End If

  End Sub


End Class
