' Wraps a native library that ships as two DLLs, one per process bitness, and exposes its entry
' points as shared methods working on distribution handles (Dist*) and input-data handles
' (Input*). Each native export is declared twice under the same alias, once per DLL, and every
' public wrapper tests Environment.Is64BitProcess on each call to choose the matching binding.
' InitializeLibrary must run first: it finds the right DLL under
' GalvatorCoreLibrary.GalvatorSystemDirectory, maps it, runs the native initializer and sets a
' shared flag that FreeLibrary clears. Native failures come back as integer return codes, which
' HandleException turns into exceptions carrying text fetched from the library. Native doubles use
' large finite sentinels that the translate helpers map to and from NaN and the infinities.
Option Strict Off
Option Explicit On


Public Class FitLib

    '/** Constant assigned to no data values */
    Public Const FITLIB_NO_VALUE As Double = 1.01e+300

    '/** Constant assigned to Infinity */
    Public Const FITLIB_INFINITY As Double = 1.0e+300

    '/** Constant assigned to negative infinity */
    Public Const FITLIB_MINUS_INFINITY As Double = -1.0e+300


    ''' <summary>
    ''' Bound to the ANSI entry point, matching Declare's default ANSI string marshalling;
    ''' InitializeLibrary uses it to map the DLL by full path before any library export is called.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr

    ''' <summary>
    ''' The 32-bit bindings name the DLL by bare file name, so on first call they resolve against
    ''' the module InitializeLibrary already mapped. A Declare is not bound until first invoked, so
    ''' declaring the set for the other bitness costs nothing as long as only the matching branch
    ''' runs.
    ''' </summary>
    Private Declare Function DistCheckArgs86 Lib "FitLib7_x86.dll" Alias "DistCheckArgs" (ByVal DistPtr As IntPtr, ByVal checkValue As Double) As Short
    Private Declare Function DistCheckArgsDirect86 Lib "FitLib7_x86.dll" Alias "DistCheckArgsDirect" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistFree86 Lib "FitLib7_x86.dll" Alias "DistFree" (ByVal DistPtr As IntPtr) As Short
    ''' <summary>
    ''' The array is passed ByRef so the native side can write samples into it; the Integer result
    ''' is handed back by DistGenerateSamples.
    ''' </summary>
    Private Declare Function DistGenerateSamplesVB86 Lib "FitLib7_x86.dll" Alias "DistGenerateSamplesVB" (ByVal DistPtr As IntPtr, _
    ByVal p_NumSamples As Integer, _
    ByVal p_RandomGeneratorType As RandomNumberGenerator, _
     ByVal p_Seed As Integer, _
     ByVal p_UseLatinHypercube As Boolean, _
     ByRef p_Data() As Double) As Integer

    Private Declare Function DistGetID86 Lib "FitLib7_x86.dll" Alias "DistGetID" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistGetShiftFactor86 Lib "FitLib7_x86.dll" Alias "DistGetShiftFactor" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetSplicePoint86 Lib "FitLib7_x86.dll" Alias "DistGetSplicePoint" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetSummaryStats86 Lib "FitLib7_x86.dll" Alias "DistGetSummaryStats" (ByVal DistPtr As IntPtr, _
    ByRef Mean As Double, _
    ByRef Variance As Double, _
    ByRef Skewness As Double, _
    ByRef Kurtosis As Double, _
    ByRef mode As Double, _
    ByRef Minimum As Double, _
    ByRef Maximum As Double) As Short
    ''' <summary>
    ''' Same shape as DistGetSummaryStats, but each output is a FitLibStatistic passed ByRef, so
    ''' that structure's layout has to match what the native export writes.
    ''' </summary>
    Private Declare Function DistGetSummaryStatsEx86 Lib "FitLib7_x86.dll" Alias "DistGetSummaryStatsEx" (ByVal DistPtr As IntPtr, _
    ByRef Mean As FitLibStatistic, _
    ByRef Variance As FitLibStatistic, _
    ByRef Skewness As FitLibStatistic, _
    ByRef Kurtosis As FitLibStatistic, _
    ByRef mode As FitLibStatistic, _
    ByRef Minimum As FitLibStatistic, _
    ByRef Maximum As FitLibStatistic) As Short

    Private Declare Function DistIsDiscrete86 Lib "FitLib7_x86.dll" Alias "DistIsDiscrete" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistIsMixedDiscreteContinuous86 Lib "FitLib7_x86.dll" Alias "DistIsMixedDiscreteContinuous" (ByVal DistPtr As IntPtr) As Short
    ''' <summary>
    ''' Writes a new native handle into DistPtr through ByRef; that handle is the IntPtr the other
    ''' Dist* entry points take as their first argument.
    ''' </summary>
    Private Declare Function DistNew86 Lib "FitLib7_x86.dll" Alias "DistNew" (ByRef DistPtr As IntPtr) As Short
    Private Declare Function DistSetRiskFunction86 Lib "FitLib7_x86.dll" Alias "DistSetRiskFunction" (ByVal DistPtr As IntPtr, ByVal FuncString As String) As Short
    Private Declare Function DistPToX86 Lib "FitLib7_x86.dll" Alias "DistPToX" (ByVal DistPtr As IntPtr, ByVal p As Double) As Double

    Private Declare Function DistXToY86 Lib "FitLib7_x86.dll" Alias "DistXToY" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double
    Private Declare Function DistXToP86 Lib "FitLib7_x86.dll" Alias "DistXToP" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double
    ''' <summary>
    ''' Fills p_ExceptionText for a return code and language. ExceptionText keeps the Integer result
    ''' in a local without reading it, and ExceptionIsUserCancel compares it with 19.
    ''' </summary>
    Private Declare Function FitLibExceptionText86 Lib "FitLib7_x86.dll" Alias "FitLibExceptionText" (ByVal p_ExceptionCacheIndex As Integer, ByVal p_LanguageID As Integer, ByRef p_ExceptionText As String) As Integer
    Private Declare Function FitLibFreeLibrary86 Lib "FitLib7_x86.dll" Alias "FitLibFreeLibrary" () As Integer
    Private Declare Function FitLibInitializeLibrary86 Lib "FitLib7_x86.dll" Alias "FitLibInitializeLibrary" () As Integer
    Private Declare Function InputFree86 Lib "FitLib7_x86.dll" Alias "InputFree" (ByVal fInputPtr As IntPtr) As Short
    Private Declare Function InputGetDataType86 Lib "FitLib7_x86.dll" Alias "InputGetDataType" (ByVal fInputPtr As IntPtr) As Short
    Private Declare Function InputGetNumDataPoints86 Lib "FitLib7_x86.dll" Alias "InputGetNumDataPoints" (ByVal fInputPtr As IntPtr, ByVal Unfiltered As Short) As Integer
    Private Declare Function InputGetSummaryStats86 Lib "FitLib7_x86.dll" Alias "InputGetSummaryStats" (ByVal fInputPtr As IntPtr, ByRef Mean As Double, ByRef Variance As Double, ByRef Skewness As Double, ByRef Kurtosis As Double, ByRef Mode As Double, ByRef Min As Double, ByRef Max As Double) As Short
    Private Declare Function InputIsDiscrete86 Lib "FitLib7_x86.dll" Alias "InputIsDiscrete" (ByVal fInputPtr As IntPtr) As Short
    Private Declare Function InputPtoX86 Lib "FitLib7_x86.dll" Alias "InputPtoX" (ByVal fInputPtr As IntPtr, ByVal p As Double) As Double
    ''' <summary>
    ''' Writes an input handle into fitInputPtr through ByRef; the Input* entry points take that
    ''' handle as their first argument.
    ''' </summary>
    Private Declare Function InputReadFromFile86 Lib "FitLib7_x86.dll" Alias "InputReadFromFile" (ByVal fileName As String, ByRef fitInputPtr As IntPtr) As Short
    Private Declare Function InputXtoP86 Lib "FitLib7_x86.dll" Alias "InputXtoP" (ByVal fInputPtr As IntPtr, ByVal X As Double, ByVal InterpolateBetweenContinuousSamplePoints As Short) As Double
    Private Declare Function InputXtoY86 Lib "FitLib7_x86.dll" Alias "InputXtoY" (ByVal fInputPtr As IntPtr, ByVal X As Double) As Double


    ''' <summary>
    ''' The 64-bit bindings mirror the 32-bit set one for one, with the same aliases and signatures
    ''' and only the DLL file name changed.
    ''' </summary>
    Private Declare Function DistCheckArgs64 Lib "FitLib7_x64.dll" Alias "DistCheckArgs" (ByVal DistPtr As IntPtr, ByVal checkValue As Double) As Short
    Private Declare Function DistCheckArgsDirect64 Lib "FitLib7_x64.dll" Alias "DistCheckArgsDirect" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistFree64 Lib "FitLib7_x64.dll" Alias "DistFree" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistGenerateSamplesVB64 Lib "FitLib7_x64.dll" Alias "DistGenerateSamplesVB" (ByVal DistPtr As IntPtr, _
    ByVal p_NumSamples As Integer, _
    ByVal p_RandomGeneratorType As RandomNumberGenerator, _
     ByVal p_Seed As Integer, _
     ByVal p_UseLatinHypercube As Boolean, _
     ByRef p_Data() As Double) As Integer

    Private Declare Function DistGetID64 Lib "FitLib7_x64.dll" Alias "DistGetID" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistGetShiftFactor64 Lib "FitLib7_x64.dll" Alias "DistGetShiftFactor" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetSplicePoint64 Lib "FitLib7_x64.dll" Alias "DistGetSplicePoint" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetSummaryStats64 Lib "FitLib7_x64.dll" Alias "DistGetSummaryStats" (ByVal DistPtr As IntPtr, _
    ByRef Mean As Double, _
    ByRef Variance As Double, _
    ByRef Skewness As Double, _
    ByRef Kurtosis As Double, _
    ByRef mode As Double, _
    ByRef Minimum As Double, _
    ByRef Maximum As Double) As Short
    Private Declare Function DistGetSummaryStatsEx64 Lib "FitLib7_x64.dll" Alias "DistGetSummaryStatsEx" (ByVal DistPtr As IntPtr, _
    ByRef Mean As FitLibStatistic, _
    ByRef Variance As FitLibStatistic, _
    ByRef Skewness As FitLibStatistic, _
    ByRef Kurtosis As FitLibStatistic, _
    ByRef mode As FitLibStatistic, _
    ByRef Minimum As FitLibStatistic, _
    ByRef Maximum As FitLibStatistic) As Short

    Private Declare Function DistIsDiscrete64 Lib "FitLib7_x64.dll" Alias "DistIsDiscrete" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistIsMixedDiscreteContinuous64 Lib "FitLib7_x64.dll" Alias "DistIsMixedDiscreteContinuous" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistNew64 Lib "FitLib7_x64.dll" Alias "DistNew" (ByRef DistPtr As IntPtr) As Short
    Private Declare Function DistSetRiskFunction64 Lib "FitLib7_x64.dll" Alias "DistSetRiskFunction" (ByVal DistPtr As IntPtr, ByVal FuncString As String) As Short
    Private Declare Function DistPToX64 Lib "FitLib7_x64.dll" Alias "DistPToX" (ByVal DistPtr As IntPtr, ByVal p As Double) As Double

    Private Declare Function DistXToY64 Lib "FitLib7_x64.dll" Alias "DistXToY" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double
    Private Declare Function DistXToP64 Lib "FitLib7_x64.dll" Alias "DistXToP" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double
    Private Declare Function FitLibExceptionText64 Lib "FitLib7_x64.dll" Alias "FitLibExceptionText" (ByVal p_ExceptionCacheIndex As Integer, ByVal p_LanguageID As Integer, ByRef p_ExceptionText As String) As Integer
    Private Declare Function FitLibFreeLibrary64 Lib "FitLib7_x64.dll" Alias "FitLibFreeLibrary" () As Integer
    Private Declare Function FitLibInitializeLibrary64 Lib "FitLib7_x64.dll" Alias "FitLibInitializeLibrary" () As Integer
    Private Declare Function InputFree64 Lib "FitLib7_x64.dll" Alias "InputFree" (ByVal fInputPtr As IntPtr) As Short
    Private Declare Function InputGetDataType64 Lib "FitLib7_x64.dll" Alias "InputGetDataType" (ByVal fInputPtr As IntPtr) As Short
    Private Declare Function InputGetNumDataPoints64 Lib "FitLib7_x64.dll" Alias "InputGetNumDataPoints" (ByVal fInputPtr As IntPtr, ByVal Unfiltered As Short) As Integer
    Private Declare Function InputGetSummaryStats64 Lib "FitLib7_x64.dll" Alias "InputGetSummaryStats" (ByVal fInputPtr As IntPtr, ByRef Mean As Double, ByRef Variance As Double, ByRef Skewness As Double, ByRef Kurtosis As Double, ByRef Mode As Double, ByRef Min As Double, ByRef Max As Double) As Short
    Private Declare Function InputIsDiscrete64 Lib "FitLib7_x64.dll" Alias "InputIsDiscrete" (ByVal fInputPtr As IntPtr) As Short
    Private Declare Function InputPtoX64 Lib "FitLib7_x64.dll" Alias "InputPtoX" (ByVal fInputPtr As IntPtr, ByVal p As Double) As Double
    Private Declare Function InputReadFromFile64 Lib "FitLib7_x64.dll" Alias "InputReadFromFile" (ByVal fileName As String, ByRef fitInputPtr As IntPtr) As Short
    Private Declare Function InputXtoP64 Lib "FitLib7_x64.dll" Alias "InputXtoP" (ByVal fInputPtr As IntPtr, ByVal X As Double, ByVal InterpolateBetweenContinuousSamplePoints As Short) As Double
    Private Declare Function InputXtoY64 Lib "FitLib7_x64.dll" Alias "InputXtoY" (ByVal fInputPtr As IntPtr, ByVal X As Double) As Double

    '/**************************************************************************************************************************//**
    '* <summary>
    '* This function initializes the FitLib library.  This MUST be called prior to
    '* calling any other FitLib functions.
    '* </summary>
    '*****************************************************************************************************************************/



    Public Shared Sub InitializeLibrary()


        ' The DLL is looked for only in this directory, never on the normal search path.
        Dim l_GalvatorDirectory As String = GalvatorCoreLibrary.GalvatorSystemDirectory
        Dim l_FileName As String

        ' The bitness chosen here must match the branch the wrappers take later. It does, because
        ' both test the same process-wide property.
        If System.Environment.Is64BitProcess Then
            l_FileName = l_GalvatorDirectory & "\FitLib7_x64.dll"
        Else
            l_FileName = l_GalvatorDirectory & "\FitLib7_x86.dll"
        End If

        ' A missing file raises FileNotFoundException before any native call, so s_Initialized
        ' stays False.
        If System.IO.File.Exists(l_FileName) = False Then Throw New System.IO.FileNotFoundException(l_FileName)

        ' LoadLibrary returns a null handle when the file exists but cannot be mapped, for example
        ' a DLL built for the other bitness, and that becomes DllNotFoundException. Mapping by
        ' full path first lets the bare-name Declare bindings find this already-loaded module
        ' instead of searching for another copy.
        If LoadLibrary(l_FileName) = IntPtr.Zero Then Throw New System.DllNotFoundException(l_FileName)

        If System.Environment.Is64BitProcess Then
            HandleException(FitLibInitializeLibrary64())
        Else
            HandleException(FitLibInitializeLibrary86())
        End If

        ' Reached only when the file existed and nothing above threw. A non-zero result of the
        ' native initialize call throws before the flag is set.
        s_Initialized = True

    End Sub

    '/*****************************************************************//*
    '* <summary>
    '* This function frees the FitLib library.
    '* </summary>
    '*****************************************************************************************************************************/

    Public Shared Sub FreeLibrary()

        ' The native free call's return code is never passed to HandleException, so a native
        ' failure here does not throw and the flag is cleared anyway.
        If System.Environment.Is64BitProcess Then
            FitLibFreeLibrary64()
        Else
            FitLibFreeLibrary86()
        End If

        s_Initialized = False
    End Sub

    ''' <summary>
    ''' Reads only the shared flag and never queries the native library, so it reflects the last
    ''' InitializeLibrary or FreeLibrary call made through this class.
    ''' </summary>
    Public Shared ReadOnly Property LibraryIsInitialized() As Boolean
        Get
            Return s_Initialized
        End Get
    End Property

#Region "PInvoke code"
    ''' <summary>
    ''' Shared, so one flag serves the whole process; only InitializeLibrary and FreeLibrary write
    ''' it.
    ''' </summary>
    Private Shared s_Initialized As Boolean

#End Region

#Region "PInvoke wrappers"

    ''' <summary>
    ''' Every wrapper in this region follows one pattern: test Is64BitProcess on each call and
    ''' forward all arguments unchanged to the Declare bound in the matching DLL, returning the
    ''' native result as is. None of them checks s_Initialized, so calling InitializeLibrary first
    ''' is the caller's job.
    ''' </summary>
    Public Shared Function DistCheckArgs(ByVal DistPtr As IntPtr, ByVal checkValue As Double) As Short

        If System.Environment.Is64BitProcess Then
            Return DistCheckArgs64(DistPtr, checkValue)
        Else
            Return DistCheckArgs86(DistPtr, checkValue)
        End If

    End Function


    Public Shared Function DistCheckArgsDirect(ByVal DistPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return DistCheckArgsDirect64(DistPtr)
        Else
            Return DistCheckArgsDirect86(DistPtr)
        End If

    End Function

    ''' <summary>
    ''' The IntPtr is passed by value, so this call does not clear the caller's variable.
    ''' </summary>
    Public Shared Function DistFree(ByVal DistPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return DistFree64(DistPtr)
        Else
            Return DistFree86(DistPtr)
        End If

    End Function

    ''' <summary>
    ''' The native Integer result is widened to Long on return, and p_Data stays ByRef through both
    ''' layers so the array the native side writes reaches the caller.
    ''' </summary>
    Public Shared Function DistGenerateSamples(ByVal p_DistPtr As IntPtr, ByVal p_NumSamples As Integer, ByVal p_RandomGenerator As RandomNumberGenerator, ByVal p_Seed As Integer, ByVal p_UseLatinHypercube As Boolean, ByRef p_Data() As Double) As Long

        If System.Environment.Is64BitProcess Then
            Return DistGenerateSamplesVB64(p_DistPtr, p_NumSamples, p_RandomGenerator, p_Seed, p_UseLatinHypercube, p_Data)
        Else
            Return DistGenerateSamplesVB86(p_DistPtr, p_NumSamples, p_RandomGenerator, p_Seed, p_UseLatinHypercube, p_Data)
        End If

    End Function

    Public Shared Function DistGetID(ByVal DistPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return DistGetID64(DistPtr)
        Else
            Return DistGetID86(DistPtr)
        End If

    End Function


    Public Shared Function DistGetShiftFactor(ByVal DistPtr As IntPtr) As Double

        If System.Environment.Is64BitProcess Then
            Return DistGetShiftFactor64(DistPtr)
        Else
            Return DistGetShiftFactor86(DistPtr)
        End If

    End Function

    Public Shared Function DistGetSplicePoint(ByVal DistPtr As IntPtr) As Double

        If System.Environment.Is64BitProcess Then
            Return DistGetSplicePoint64(DistPtr)
        Else
            Return DistGetSplicePoint86(DistPtr)
        End If

    End Function


    ''' <summary>
    ''' The outputs arrive as raw native doubles, and sentinels such as FITLIB_NO_VALUE are not
    ''' translated here. Callers see them unless they pass the values through
    ''' TranslateFromFitLibDouble.
    ''' </summary>
    Public Shared Function DistGetSummaryStats(ByVal DistPtr As IntPtr, ByRef Mean As Double, ByRef Variance As Double, ByRef Skewness As Double, ByRef Kurtosis As Double, ByRef mode As Double, ByRef Minimum As Double, ByRef Maximum As Double) As Short

        If System.Environment.Is64BitProcess Then
            Return DistGetSummaryStats64(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        Else
            Return DistGetSummaryStats86(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        End If

    End Function


    Public Shared Function DistGetSummaryStatsEx(ByVal DistPtr As IntPtr, ByRef Mean As FitLibStatistic, ByRef Variance As FitLibStatistic, ByRef Skewness As FitLibStatistic, ByRef Kurtosis As FitLibStatistic, ByRef mode As FitLibStatistic, ByRef Minimum As FitLibStatistic, ByRef Maximum As FitLibStatistic) As Short

        If System.Environment.Is64BitProcess Then
            Return DistGetSummaryStatsEx64(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        Else
            Return DistGetSummaryStatsEx86(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        End If

    End Function

    ''' <summary>
    ''' Returns the native Short flag rather than a Boolean; the caller interprets it.
    ''' </summary>
    Public Shared Function DistIsDiscrete(ByVal DistPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return DistIsDiscrete64(DistPtr)
        Else
            Return DistIsDiscrete86(DistPtr)
        End If

    End Function

    Public Shared Function DistIsMixedDiscreteContinuous(ByVal DistPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return DistIsMixedDiscreteContinuous64(DistPtr)
        Else
            Return DistIsMixedDiscreteContinuous86(DistPtr)
        End If

    End Function


    ''' <summary>
    ''' p_DistPtr is ByRef in both layers, so the handle the native side writes reaches the caller's
    ''' variable.
    ''' </summary>
    Public Shared Function DistNew(ByRef p_DistPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return DistNew64(p_DistPtr)
        Else
            Return DistNew86(p_DistPtr)
        End If

    End Function


    ''' <summary>
    ''' FuncString is marshalled as an ANSI string, because the Declare carries no charset modifier.
    ''' </summary>
    Public Shared Function DistSetRiskFunction(ByVal DistPtr As IntPtr, ByVal FuncString As String) As Short

        If System.Environment.Is64BitProcess Then
            Return DistSetRiskFunction64(DistPtr, FuncString)
        Else
            Return DistSetRiskFunction86(DistPtr, FuncString)
        End If

    End Function

    ''' <summary>
    ''' p and the returned X are raw native doubles. An infinite argument goes through unchanged,
    ''' not as FITLIB_INFINITY, unless the caller applies TranslateToFitLibDouble first.
    ''' </summary>
    Public Shared Function DistPToX(ByVal DistPtr As IntPtr, ByVal p As Double) As Double

        If System.Environment.Is64BitProcess Then
            Return DistPToX64(DistPtr, p)
        Else
            Return DistPToX86(DistPtr, p)
        End If

    End Function

    Public Shared Function DistXToY(ByVal DistPtr As IntPtr, ByVal X As Double) As Double

        If System.Environment.Is64BitProcess Then
            Return DistXToY64(DistPtr, X)
        Else
            Return DistXToY86(DistPtr, X)
        End If

    End Function

    Public Shared Function DistXToP(ByVal DistPtr As IntPtr, ByVal X As Double) As Double

        If System.Environment.Is64BitProcess Then
            Return DistXToP64(DistPtr, X)
        Else
            Return DistXToP86(DistPtr, X)
        End If

    End Function


    Public Shared Function InputFree(ByVal fInputPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return InputFree64(fInputPtr)
        Else
            Return InputFree86(fInputPtr)
        End If

    End Function

    ''' <summary>
    ''' The native Short code is widened to Integer, so its value is unchanged.
    ''' </summary>
    Public Shared Function InputGetDataType(ByVal fInputPtr As IntPtr) As Integer

        If System.Environment.Is64BitProcess Then
            Return InputGetDataType64(fInputPtr)
        Else
            Return InputGetDataType86(fInputPtr)
        End If

    End Function

    ''' <summary>
    ''' Unfiltered is a Short flag forwarded as is; the wrapper does not interpret it.
    ''' </summary>
    Public Shared Function InputGetNumDataPoints(ByVal fInputPtr As IntPtr, ByVal Unfiltered As Short) As Integer

        If System.Environment.Is64BitProcess Then
            Return InputGetNumDataPoints64(fInputPtr, Unfiltered)
        Else
            Return InputGetNumDataPoints86(fInputPtr, Unfiltered)
        End If
    End Function


    Public Shared Function InputGetSummaryStats(ByVal fInputPtr As IntPtr, ByRef Mean As Double, ByRef Variance As Double, ByRef Skewness As Double, ByRef Kurtosis As Double, ByRef Mode As Double, ByRef Min As Double, ByRef Max As Double) As Short

        If System.Environment.Is64BitProcess Then
            Return InputGetSummaryStats64(fInputPtr, Mean, Variance, Skewness, Kurtosis, Mode, Min, Max)
        Else
            Return InputGetSummaryStats86(fInputPtr, Mean, Variance, Skewness, Kurtosis, Mode, Min, Max)
        End If
    End Function


    Public Shared Function InputIsDiscrete(ByVal fInputPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return InputIsDiscrete64(fInputPtr)
        Else
            Return InputIsDiscrete86(fInputPtr)
        End If
    End Function

    Public Shared Function InputPtoX(ByVal fInputPtr As IntPtr, ByVal p As Double) As Double

        If System.Environment.Is64BitProcess Then
            Return InputPtoX64(fInputPtr, p)
        Else
            Return InputPtoX86(fInputPtr, p)
        End If
    End Function


    ''' <summary>
    ''' fitInputPtr is ByRef in both layers; the handle it receives is the one the other Input*
    ''' wrappers take.
    ''' </summary>
    Public Shared Function InputReadFromFile(ByVal fileName As String, ByRef fitInputPtr As IntPtr) As Short

        If System.Environment.Is64BitProcess Then
            Return InputReadFromFile64(fileName, fitInputPtr)
        Else
            Return InputReadFromFile86(fileName, fitInputPtr)
        End If
    End Function

    ''' <summary>
    ''' The interpolation switch is a Short rather than a Boolean, matching the native signature,
    ''' and it is forwarded unchanged.
    ''' </summary>
    Public Shared Function InputXtoP(ByVal fInputPtr As IntPtr, ByVal X As Double, ByVal InterpolateBetweenContinuousSamplePoints As Short) As Double

        If System.Environment.Is64BitProcess Then
            Return InputXtoP64(fInputPtr, X, InterpolateBetweenContinuousSamplePoints)
        Else
            Return InputXtoP86(fInputPtr, X, InterpolateBetweenContinuousSamplePoints)
        End If
    End Function

    Public Shared Function InputXtoY(ByVal fInputPtr As IntPtr, ByVal X As Double) As Double

        If System.Environment.Is64BitProcess Then
            Return InputXtoY64(fInputPtr, X)
        Else
            Return InputXtoY86(fInputPtr, X)
        End If

    End Function

  
#End Region

#Region "Helper functions"



    ''' <summary>
    ''' Example: 1.01e+300 gives NaN, 1.0e+300 gives PositiveInfinity, -1.0e+300 gives
    ''' NegativeInfinity, and 42.5 comes back unchanged. The comparisons are exact, so
    ''' 1.0000001e+300 is returned as an ordinary finite number.
    ''' </summary>
    Public Shared Function TranslateFromFitLibDouble(ByVal v As Double) As Double
        If v = FITLIB_NO_VALUE Then Return Double.NaN
        If v = FITLIB_INFINITY Then Return Double.PositiveInfinity
        If v = FITLIB_MINUS_INFINITY Then Return Double.NegativeInfinity
        Return v
    End Function

    ''' <summary>
    ''' Inverse of TranslateFromFitLibDouble for the three special values, so NaN becomes 1.01e+300
    ''' and translates back to NaN. The three tests cannot overlap, so their order has no effect,
    ''' and every finite value passes through untouched.
    ''' </summary>
    Public Shared Function TranslateToFitLibDouble(ByVal v As Double) As Double
        If Double.IsPositiveInfinity(v) Then Return FITLIB_INFINITY
        If Double.IsNegativeInfinity(v) Then Return FITLIB_MINUS_INFINITY
        If Double.IsNaN(v) Then Return FITLIB_NO_VALUE
        Return v
    End Function

    ''' <summary>
    ''' The message comes from the string the native call fills through its ByRef argument.
    ''' p_Language is forwarded where the native side takes an Integer language id.
    ''' </summary>
    Public Shared Function ExceptionText(ByVal p_DllRC As Integer, _
                                         Optional ByVal p_Language As PalLanguageID = PalLanguageID.English) As String

        Dim l_ExceptionTextLength As Integer
        Dim l_ExceptionText As String = ""

        If System.Environment.Is64BitProcess Then
            l_ExceptionTextLength = FitLibExceptionText64(p_DllRC, p_Language, l_ExceptionText)
        Else
            l_ExceptionTextLength = FitLibExceptionText86(p_DllRC, p_Language, l_ExceptionText)
        End If

        Return l_ExceptionText

    End Function

    ''' <summary>
    ''' Code 0 means success and returns at once. Any other code, positive or negative, throws a
    ''' plain System.Exception whose message is the library's text in p_Language. Example: with
    ''' extra information "file.dat" the message is that text, a CR-LF, then file.dat; with the
    ''' default empty string nothing is appended.
    ''' </summary>
    Public Shared Sub HandleException(ByVal p_DllRC As Integer, _
                                       Optional ByVal p_Language As PalLanguageID = PalLanguageID.English, _
                                        Optional ByVal p_ExtraInformation As String = "")

        Dim l_Text As String = ""

        If p_DllRC = 0 Then Return

        l_Text = ExceptionText(p_DllRC, p_Language)

        If p_ExtraInformation <> "" Then
            l_Text = l_Text & vbCrLf & p_ExtraInformation
        End If

        Throw New Exception(l_Text)

    End Sub

    ''' <summary>
    ''' The literal -3077 returns True without consulting the library, and every other value at or
    ''' below zero, including 0, returns False. A positive code is looked up in the system-default
    ''' language and counts as True only when the text call returns exactly 19; the text itself is
    ''' never examined. Example: -3077 gives True and -5 gives False.
    ''' </summary>
    Public Shared Function ExceptionIsUserCancel(p_DllRC As Integer) As Boolean

        Dim l_Text As String = ""
        Dim l_RC As Integer

        If p_DllRC = -3077 Then Return True

        If p_DllRC <= 0 Then Return False

        If System.Environment.Is64BitProcess Then
            l_RC = FitLibExceptionText64(p_DllRC, PalLanguageID.UseSystemDefault, l_Text)
        Else
            l_RC = FitLibExceptionText86(p_DllRC, PalLanguageID.UseSystemDefault, l_Text)
        End If

        If l_RC = 19 Then Return True

        Return False

    End Function

#End Region

End Class
