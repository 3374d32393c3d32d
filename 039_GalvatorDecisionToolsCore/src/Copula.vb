' Wraps a copula object that lives in a native fitting library and keeps only an opaque pointer to
' it on the managed side. Every native entry point is declared twice, once for the 32-bit DLL and
' once for the 64-bit DLL. Each public member checks Environment.Is64BitProcess to pick the
' matching declaration, so only the DLL for the running bitness is bound at call time. A handle
' comes either from a native constructor call, in which case this object owns it and frees it on
' finalization, or from an existing pointer whose ownership the caller states. Every getter
' queries the native object again, passes the returned status code to FitLib.HandleException, and
' only then uses the output value; nothing is cached on the managed side.
Imports System.Runtime.InteropServices
Imports System.Diagnostics.CodeAnalysis

Public Class Copula

  ''' <summary>
  ''' Opaque native pointer; the first two constructors have the native call write it through a
  ''' ByRef parameter, and Finalize resets it to zero after freeing it.
  ''' </summary>
  Private m_Handle As IntPtr          'Handle to the Copula
  ''' <summary>
  ''' True only when this instance must call CopulaFree on the handle; False for pointers borrowed
  ''' from another native object, such as the copula CopulaFitResult obtains from its fit handle.
  ''' </summary>
  Private m_FreeHandleOnCleanup As Boolean  'True if the handle is freed on cleanup

  Public Const MIN_NUM_DIMENSIONS As Integer = 2
  Public Const MAX_NUM_DIMENSIONS As Integer = 1000

  'DLL calls 

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaCalculateAvLogLikelihood",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaCalculateAvLogLikelihood86(ByVal p_CopulaHandle As IntPtr,
                                            ByVal p_CopulaFitInputHandle As IntPtr,
                                            ByRef p_AvLogL As Double) As Integer
  End Function

  ''' <summary>
  ''' Releases the native copula; the only caller is Finalize, and only when this instance owns the
  ''' handle.
  ''' </summary>
  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaFree",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaFree86(ByVal p_CopulaHandle As IntPtr) As Integer
  End Function

  ''' <summary>
  ''' The sample matrix comes back through a ByRef SAFEARRAY, so the native side allocates the
  ''' two-dimensional array and decides its shape, while the managed caller passes Nothing in. The
  ''' Boolean uses default interop marshaling as a 4-byte Win32 BOOL.
  ''' </summary>
  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaGenerateSamplesVB",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGenerateSamples86(ByVal p_CopulaHandle As IntPtr,
                                   ByVal p_NumSamples As Integer,
                                   ByVal p_RandomGenerator As RandomNumberGenerator,
                                   ByVal p_Seed As Integer,
                                   ByVal p_UseLatinHypercube As Boolean,
                                   <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaGetMatrixArgument",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetMatrixArgument86(ByVal p_CopulaHandle As IntPtr,
                                     ByVal p_FirstIndex As Integer,
                                     ByVal p_SecondIndex As Integer,
                                     ByRef p_ArgValue As Double) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaGetStandardArgument",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetStandardArgument86(ByVal p_CopulaHandle As IntPtr,
                                       ByVal p_Index As Integer,
                                       ByRef p_ArgValue As Double) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaGetNumDimensions",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetNumDimensions86(ByVal p_CopulaHandle As IntPtr,
                                    ByRef p_NumDimensions As Integer) As Integer
  End Function

  ''' <summary>
  ''' Creates a parametric copula; the argument vector crosses as a SAFEARRAY of doubles and the new
  ''' pointer returns through the last ByRef parameter.
  ''' </summary>
  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaNewVB",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaNew86(ByVal p_TypeOfCopula As Integer,
                       ByVal p_NumDimensions As Integer,
                       <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Args() As Double,
                       ByRef p_CopulaHandle As IntPtr) As Integer
  End Function

  ''' <summary>
  ''' Builds an empirical copula from a two-dimensional SAFEARRAY of data; here interpolation is an
  ''' Integer flag, not a Boolean, so the caller must convert it.
  ''' </summary>
  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaNewEmpiricalVB",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaNewEmpirical86(<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double,
                                ByVal p_AllowInterpolations As Integer,
                                ByRef p_CopulaHandle As IntPtr) As Integer
  End Function

  ''' <summary>
  ''' The description returns as a natively allocated ANSI BSTR; the marshaller converts it into a
  ''' managed String and replaces whatever was passed in.
  ''' </summary>
  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaDebugDescription",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaDebugDescription86(ByVal p_CopulaHandle As IntPtr,
                                    ByVal p_IntlFormat As Integer,
                                    ByVal p_NumSigFigures As Integer,
                                    <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_RiskFunction As String) As Integer
  End Function

  <DllImport("FitLib7_x86.dll",
             EntryPoint:="CopulaGetType",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetType86(ByVal p_CopulaHandle As IntPtr, 
                           ByRef p_CopulaType As Integer) As Integer
  End Function

  '64-bit Dll calls
  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaCalculateAvLogLikelihood",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaCalculateAvLogLikelihood64(ByVal p_CopulaHandle As IntPtr,
                                            ByVal p_CopulaFitInputHandle As IntPtr,
                                            ByRef p_AvLogL As Double) As Integer
  End Function

  ''' <summary>
  ''' Like every declaration in this block, this mirrors its 32-bit twin entry point for entry
  ''' point, so any signature change must be made in both blocks or one bitness will marshal
  ''' differently.
  ''' </summary>
  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaFree",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaFree64(ByVal p_CopulaHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaGenerateSamplesVB",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGenerateSamples64(ByVal p_CopulaHandle As IntPtr,
                                   ByVal p_NumSamples As Integer,
                                   ByVal p_RandomGenerator As RandomNumberGenerator,
                                   ByVal p_Seed As Integer,
                                   ByVal p_UseLatinHypercube As Boolean,
                                   <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaGetMatrixArgument",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetMatrixArgument64(ByVal p_CopulaHandle As IntPtr,
                                     ByVal p_FirstIndex As Integer,
                                     ByVal p_SecondIndex As Integer,
                                     ByRef p_ArgValue As Double) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaGetStandardArgument",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetStandardArgument64(ByVal p_CopulaHandle As IntPtr,
                                       ByVal p_Index As Integer,
                                       ByRef p_ArgValue As Double) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaGetNumDimensions",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetNumDimensions64(ByVal p_CopulaHandle As IntPtr,
                                    ByRef p_NumDimensions As Integer) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaNewVB",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaNew64(ByVal p_TypeOfCopula As Integer,
                       ByVal p_NumDimensions As Integer,
                       <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Args() As Double,
                       ByRef p_CopulaHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaNewEmpiricalVB",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaNewEmpirical64(<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double,
                                ByVal p_AllowInterpolations As Integer,
                                ByRef p_CopulaHandle As IntPtr) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaDebugDescription",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaDebugDescription64(ByVal p_CopulaHandle As IntPtr,
                                    ByVal p_IntlFormat As Integer,
                                    ByVal p_NumSigFigures As Integer,
                                    <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_RiskFunction As String) As Integer
  End Function

  <DllImport("FitLib7_x64.dll",
             EntryPoint:="CopulaGetType",
             CharSet:=CharSet.Ansi, SetLastError:=True,
             ExactSpelling:=True)>
  Private Shared Function CopulaGetType64(ByVal p_CopulaHandle As IntPtr, 
                           ByRef p_CopulaType As Integer) As Integer
  End Function

  '  --- end of dll calls

  Public Sub New(ByVal p_CopulaType As CopulaType,
                 ByVal p_NumDimensions As Integer,
                 ByVal p_Args As Double())

    ' CInt turns the enum into the integer the native side expects, and m_Handle receives the new
    ' pointer. Ownership is flagged only on the line after the status has gone through
    ' FitLib.HandleException, so if that call does not return, the flag stays False and Finalize
    ' never frees the pointer.
    Dim Result As Integer
    If System.Environment.Is64BitProcess() Then
      Result = CopulaNew64(CInt(p_CopulaType), p_NumDimensions, p_Args, m_Handle)
    Else
      Result = CopulaNew86(CInt(p_CopulaType), p_NumDimensions, p_Args, m_Handle)
    End If
    FitLib.HandleException(Result, PalLanguageID.English, "")

    m_FreeHandleOnCleanup = True

  End Sub

  Public Sub New(ByVal p_EmpiricalSourceData As Double(,), ByVal p_AllowInterpolation As Boolean)

    ' CInt on a VB Boolean gives -1 for True and 0 for False, so the native interpolation flag
    ' receives -1 or 0, not 1 or 0.
    Dim Result As Integer
    If System.Environment.Is64BitProcess() Then
      Result = CopulaNewEmpirical64(p_EmpiricalSourceData, CInt(p_AllowInterpolation), m_Handle)
    Else
      Result = CopulaNewEmpirical86(p_EmpiricalSourceData, CInt(p_AllowInterpolation), m_Handle)
    End If
    FitLib.HandleException(Result, PalLanguageID.English, "")

    m_FreeHandleOnCleanup = True

  End Sub

  Public Sub New(ByVal p_ExistingHandle As IntPtr, ByVal p_FreeHandleOnCleanup As Boolean)

    ' Makes no native call at all; the caller decides ownership. CopulaFitResult passes False here
    ' because its copula pointer comes from the fit handle, and passing True for a pointer another
    ' object also frees would release it twice.
    m_Handle = p_ExistingHandle

    m_FreeHandleOnCleanup = p_FreeHandleOnCleanup

  End Sub

  Public ReadOnly Property CopulaType() As CopulaType
    Get

      ' Read from the native object on every access; CType casts the integer back to CopulaType
      ' without a range check, so an integer with no named member still yields an enum value.
      Dim TypeOfCopula As Integer, Result As Integer
      If System.Environment.Is64BitProcess() Then
        Result = CopulaGetType64(m_Handle, TypeOfCopula)
      Else
        Result = CopulaGetType86(m_Handle, TypeOfCopula)
      End If
      FitLib.HandleException(Result, PalLanguageID.English, "")
      Return CType(TypeOfCopula, CopulaType)

    End Get
  End Property

  Public ReadOnly Property DebugDescription() As String
    Get

      ' The arguments 0 and 6 fill p_IntlFormat and p_NumSigFigures, so the text uses six
      ' significant figures; the empty initial string is replaced by the marshalled result.
      Dim DescriptionText As String = ""
      Dim Result As Integer
      If System.Environment.Is64BitProcess() Then
        Result = CopulaDebugDescription64(m_Handle, 0, 6, DescriptionText)
      Else
        Result = CopulaDebugDescription86(m_Handle, 0, 6, DescriptionText)
      End If
      FitLib.HandleException(Result, PalLanguageID.English, "")
      Return DescriptionText.ToString

    End Get
  End Property


  Public Function GenerateSamples(ByVal p_NumSamples As Integer,
                                  ByVal p_RandomGenerator As RandomNumberGenerator,
                                  ByVal p_Seed As Integer,
                                  ByVal p_UseLatinHypercube As Boolean) As Double(,)

    ' SampleData starts as Nothing and the native call allocates it, so the array's dimensions are
    ' set by native code; the seed and the Latin hypercube switch pass through unchanged.
    Dim SampleData As Double(,) = Nothing
    Dim Result As Integer
    If System.Environment.Is64BitProcess() Then
      Result = CopulaGenerateSamples64(m_Handle,
                                     p_NumSamples,
                                     p_RandomGenerator,
                                     p_Seed,
                                     p_UseLatinHypercube,
                                     SampleData)
    Else
      Result = CopulaGenerateSamples86(m_Handle,
                                     p_NumSamples,
                                     p_RandomGenerator,
                                     p_Seed,
                                     p_UseLatinHypercube,
                                     SampleData)
    End If
    FitLib.HandleException(Result, PalLanguageID.English, "")

    Return SampleData

  End Function

  ''' <summary>
  ''' As the Default property, copula(i, j) calls this with p_FirstIndex = i and p_SecondIndex = j;
  ''' both indices go to native code with no managed range check.
  ''' </summary>
  Default Public ReadOnly Property MatrixArgument(p_FirstIndex As Integer, p_SecondIndex As Integer) As Double
    Get

      Dim ArgValue As Double
      Dim Result As Integer
      If System.Environment.Is64BitProcess() Then
        Result = CopulaGetMatrixArgument64(m_Handle,
                                           p_FirstIndex,
                                           p_SecondIndex,
                                           ArgValue)
      Else
        Result = CopulaGetMatrixArgument86(m_Handle,
                                           p_FirstIndex,
                                           p_SecondIndex,
                                           ArgValue)
      End If
      FitLib.HandleException(Result, PalLanguageID.English, "")

      Return ArgValue

    End Get
  End Property

  Public ReadOnly Property StandardArgument(p_Index As Integer) As Double
    Get

      ' Reads one scalar argument by position, forwarded unchecked; each read is its own interop
      ' call, so a loop over n indices makes n native calls.
      Dim ArgValue As Double
      Dim Result As Integer
      If System.Environment.Is64BitProcess() Then
        Result = CopulaGetStandardArgument64(m_Handle,
                                             p_Index,
                                             ArgValue)
      Else
        Result = CopulaGetStandardArgument86(m_Handle,
                                             p_Index,
                                             ArgValue)
      End If
      FitLib.HandleException(Result, PalLanguageID.English, "")

      Return ArgValue

    End Get
  End Property

  Public ReadOnly Property NumDimensions() As Integer
    Get

      ' No managed copy of the dimension count is kept, so the value always comes from the native
      ' object, for owned and borrowed handles alike.
      Dim NumDims As Integer, Result As Integer
      If System.Environment.Is64BitProcess() Then
        Result = CopulaGetNumDimensions64(m_Handle, NumDims)
      Else
        Result = CopulaGetNumDimensions86(m_Handle, NumDims)
      End If
      FitLib.HandleException(Result, PalLanguageID.English, "")
      Return NumDims

    End Get
  End Property

  Public ReadOnly Property Classification() As CopulaClassification
    Get
      ' Derived on every access: it reads CopulaType from the native object, then maps that type
      ' through CopulaUtil.CopulaTypeClassification.
      Return CopulaUtil.CopulaTypeClassification(CopulaType)
    End Get
  End Property

  Protected Overrides Sub Finalize()

    ' Runs on the finalizer thread; borrowed pointers are skipped and left for their owner to
    ' release.
    If m_FreeHandleOnCleanup Then
      Dim Result As Integer
      If System.Environment.Is64BitProcess() Then
        Result = CopulaFree64(m_Handle)
      Else
        Result = CopulaFree86(m_Handle)
      End If
      FitLib.HandleException(Result, PalLanguageID.English, "")
      ' Zeroing the handle and clearing the flag make any further Finalize call skip the free, so
      ' the same pointer is never released twice.
      m_Handle = New IntPtr(0)
      m_FreeHandleOnCleanup = False
    End If
    MyBase.Finalize()

  End Sub

End Class
