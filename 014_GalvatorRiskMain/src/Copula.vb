' Wraps a native copula object from FitLib8 behind an opaque handle. The object is created from a
' copula type with arguments, from empirical sample data, or by adopting a handle obtained
' elsewhere. Every member passes m_Handle to the matching native entry point, choosing the x64 or
' x86 library by process bitness. It hands the returned status code to FitLib.HandleException
' before returning any output. Type, arguments, dimensions, description and samples are queried
' from the native object on each access, so the managed side caches nothing. Classification is
' derived from CopulaType through CopulaCoreUtil.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

Public Class Copula
    ''' <summary>
    ''' Each native function is declared twice under the same alias, once against the x86 DLL and
    ''' once against the x64 DLL. Members call only the declaration matching
    ''' Environment.Is64BitProcess, and a Declare target is loaded on first call, so the other DLL
    ''' is only loaded if its declarations are called. Every function returns an integer status that
    ''' the callers pass to FitLib.HandleException.
    ''' </summary>
    Private Declare Function CopulaCalculateAvLogLikelihood86 Lib "FitLib8_x86.dll" Alias "CopulaCalculateAvLogLikelihood" (ByVal p_CopulaHandle As IntPtr, ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_AvLogL As Double) As Integer
    Private Declare Function CopulaFree86 Lib "FitLib8_x86.dll" Alias "CopulaFree" (ByVal p_CopulaHandle As IntPtr) As Integer
    Private Declare Function CopulaGenerateSamples86 Lib "FitLib8_x86.dll" Alias "CopulaGenerateSamplesVB" (ByVal p_CopulaHandle As IntPtr, ByVal p_NumSamples As Integer, ByVal p_RandomGenerator As RandomNumberGenerator,
                                                                                                           ByVal p_Seed As Integer, ByVal p_UseLatinHypercube As Boolean,
                                                                                                           <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,)) As Integer
    Private Declare Function CopulaGetMatrixArgument86 Lib "FitLib8_x86.dll" Alias "CopulaGetMatrixArgument" (ByVal p_CopulaHandle As IntPtr, ByVal p_FirstIndex As Integer, ByVal p_SecondIndex As Integer, ByRef p_ArgValue As Double) As Integer
    Private Declare Function CopulaGetStandardArgument86 Lib "FitLib8_x86.dll" Alias "CopulaGetStandardArgument" (ByVal p_CopulaHandle As IntPtr, ByVal p_Index As Integer, ByRef p_ArgValue As Double) As Integer
    Private Declare Function CopulaGetNumDimensions86 Lib "FitLib8_x86.dll" Alias "CopulaGetNumDimensions" (ByVal p_CopulaHandle As IntPtr, ByRef p_NumDimensions As Integer) As Integer
    Private Declare Function CopulaNew86 Lib "FitLib8_x86.dll" Alias "CopulaNewVB" (ByVal p_TypeOfCopula As Integer, ByVal p_NumDimensions As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Args As Double(), ByRef p_CopulaHandle As IntPtr) As Integer
    Private Declare Function CopulaNewEmpirical86 Lib "FitLib8_x86.dll" Alias "CopulaNewEmpiricalVB" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,), ByVal p_AllowInterpolations As Integer, ByRef p_CopulaHandle As IntPtr) As Integer
    Private Declare Function CopulaDebugDescription86 Lib "FitLib8_x86.dll" Alias "CopulaDebugDescription" (ByVal p_CopulaHandle As IntPtr, ByVal p_IntlFormat As Integer, ByVal p_NumSigFigures As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_RiskFunction As String) As Integer
    Private Declare Function CopulaGetType86 Lib "FitLib8_x86.dll" Alias "CopulaGetType" (ByVal p_CopulaHandle As IntPtr, ByRef p_CopulaType As Integer) As Integer

    Private Declare Function CopulaCalculateAvLogLikelihood64 Lib "FitLib8_x64.dll" Alias "CopulaCalculateAvLogLikelihood" (ByVal p_CopulaHandle As IntPtr, ByVal p_CopulaFitInputHandle As IntPtr, ByRef p_AvLogL As Double) As Integer
    Private Declare Function CopulaFree64 Lib "FitLib8_x64.dll" Alias "CopulaFree" (ByVal p_CopulaHandle As IntPtr) As Integer
    Private Declare Function CopulaGenerateSamples64 Lib "FitLib8_x64.dll" Alias "CopulaGenerateSamplesVB" (ByVal p_CopulaHandle As IntPtr, ByVal p_NumSamples As Integer, ByVal p_RandomGenerator As RandomNumberGenerator,
                                                                                                           ByVal p_Seed As Integer, ByVal p_UseLatinHypercube As Boolean,
                                                                                                           <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,)) As Integer
    Private Declare Function CopulaGetMatrixArgument64 Lib "FitLib8_x64.dll" Alias "CopulaGetMatrixArgument" (ByVal p_CopulaHandle As IntPtr, ByVal p_FirstIndex As Integer, ByVal p_SecondIndex As Integer, ByRef p_ArgValue As Double) As Integer
    Private Declare Function CopulaGetStandardArgument64 Lib "FitLib8_x64.dll" Alias "CopulaGetStandardArgument" (ByVal p_CopulaHandle As IntPtr, ByVal p_Index As Integer, ByRef p_ArgValue As Double) As Integer
    Private Declare Function CopulaGetNumDimensions64 Lib "FitLib8_x64.dll" Alias "CopulaGetNumDimensions" (ByVal p_CopulaHandle As IntPtr, ByRef p_NumDimensions As Integer) As Integer
    Private Declare Function CopulaNew64 Lib "FitLib8_x64.dll" Alias "CopulaNewVB" (ByVal p_TypeOfCopula As Integer, ByVal p_NumDimensions As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef p_Args As Double(), ByRef p_CopulaHandle As IntPtr) As Integer
    Private Declare Function CopulaNewEmpirical64 Lib "FitLib8_x64.dll" Alias "CopulaNewEmpiricalVB" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data As Double(,), ByVal p_AllowInterpolations As Integer, ByRef p_CopulaHandle As IntPtr) As Integer
    Private Declare Function CopulaDebugDescription64 Lib "FitLib8_x64.dll" Alias "CopulaDebugDescription" (ByVal p_CopulaHandle As IntPtr, ByVal p_IntlFormat As Integer, ByVal p_NumSigFigures As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_RiskFunction As String) As Integer
    Private Declare Function CopulaGetType64 Lib "FitLib8_x64.dll" Alias "CopulaGetType" (ByVal p_CopulaHandle As IntPtr, ByRef p_CopulaType As Integer) As Integer

    ''' <summary>
    ''' Dimension limits published for callers; the constructors here pass p_NumDimensions straight
    ''' to the native library without checking it against them.
    ''' </summary>
    Public Const MIN_NUM_DIMENSIONS As Integer = 2
    Public Const MAX_NUM_DIMENSIONS As Integer = 1000

    ''' <summary>
    ''' Opaque handle to the native copula, filled ByRef by the two creating constructors or taken
    ''' as given by the third; every property and method passes it to native code.
    ''' </summary>
    Dim m_Handle As IntPtr
    ''' <summary>
    ''' True when this instance created the handle itself; for a wrapped existing handle the caller
    ''' decides through the third constructor.
    ''' </summary>
    Dim m_FreeHandleOnCleanup As Boolean

    ''' <summary>
    ''' Creates a parametric copula natively: the enum goes across as its integer value and p_Args
    ''' is marshalled as a SafeArray. The ownership flag is set only after HandleException has
    ''' processed the status.
    ''' </summary>
    Public Sub New(ByVal p_CopulaType As CopulaType, ByVal p_NumDimensions As Integer, ByVal p_Args As Double())
        Dim l_Ex As Integer
        If Environment.Is64BitProcess Then
            l_Ex = CopulaNew64(CInt(p_CopulaType), p_NumDimensions, p_Args, m_Handle)
        Else
            l_Ex = CopulaNew86(CInt(p_CopulaType), p_NumDimensions, p_Args, m_Handle)
        End If
        FitLib.HandleException(l_Ex, Nothing)
        m_FreeHandleOnCleanup = True
    End Sub

    ''' <summary>
    ''' Builds an empirical copula from a 2-D sample array. CInt on a Boolean yields -1 for True and
    ''' 0 for False, so the native interpolation flag receives -1 or 0, not 1.
    ''' </summary>
    Public Sub New(ByVal p_EmpiricalSourceData As Double(,), ByVal p_AllowInterpolation As Boolean)
        Dim l_Ex As Integer
        If Environment.Is64BitProcess Then
            l_Ex = CopulaNewEmpirical64(p_EmpiricalSourceData, CInt(p_AllowInterpolation), m_Handle)
        Else
            l_Ex = CopulaNewEmpirical86(p_EmpiricalSourceData, CInt(p_AllowInterpolation), m_Handle)
        End If
        FitLib.HandleException(l_Ex, Nothing)
        m_FreeHandleOnCleanup = True
    End Sub

    ''' <summary>
    ''' Adopts a handle produced elsewhere with no native call, so nothing checks it here;
    ''' p_FreeHandleOnCleanup records whether this object counts as the handle's owner.
    ''' </summary>
    Public Sub New(ByVal p_ExistingHandle As IntPtr, ByVal p_FreeHandleOnCleanup As Boolean)
        m_Handle = p_ExistingHandle
        m_FreeHandleOnCleanup = p_FreeHandleOnCleanup
    End Sub

    ''' <summary>
    ''' Queried from the native object on every read and cast back to CopulaType; CType does not
    ''' reject an integer the enum doesn't define.
    ''' </summary>
    Public ReadOnly Property CopulaType As CopulaType
        Get
            Dim l_CopulaType As Integer
            Dim l_Ex As Integer

            If Environment.Is64BitProcess Then
                l_Ex = CopulaGetType64(m_Handle, l_CopulaType)
            Else
                l_Ex = CopulaGetType86(m_Handle, l_CopulaType)
            End If
            FitLib.HandleException(l_Ex, Nothing)

            Return CType(l_CopulaType, CopulaType)
        End Get
    End Property

    ''' <summary>
    ''' Requests a text description with p_IntlFormat 0 and 6 significant figures; the string starts
    ''' empty and is filled through the AnsiBStr ByRef marshalling.
    ''' </summary>
    Public ReadOnly Property DebugDescription As String
        Get
            Dim l_Ex As Integer
            Dim l_RiskFunction As String = ""

            If Environment.Is64BitProcess Then
                l_Ex = CopulaDebugDescription64(m_Handle, 0, 6, l_RiskFunction)
            Else
                l_Ex = CopulaDebugDescription86(m_Handle, 0, 6, l_RiskFunction)
            End If
            FitLib.HandleException(l_Ex, Nothing)

            Return l_RiskFunction.ToString
        End Get
    End Property

    ''' <summary>
    ''' Draws samples natively. l_Data starts as Nothing and the native side allocates and returns
    ''' the SafeArray, so the library sets the array's shape, not this method. p_Seed,
    ''' p_RandomGenerator and p_UseLatinHypercube are passed through unchanged.
    ''' </summary>
    Public Function GenerateSamples(ByVal p_NumSamples As Integer, ByVal p_RandomGenerator As RandomNumberGenerator, ByVal p_Seed As Integer,
                                    ByVal p_UseLatinHypercube As Boolean) As Double(,)
        Dim l_Data As Double(,) = Nothing
        Dim l_Ex As Integer

        If Environment.Is64BitProcess Then
            l_Ex = CopulaGenerateSamples64(m_Handle, p_NumSamples, p_RandomGenerator, p_Seed, p_UseLatinHypercube, l_Data)
        Else
            l_Ex = CopulaGenerateSamples86(m_Handle, p_NumSamples, p_RandomGenerator, p_Seed, p_UseLatinHypercube, l_Data)
        End If

        FitLib.HandleException(l_Ex, Nothing)

        Return l_Data
    End Function

    ''' <summary>
    ''' Default property, so copula(i, j) reads one entry of the copula's matrix argument; no index
    ''' check happens here, and the indices go straight to the native call.
    ''' </summary>
    Default Public ReadOnly Property MatrixArgument(ByVal p_FirstIndex As Integer, ByVal p_SecondIndex As Integer) As Double
        Get
            Dim l_ArgumentValue As Double
            Dim l_Ex As Integer
            If Environment.Is64BitProcess Then
                l_Ex = CopulaGetMatrixArgument64(m_Handle, p_FirstIndex, p_SecondIndex, l_ArgumentValue)
            Else
                l_Ex = CopulaGetMatrixArgument86(m_Handle, p_FirstIndex, p_SecondIndex, l_ArgumentValue)
            End If
            FitLib.HandleException(l_Ex, Nothing)
            Return l_ArgumentValue
        End Get
    End Property

    ''' <summary>
    ''' Reads one scalar argument by position; like MatrixArgument it does no range check of its
    ''' own.
    ''' </summary>
    Public ReadOnly Property StandardArgument(ByVal p_Index As Integer) As Double
        Get
            Dim l_ArgumentValue As Double
            Dim l_Ex As Integer
            If Environment.Is64BitProcess Then
                l_Ex = CopulaGetStandardArgument64(m_Handle, p_Index, l_ArgumentValue)
            Else
                l_Ex = CopulaGetStandardArgument86(m_Handle, p_Index, l_ArgumentValue)
            End If
            FitLib.HandleException(l_Ex, Nothing)
            Return l_ArgumentValue
        End Get
    End Property

    ''' <summary>
    ''' A nonzero return code from the native call is raised by FitLib.HandleException, as in
    ''' the other accessors.
    ''' </summary>
    Public ReadOnly Property NumDimensions As Integer
        Get
            Dim l_NumDimensions As Integer
            Dim l_Ex As Integer
            If Environment.Is64BitProcess Then
                l_Ex = CopulaGetNumDimensions64(m_Handle, l_NumDimensions)
            Else
                l_Ex = CopulaGetNumDimensions86(m_Handle, l_NumDimensions)
            End If
            FitLib.HandleException(l_Ex, Nothing)
            Return l_NumDimensions
        End Get
    End Property

    ''' <summary>
    ''' Each read goes through the CopulaType property, so it costs one native query before
    ''' CopulaCoreUtil maps the type to its classification.
    ''' </summary>
    Public ReadOnly Property Classification As CopulaClassification
        Get
            Return CopulaCoreUtil.CopulaTypeClassification(CopulaType)
        End Get
    End Property
End Class
