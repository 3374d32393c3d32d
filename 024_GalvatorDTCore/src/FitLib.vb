' Wraps a native distribution-fitting library for managed callers by declaring each native entry
' point twice, once per process bitness, and having each public shared wrapper pick the 64-bit or
' 32-bit binding from Environment.Is64BitProcess. Distributions, input data sets and fit results
' live on the native side and are reached only through IntPtr handles that callers obtain from one
' wrapper and pass to the next. InitializeLibrary must run first so the right DLL is loaded from
' the product's system directory. Many wrappers turn a non-zero native return code into a
' PalDisplayableException through HandleException, whose message language comes from the shared
' Context. Infinity and NaN cross the boundary as large sentinel doubles, converted by the two
' Translate functions.
Imports System.Runtime.InteropServices

''' <summary>
''' Every member is Shared, so the class acts as a static gateway; its only mutable state is the
''' initialization flag and the product context used for error text, both shared by every caller in
''' the process.
''' </summary>
Public Class FitLib
    Public Const DLL_NAME_x86 As String = "FitLib8_x86.dll"
    Public Const DLL_NAME_x64 As String = "FitLib8_x64.dll"
    ''' <summary>
    ''' Sentinel the native side uses instead of NaN. It sits just above FITLIB_INFINITY, so
    ''' TranslateFromFitLibDouble can tell the two apart by exact equality: 1.01E+300 becomes NaN,
    ''' while 1.0E+300 becomes positive infinity.
    ''' </summary>
    Public Const FITLIB_NO_VALUE As Double = 1.01E+300
    Public Const FITLIB_INFINITY As Double = 1.0E+300
    ''' <summary>
    ''' Defined by negating FITLIB_INFINITY so the two infinity sentinels stay symmetric if one is
    ''' edited; TranslateToFitLibDouble maps Double.NegativeInfinity to this value, and
    ''' TranslateFromFitLibDouble maps it back.
    ''' </summary>
    Public Const FITLIB_MINUS_INFINITY As Double = -1 * FITLIB_INFINITY
    Public Const MAX_NUM_STANDARD_DISTRIBUTION_ARGS As Integer = 10

    Public Const MIN_NUM_SAMPLE_POINTS As Long = 5
    Public Const MAX_NUM_SAMPLE_POINTS As Long = 10000000
    Public Const MAX_NUM_CURVE_POINTS As Long = 10000000
    Public Const MIN_NUM_CHISQ_BINS As Integer = 2
    Public Const MAX_NUM_CHISQ_BINS As Integer = 1000
    Public Const AUTO_NUM_CHISQ_BINS As Integer = -1

    ''' <summary>
    ''' Every wrapper that takes this enum passes it to a native Short parameter, so any value must
    ''' fit in a Short; the positive members are the identifiers the native side recognises, and the
    ''' negative members are mode flags rather than distributions.
    ''' </summary>
    Public Enum DistributionType As Integer
        'This first set of distributions are flag values that tell the fitting code special fitting modes.
        TEXPON = -4 'Shift factor constrained to be 0
        TNORMAL = -3 'Second argument (std dev) is fixed
        TLOGNORM = -2 'The shift factor is fixed to 0

        ''' <summary>
        ''' None is zero, so a default-initialised DistributionType variable holds None rather than
        ''' any real distribution.
        ''' </summary>
        None = 0
        ''' <summary>
        ''' First has the same value as Beta, so Enum.ToString on the value 1 may yield either name;
        ''' compare by value, not by name.
        ''' </summary>
        First = 1
        'The second group is the true distribution "ID" values, These function also
        'as an index into internal distribution code so they must be sequentially numbered.
        '
        'NOTE Triang can NOT be moved it is the first weighted continuous distribution and is required for Simulation.
        '     Triang must be the FIRST continuous distribution - no continuous distributions should have an ID value
        '     that is less than Triang. Likewise, no discrete distribution should have an ID value GREATER than Triang
        '     Otherwise the IsContinuous and IsDiscrete routines will fail.
        Beta = 1
        BetaGeneral = 2
        BetaSubj = 3
        Binomial = 4
        ChiSq = 5
        Cumul = 6
        Discrete = 7
        DUniform = 8
        Erf = 9
        Erlang = 10
        Expon = 11
        ExtValue = 12
        Gamma = 13
        General = 14
        Geomet = 15
        Histogram = 16
        Hypergeo = 17
        IntUniform = 18
        InvGauss = 19
        Logistic = 20
        LogLogistic = 21
        Lognorm = 22
        Lognorm2 = 23
        Negbin = 24
        Normal = 25
        Pareto = 26
        Pareto2 = 27
        Pearson5 = 28
        Pearson6 = 29
        Pert = 30
        Poisson = 31
        Rayleigh = 32
        Student = 33
        Triang = 34
        Trigen = 35
        Uniform = 36
        Weibull = 37
        Vary = 38
        CumulD = 39
        F = 40
        Compound = 41
        Splice = 42
        Resample = 43
        JohnsonSB = 44
        JohnsonSU = 45
        JohnsonMoments = 46
        Bernoulli = 47
        DoubleTriang = 48
        ExtValueMin = 49
        Laplace = 50
        Levy = 51
        HypSecant = 52
        Dagum = 53
        Burr12 = 54
        Kumaraswamy = 55
        Cauchy = 56
        Frechet = 57
        Reciprocal = 58
        FatigueLife = 59
        MakeInput = 60
        ' Distribution kinds the Risk model code names that no member above stands for.
        GenLogistic = 61
        TrapBimodal = 62
        PTHistogramZeroShift = 63
        RiskImproper = 64

        Last = 59
    End Enum

    ''' <summary>
    ''' Returned by PDFGetArgType and searched for by PDFFindArgumentOfType; PDFDateShiftRequired
    ''' looks first for CentralLocation and then for LowerLocation.
    ''' </summary>
    Public Enum ArgumentType As Integer
        Shape = 0
        Scale = 1
        CentralLocation = 2
        LowerLocation = 3
        UpperLocation = 4
        Other = 5
    End Enum

    ''' <summary>
    ''' The values skip 2, so a Short the native side returns for an argument may convert to an
    ''' unnamed member; within this class only DateValue is compared against.
    ''' </summary>
    Public Enum ArgumentDateUsage As Integer
        DateValue = 0
        Duration = 1
        Numeric = 3
    End Enum

    ''' <summary>
    ''' PDFGetArgRoundingMode converts the native Short straight to this enum without any range
    ''' check, so callers may receive values that have no name here.
    ''' </summary>
    Public Enum ArgumentRoundingMode As Integer
        IntegerValues = 0
        Standard = 1    'Creates lumps in the distribution. Anything between n + .5 and n.+.99999999 will be trunctated to n.5 (i.e., n.50000001 to n.9999999 will be trunctated to n.5).
        Scaled = 2      'Scales the value by multiplying by the rounding factor (e.g., by 10 when the rounding factor is .1). Doesn't lump the distribution.
    End Enum

    ''' <summary>
    ''' Passed as Short to InputSetBounds and FitDistAllowed to describe each side of the data's
    ''' domain.
    ''' </summary>
    Public Enum LimitType As Integer
        Unsure = 0
        Unbounded = 1
        BoundedButUnknown = 2
        LimitFixed = 3
    End Enum

    ''' <summary>
    ''' Selects which goodness-of-fit value ResultGetTestValue reads from a fit result; the value is
    ''' passed to the native call as a Short.
    ''' </summary>
    Public Enum FitTestStatistic As Integer
        ChiSq = 0
        KS = 1
        AD = 2
        RMSErr = 3
        AIC = 4
        BIC = 5
        AvLogL = 6
    End Enum

    ''' <summary>
    ''' ResultGetEstimationMethod returns the native value converted to this enum; 7 has no name
    ''' here, so a native 7 yields an unnamed member.
    ''' </summary>
    Public Enum FitEstimationMethod As Integer
        Unknown = 0
        None = 1
        MLE = 2
        MLECorrectedForBias = 3
        ApproximateMLE = 4
        ModifiedMLE = 5
        Moments = 6
        LeastSquares = 8
        Predefined = 9
        PseudoMLE = 10
        ApproximatePseudoMLE = 11
        KendallTauInversion = 12
        HybridMLETauInversion = 13
    End Enum

    ''' <summary>
    ''' Both PDFUsesTable and DistSetTable take this choice, as an enum and as a raw Short
    ''' respectively.
    ''' </summary>
    Public Enum TableParameterType As Integer
        XTable = 0
        PTable = 1
    End Enum

    ' Input Data
    Public Enum InputDataType As Integer
        ''' <summary>
        ''' InputDefine passes the chosen member to the native side as its TypeOfData Short.
        ''' </summary>
        Samples = 0 'Data is a point sample of values
        DensityCurve = 1  'Data is a density function.
        CumulativeCurve = 2 'Data is a cumulative function.
    End Enum

    ''' <summary>
    ''' Sequential layout with 4-byte packing makes this structure's memory image the one
    ''' InputGetStats and ResultGetStatistics pass ByRef to the native side, so members must not be
    ''' reordered, added or removed without the native side matching.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure StatisticCollection
        ''' <summary>
        ''' Auto-property backing fields are laid out in declaration order, giving twelve Statistic
        ''' slots; at 12 bytes per Statistic under Pack 4, the whole collection is 144 bytes.
        ''' </summary>
        Public Property Mean As Statistic
        Public Property Variance As Statistic
        Public Property Skewness As Statistic
        Public Property Kurtosis As Statistic
        Public Property Mode As Statistic
        Public Property Median As Statistic
        Public Property IntegerMean As Statistic
        Public Property StandardDeviation As Statistic
        Public Property Min As Statistic
        Public Property Max As Statistic
        Public Property Asymptotic_Min As Statistic
        Public Property Asymptotic_Max As Statistic

        ''' <summary>
        ''' A plain New StatisticCollection leaves every Value at 0.0 with Flags OK, which reads as
        ''' a valid zero; this factory marks every slot as NaN (stored as the no-value sentinel)
        ''' with DoesNotExist instead.
        ''' </summary>
        Public Shared Function Invalid() As StatisticCollection
            Dim l_RC = New StatisticCollection()
            l_RC.Mean = Statistic.Invalid()
            l_RC.Variance = Statistic.Invalid()
            l_RC.Skewness = Statistic.Invalid()
            l_RC.Kurtosis = Statistic.Invalid()
            l_RC.Mode = Statistic.Invalid()
            l_RC.Median = Statistic.Invalid()
            l_RC.IntegerMean = Statistic.Invalid()
            l_RC.StandardDeviation = Statistic.Invalid()
            l_RC.Min = Statistic.Invalid()
            l_RC.Max = Statistic.Invalid()
            l_RC.Asymptotic_Min = Statistic.Invalid()
            l_RC.Asymptotic_Max = Statistic.Invalid()
            Return l_RC
        End Function

        ''' <summary>
        ''' Maps only eight DistributionStatistic values to slots; Variance, IntegerMean,
        ''' Asymptotic_Min and Asymptotic_Max have no case here and must be read through their
        ''' properties.
        ''' </summary>
        Default Public ReadOnly Property Item(p_WhichStatistic As DistributionStatistic) As Statistic
            Get
                Select Case p_WhichStatistic
                    Case DistributionStatistic.Minimum
                        Return Min
                    Case DistributionStatistic.Maximum
                        Return Max
                    Case DistributionStatistic.Mean
                        Return Mean
                    Case DistributionStatistic.Mode
                        Return Mode
                    Case DistributionStatistic.Median
                        Return Median
                    Case DistributionStatistic.StdDeviation
                        Return StandardDeviation
                    Case DistributionStatistic.Skewness
                        Return Skewness
                    Case DistributionStatistic.Kurtosis
                        Return Kurtosis
                    ' Any statistic without a matching case, including ones the enum may gain
                    ' later, throws instead of returning a default.
                    Case Else
                        Throw New ArgumentOutOfRangeException("WhichStatistic")
                End Select
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' A statistic value together with flags describing its status.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure Statistic
        ''' <summary>
        ''' A Double followed by a Short flag field gives offsets 0 and 8; Pack 4 rounds the size up
        ''' to 12 bytes, which the native summary-statistics calls depend on when filling these
        ''' ByRef.
        ''' </summary>
        Public Property Value As Double
        Public Property Flags As StatisticFlags

        ''' <summary>
        ''' Value is stored in native form: Double.NaN, the default, is kept as FITLIB_NO_VALUE and
        ''' infinities as their sentinels, so a constructed Statistic can be handed straight to the
        ''' native side. The default flags mark the statistic as absent.
        ''' </summary>
        Public Sub New(Optional p_Value As Double = Double.NaN, Optional p_Flags As StatisticFlags = StatisticFlags.DoesNotExist)
            Value = TranslateToFitLibDouble(p_Value)
            Flags = p_Flags
        End Sub

        ''' <summary>
        ''' Equivalent to New Statistic(): Value holds FITLIB_NO_VALUE and Flags is DoesNotExist.
        ''' </summary>
        Public Shared Function Invalid() As Statistic
            Return New Statistic(Double.NaN)
        End Function

        ''' <summary>
        ''' Converts the stored native form back to .NET doubles, e.g. a Value of 1.0E+300 reads as
        ''' Double.PositiveInfinity; Value itself still holds the raw sentinel.
        ''' </summary>
        Public ReadOnly Property StdValue As Double
            Get
                Return FitLib.TranslateFromFitLibDouble(Value)
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' All named members are negative and travel as Shorts in DistGetAltParam and DistSetAltParam;
    ''' PDFGetArgIndex also returns its index converted to this type.
    ''' </summary>
    Public Enum AlternateParameterType As Integer
        Unrecognized = -4        'Cannot get from String values
        Location = -3
        Percentile = -2
        Unused = -1
    End Enum

    ''' <summary>
    ''' Besides driving the native alt-parameter calls, the mode decides the name suffix in
    ''' PDFGetName and makes PDFDateShiftRequired return False whenever it is not NotUsed.
    ''' </summary>
    Public Enum AlternateParameterMode As Integer
        NotUsed = 0
        CumAscPercentiles = 1
        CumDesPercentiles = 2
    End Enum

    ''' <summary>
    ''' Every fixed limit is either within the domain or just outside the domain.
    ''' The limits themselves could be infinity.
    ''' </summary>
    Public Structure DomainLimit
        ''' <summary>
        ''' NaN means no limit exists and an infinity means the side is unbounded; PDFGetArgDomain
        ''' fills this after converting native sentinels, so both encodings can appear.
        ''' </summary>
        Public ReadOnly Property Value As Double
        Public ReadOnly Property Inclusive As Boolean

        ''' <summary>
        ''' NaN as the value makes Exists return False; the Inclusive flag carries no meaning in
        ''' that case.
        ''' </summary>
        Public Shared Function NonExisting() As DomainLimit
            Return New DomainLimit(Double.NaN, False)
        End Function

        ''' <summary>
        ''' Infinite limits are created as exclusive, since no finite value can equal them.
        ''' </summary>
        Public Shared Function NegativeInfinity() As DomainLimit
            Return New DomainLimit(Double.NegativeInfinity, False)
        End Function

        Public Shared Function PositiveInfinity() As DomainLimit
            Return New DomainLimit(Double.PositiveInfinity, False)
        End Function

        Public Sub New(p_Value As Double, p_Inclusive As Boolean)
            _Value = p_Value
            _Inclusive = p_Inclusive
        End Sub

        ''' <summary>
        ''' NaN is never equal to itself, which is why Double.IsNaN is used rather than comparing
        ''' against Double.NaN.
        ''' </summary>
        Public ReadOnly Property Exists As Boolean
            Get
                Return Not Double.IsNaN(Value)
            End Get
        End Property

        ''' <summary>
        ''' True for either infinity; a NaN limit is neither existing nor unbounded.
        ''' </summary>
        Public ReadOnly Property Unbounded As Boolean
            Get
                Return Double.IsInfinity(Value)
            End Get
        End Property

        ''' <summary>
        ''' Uses the current culture's number format, e.g. 2.5 inclusive prints as "2.5 (Inclusive)"
        ''' under an invariant-style culture; a NaN limit prints "&lt;None&gt;".
        ''' </summary>
        Public Overrides Function ToString() As String
            If Exists Then
                Return Value.ToString & If(Inclusive, " (Inclusive)", " (Exclusive)")
            Else
                Return "<None>"
            End If
        End Function
    End Structure


#Region "      Early Bound Function Declares"
    ''' <summary>
    ''' Set only after the native initialization succeeds and cleared by FreeLibrary; the wrappers
    ''' themselves never check it.
    ''' </summary>
    Private Shared s_Initialized As Boolean
    ''' <summary>
    ''' Read by HandleException to pick the language of error text; when it is Nothing, English is
    ''' used.
    ''' </summary>
    Private Shared s_Context As ProductContext
    ''' <summary>
    ''' ANSI entry point, so the DLL path is marshalled as an ANSI string.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr

    ''' <summary>
    ''' Each native entry point is declared once against the 32-bit DLL and once against the 64-bit
    ''' DLL with the same alias; P/Invoke binds a Declare on its first call, so only the DLL
    ''' matching the process bitness is ever loaded, provided callers go through the wrappers below.
    ''' </summary>
    Private Declare Function DistCheckArgs86 Lib "FitLib8_x86.dll" Alias "DistCheckArgs" (ByVal DistPtr As IntPtr, ByVal checkValue As Double) As Short
    Private Declare Function DistCheckArgs64 Lib "FitLib8_x64.dll" Alias "DistCheckArgs" (ByVal DistPtr As IntPtr, ByVal checkValue As Double) As Short

    Private Declare Function DistCheckArgsDirect86 Lib "FitLib8_x86.dll" Alias "DistCheckArgsDirect" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistCheckArgsDirect64 Lib "FitLib8_x64.dll" Alias "DistCheckArgsDirect" (ByVal DistPtr As IntPtr) As Short

    Private Declare Function DistCopy86 Lib "FitLib8_x86.dll" Alias "DistCopy" (ByVal destDistPtr As IntPtr, ByVal sourceDistPtr As IntPtr) As Short
    Private Declare Function DistCopy64 Lib "FitLib8_x64.dll" Alias "DistCopy" (ByVal destDistPtr As IntPtr, ByVal sourceDistPtr As IntPtr) As Short

    Private Declare Function DistFree86 Lib "FitLib8_x86.dll" Alias "DistFree" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistFree64 Lib "FitLib8_x64.dll" Alias "DistFree" (ByVal DistPtr As IntPtr) As Short

    Private Declare Function DistGetAltParam86 Lib "FitLib8_x86.dll" Alias "DistGetAltParam" (ByVal distHandle As IntPtr, ByVal paramIndex As Short, ByRef ParamType As Short, ByRef ParamValue As Double, ByRef ParamPerc As Double) As Short
    Private Declare Function DistGetAltParam64 Lib "FitLib8_x64.dll" Alias "DistGetAltParam" (ByVal distHandle As IntPtr, ByVal paramIndex As Short, ByRef ParamType As Short, ByRef ParamValue As Double, ByRef ParamPerc As Double) As Short

    Private Declare Function DistGetAltParamsMode86 Lib "FitLib8_x86.dll" Alias "DistGetAltParamsMode" (ByVal distHandle As IntPtr, ByRef Mode As Short) As Short
    Private Declare Function DistGetAltParamsMode64 Lib "FitLib8_x64.dll" Alias "DistGetAltParamsMode" (ByVal distHandle As IntPtr, ByRef Mode As Short) As Short

    Private Declare Function DistGetArg86 Lib "FitLib8_x86.dll" Alias "DistGetArg" (ByVal DistPtr As IntPtr, ByVal argIndex As Short) As Double
    Private Declare Function DistGetArg64 Lib "FitLib8_x64.dll" Alias "DistGetArg" (ByVal DistPtr As IntPtr, ByVal argIndex As Short) As Double

    Private Declare Function DistGetID86 Lib "FitLib8_x86.dll" Alias "DistGetID" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistGetID64 Lib "FitLib8_x64.dll" Alias "DistGetID" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistGetRoundingScale86 Lib "FitLib8_x86.dll" Alias "DistGetRoundingScale" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetRoundingScale64 Lib "FitLib8_x64.dll" Alias "DistGetRoundingScale" (ByVal DistPtr As IntPtr) As Double

    Private Declare Function DistGetShiftFactor86 Lib "FitLib8_x86.dll" Alias "DistGetShiftFactor" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetShiftFactor64 Lib "FitLib8_x64.dll" Alias "DistGetShiftFactor" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetSplicePoint86 Lib "FitLib8_x86.dll" Alias "DistGetSplicePoint" (ByVal DistPtr As IntPtr) As Double
    Private Declare Function DistGetSplicePoint64 Lib "FitLib8_x64.dll" Alias "DistGetSplicePoint" (ByVal DistPtr As IntPtr) As Double

    ''' <summary>
    ''' The plain form returns raw doubles; the DistGetSummaryStats wrapper applies no sentinel
    ''' translation, so infinities and missing values arrive as the large sentinel numbers.
    ''' </summary>
    Private Declare Function DistGetSummaryStats86 Lib "FitLib8_x86.dll" Alias "DistGetSummaryStats" (ByVal DistPtr As IntPtr,
                                                                                            ByRef Mean As Double,
                                                                                            ByRef Variance As Double,
                                                                                            ByRef Skewness As Double,
                                                                                            ByRef Kurtosis As Double,
                                                                                            ByRef mode As Double,
                                                                                            ByRef Minimum As Double,
                                                                                            ByRef Maximum As Double) As Short
    Private Declare Function DistGetSummaryStats64 Lib "FitLib8_x64.dll" Alias "DistGetSummaryStats" (ByVal DistPtr As IntPtr,
                                                                                            ByRef Mean As Double,
                                                                                            ByRef Variance As Double,
                                                                                            ByRef Skewness As Double,
                                                                                            ByRef Kurtosis As Double,
                                                                                            ByRef mode As Double,
                                                                                            ByRef Minimum As Double,
                                                                                            ByRef Maximum As Double) As Short

    ''' <summary>
    ''' The Ex form fills Statistic structures directly, giving a flag per statistic; the 12-byte
    ''' Statistic layout must match what the native side writes.
    ''' </summary>
    Private Declare Function DistGetSummaryStatsEx86 Lib "FitLib8_x86.dll" Alias "DistGetSummaryStatsEx" (ByVal DistPtr As IntPtr,
                                                                                            ByRef Mean As Statistic,
                                                                                            ByRef Variance As Statistic,
                                                                                            ByRef Skewness As Statistic,
                                                                                            ByRef Kurtosis As Statistic,
                                                                                            ByRef mode As Statistic,
                                                                                            ByRef Minimum As Statistic,
                                                                                            ByRef Maximum As Statistic) As Short
    Private Declare Function DistGetSummaryStatsEx64 Lib "FitLib8_x64.dll" Alias "DistGetSummaryStatsEx" (ByVal DistPtr As IntPtr,
                                                                                            ByRef Mean As Statistic,
                                                                                            ByRef Variance As Statistic,
                                                                                            ByRef Skewness As Statistic,
                                                                                            ByRef Kurtosis As Statistic,
                                                                                            ByRef mode As Statistic,
                                                                                            ByRef Minimum As Statistic,
                                                                                            ByRef Maximum As Statistic) As Short

    Private Declare Function DistIsDiscrete86 Lib "FitLib8_x86.dll" Alias "DistIsDiscrete" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistIsDiscrete64 Lib "FitLib8_x64.dll" Alias "DistIsDiscrete" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistIsMixedDiscreteContinuous86 Lib "FitLib8_x86.dll" Alias "DistIsMixedDiscreteContinuous" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistIsMixedDiscreteContinuous64 Lib "FitLib8_x64.dll" Alias "DistIsMixedDiscreteContinuous" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistNew86 Lib "FitLib8_x86.dll" Alias "DistNew" (ByRef DistPtr As IntPtr) As Short
    Private Declare Function DistNew64 Lib "FitLib8_x64.dll" Alias "DistNew" (ByRef DistPtr As IntPtr) As Short

    ''' <summary>
    ''' Declare statements without Unicode or Auto default to ANSI string marshalling in VB, so
    ''' FuncString goes across as an ANSI string.
    ''' </summary>
    Private Declare Function DistSetRiskFunctionEx86 Lib "FitLib8_x86.dll" Alias "DistSetRiskFunctionEx" (ByVal DistPtr As IntPtr, ByVal FuncString As String, ByVal AllowXValues As Short) As Short
    Private Declare Function DistSetRiskFunctionEx64 Lib "FitLib8_x64.dll" Alias "DistSetRiskFunctionEx" (ByVal DistPtr As IntPtr, ByVal FuncString As String, ByVal AllowXValues As Short) As Short
    ''' <summary>
    ''' The alias ends in VB and takes the string ByRef, so the native side supplies the returned
    ''' text through the marshalled string rather than a caller-owned buffer.
    ''' </summary>
    Private Declare Function DistGetRiskFunction86 Lib "FitLib8_x86.dll" Alias "DistGetRiskFunctionVB" (ByVal DistPtr As IntPtr, ByRef FuncString As String) As Short
    Private Declare Function DistGetRiskFunction64 Lib "FitLib8_x64.dll" Alias "DistGetRiskFunctionVB" (ByVal DistPtr As IntPtr, ByRef FuncString As String) As Short

    Private Declare Function DistDefault86 Lib "FitLib8_x86.dll" Alias "DistDefault" (ByVal DistPtr As IntPtr, ByVal DistID As Integer) As Short
    Private Declare Function DistDefault64 Lib "FitLib8_x64.dll" Alias "DistDefault" (ByVal DistPtr As IntPtr, ByVal DistID As Integer) As Short

    Private Declare Function DistResolveAltParams86 Lib "FitLib8_x86.dll" Alias "DistResolveAltParams" (ByVal DistPtr As IntPtr) As Short
    Private Declare Function DistResolveAltParams64 Lib "FitLib8_x64.dll" Alias "DistResolveAltParams" (ByVal DistPtr As IntPtr) As Short

    Private Declare Function DistSetAltParam86 Lib "FitLib8_x86.dll" Alias "DistSetAltParam" (ByVal DistPtr As IntPtr, ByVal paramIndex As Short, ByVal ParamType As Short, ByVal ParamValue As Double, ByVal ParamPerc As Double) As Short
    Private Declare Function DistSetAltParam64 Lib "FitLib8_x64.dll" Alias "DistSetAltParam" (ByVal DistPtr As IntPtr, ByVal paramIndex As Short, ByVal ParamType As Short, ByVal ParamValue As Double, ByVal ParamPerc As Double) As Short

    Private Declare Function DistSetAltParamsMode86 Lib "FitLib8_x86.dll" Alias "DistSetAltParamsMode" (ByVal DistPtr As IntPtr, ByVal Mode As Short) As Short
    Private Declare Function DistSetAltParamsMode64 Lib "FitLib8_x64.dll" Alias "DistSetAltParamsMode" (ByVal DistPtr As IntPtr, ByVal Mode As Short) As Short

    Private Declare Function DistSetArg86 Lib "FitLib8_x86.dll" Alias "DistSetArg" (ByVal DistPtr As IntPtr, ByVal ArgIndex As Short, ByVal ArgValue As Double) As Short
    Private Declare Function DistSetArg64 Lib "FitLib8_x64.dll" Alias "DistSetArg" (ByVal DistPtr As IntPtr, ByVal ArgIndex As Short, ByVal ArgValue As Double) As Short

    Private Declare Function DistSetShiftFactor86 Lib "FitLib8_x86.dll" Alias "DistSetShiftFactor" (ByVal DistPtr As IntPtr, ByVal p_ShiftFactor As Double) As Short
    Private Declare Function DistSetShiftFactor64 Lib "FitLib8_x64.dll" Alias "DistSetShiftFactor" (ByVal DistPtr As IntPtr, ByVal p_ShiftFactor As Double) As Short

    ''' <summary>
    ''' TheValues is passed as a pointer to the array data; TableSize travels separately and nothing
    ''' here ties it to the array's length.
    ''' </summary>
    Private Declare Function DistSetTable86 Lib "FitLib8_x86.dll" Alias "DistSetTable" (ByVal DistPtr As IntPtr, ByVal XOrPTable As Short, ByVal TableSize As Short, ByVal TheValues() As Double) As Short
    Private Declare Function DistSetTable64 Lib "FitLib8_x64.dll" Alias "DistSetTable" (ByVal DistPtr As IntPtr, ByVal XOrPTable As Short, ByVal TableSize As Short, ByVal TheValues() As Double) As Short

    Private Declare Function DistPToX86 Lib "FitLib8_x86.dll" Alias "DistPToX" (ByVal DistPtr As IntPtr, ByVal p As Double) As Double
    Private Declare Function DistPToX64 Lib "FitLib8_x64.dll" Alias "DistPToX" (ByVal DistPtr As IntPtr, ByVal p As Double) As Double
    Private Declare Function DistXToY86 Lib "FitLib8_x86.dll" Alias "DistXToY" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double
    Private Declare Function DistXToY64 Lib "FitLib8_x64.dll" Alias "DistXToY" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double
    Private Declare Function DistXToP86 Lib "FitLib8_x86.dll" Alias "DistXToP" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double
    Private Declare Function DistXToP64 Lib "FitLib8_x64.dll" Alias "DistXToP" (ByVal DistPtr As IntPtr, ByVal X As Double) As Double

    Private Declare Function FitBootstrap86 Lib "FitLib8_x86.dll" Alias "FitBootstrap" (ByVal originalInputHandle As IntPtr,
                                                         ByVal originalFitResultsHandle As IntPtr,
                                                         ByVal randomSeed As Integer,
                                                         ByVal includeGOFAnalysis As Short,
                                                          ByRef bootstrapFitResultHandle As IntPtr) As Short
    Private Declare Function FitBootstrap64 Lib "FitLib8_x64.dll" Alias "FitBootstrap" (ByVal originalInputHandle As IntPtr,
                                                         ByVal originalFitResultsHandle As IntPtr,
                                                         ByVal randomSeed As Integer,
                                                         ByVal includeGOFAnalysis As Short,
                                                          ByRef bootstrapFitResultHandle As IntPtr) As Short

    Private Declare Function FitDistAllowed286 Lib "FitLib8_x86.dll" Alias "FitDistAllowed2" (ByVal distID As Short,
                                                    ByVal isDiscrete As Short,
                                                    ByVal LowerBoundType As Short,
                                                    ByVal UpperBoundType As Short,
                                                    ByVal UsesDateFormat As Short) As Short
    Private Declare Function FitDistAllowed264 Lib "FitLib8_x64.dll" Alias "FitDistAllowed2" (ByVal distID As Short,
                                                    ByVal isDiscrete As Short,
                                                    ByVal LowerBoundType As Short,
                                                    ByVal UpperBoundType As Short,
                                                    ByVal UsesDateFormat As Short) As Short
    Private Declare Function FitDistribution86 Lib "FitLib8_x86.dll" Alias "FitDistribution" (ByVal inputPtr As IntPtr,
                                                   ByVal distHandle As IntPtr,
                                                   ByRef fResultPtr As IntPtr,
                                                   ByVal p_SuppressQuestionableFits As Short) As Short
    Private Declare Function FitDistribution64 Lib "FitLib8_x64.dll" Alias "FitDistribution" (ByVal inputPtr As IntPtr,
                                                   ByVal distHandle As IntPtr,
                                                   ByRef fResultPtr As IntPtr,
                                                   ByVal p_SuppressQuestionableFits As Short) As Short
    ''' <summary>
    ''' The fixed-parameter array is marshalled as a pointer to doubles with no element count, so
    ''' the native side decides how many entries it reads.
    ''' </summary>
    Private Declare Function FitDistribution286 Lib "FitLib8_x86.dll" Alias "FitDistribution2" (ByVal inputPtr As IntPtr,
                                                     ByVal DistType As Short,
                                                    <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal fixedParamArray() As Double,
                                                    ByRef fResultPtr As IntPtr,
                                                     ByVal p_SuppressQuestionableFits As Short) As Short
    Private Declare Function FitDistribution264 Lib "FitLib8_x64.dll" Alias "FitDistribution2" (ByVal inputPtr As IntPtr,
                                                     ByVal DistType As Short,
                                                    <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal fixedParamArray() As Double,
                                                    ByRef fResultPtr As IntPtr,
                                                     ByVal p_SuppressQuestionableFits As Short) As Short

    Private Declare Function FitLibExceptionText86 Lib "FitLib8_x86.dll" Alias "FitLibExceptionText" (ByVal p_ExceptionCacheIndex As Integer,
                                                         ByVal p_LanguageID As Integer,
                                                         ByRef p_ExceptionText As String) As Integer
    Private Declare Function FitLibExceptionText64 Lib "FitLib8_x64.dll" Alias "FitLibExceptionText" (ByVal p_ExceptionCacheIndex As Integer,
                                                         ByVal p_LanguageID As Integer,
                                                         ByRef p_ExceptionText As String) As Integer

    Private Declare Function FitLibFreeLibrary86 Lib "FitLib8_x86.dll" Alias "FitLibFreeLibrary" () As Integer
    Private Declare Function FitLibFreeLibrary64 Lib "FitLib8_x64.dll" Alias "FitLibFreeLibrary" () As Integer
    Private Declare Function FitLibInitializeLibrary86 Lib "FitLib8_x86.dll" Alias "FitLibInitializeLibrary" () As Integer
    Private Declare Function FitLibInitializeLibrary64 Lib "FitLib8_x64.dll" Alias "FitLibInitializeLibrary" () As Integer

    ''' <summary>
    ''' The data array is marshalled as a pointer to doubles; NumPoints tells the native side how
    ''' many to read and is not checked against data.Length here.
    ''' </summary>
    Private Declare Function InputDefine86 Lib "FitLib8_x86.dll" Alias "InputDefine" (ByVal TypeOfData As Short,
                                               ByVal IsDiscete As Short,
                                               ByVal Normalize As Short,
                                               ByVal NumPoints As Integer,
                                               <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal data() As Double,
                                               ByRef iInfo As IntPtr) As Short
    Private Declare Function InputDefine64 Lib "FitLib8_x64.dll" Alias "InputDefine" (ByVal TypeOfData As Short,
                                               ByVal IsDiscete As Short,
                                               ByVal Normalize As Short,
                                               ByVal NumPoints As Integer,
                                               <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal data() As Double,
                                               ByRef iInfo As IntPtr) As Short

    Private Declare Function InputDefineEqualProbableChiSqBins86 Lib "FitLib8_x86.dll" Alias "InputDefineEqualProbableChiSqBins" (ByVal fInputPtr As IntPtr, ByVal NumBins As Short) As Short
    Private Declare Function InputDefineEqualProbableChiSqBins64 Lib "FitLib8_x64.dll" Alias "InputDefineEqualProbableChiSqBins" (ByVal fInputPtr As IntPtr, ByVal NumBins As Short) As Short

    Private Declare Function InputDefineEqualIntervalChiSqBins86 Lib "FitLib8_x86.dll" Alias "InputDefineEqualIntervalChiSqBins" (ByVal fInputPtr As IntPtr, ByVal NumBins As Short, ByVal AutoMinMax As Short,
                                                  ByVal Min As Double, ByVal Max As Double, ByVal FirstBinIsOpen As Short, ByVal LastBinIsOpen As Short) As Short
    Private Declare Function InputDefineEqualIntervalChiSqBins64 Lib "FitLib8_x64.dll" Alias "InputDefineEqualIntervalChiSqBins" (ByVal fInputPtr As IntPtr, ByVal NumBins As Short, ByVal AutoMinMax As Short,
                                                  ByVal Min As Double, ByVal Max As Double, ByVal FirstBinIsOpen As Short, ByVal LastBinIsOpen As Short) As Short

    Private Declare Function InputDefineCustomChiSqBins86 Lib "FitLib8_x86.dll" Alias "InputDefineCustomChiSqBins" (ByVal fInputPtr As IntPtr, ByVal NumBins As Short, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal CustomBinArray() As Double) As Short
    Private Declare Function InputDefineCustomChiSqBins64 Lib "FitLib8_x64.dll" Alias "InputDefineCustomChiSqBins" (ByVal fInputPtr As IntPtr, ByVal NumBins As Short, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal CustomBinArray() As Double) As Short

    Private Declare Function InputFilterApply86 Lib "FitLib8_x86.dll" Alias "InputFilterApply" (ByVal fInputPtr As IntPtr, ByVal AbsoluteOrRelative As Short, ByVal FixedMinX As Double, ByVal FixedMaxX As Double, ByVal NumStdDevs As Double) As Short
    Private Declare Function InputFilterApply64 Lib "FitLib8_x64.dll" Alias "InputFilterApply" (ByVal fInputPtr As IntPtr, ByVal AbsoluteOrRelative As Short, ByVal FixedMinX As Double, ByVal FixedMaxX As Double, ByVal NumStdDevs As Double) As Short

    Private Declare Function InputFree86 Lib "FitLib8_x86.dll" Alias "InputFree" (ByVal fInputPtr As IntPtr) As Short
    Private Declare Function InputFree64 Lib "FitLib8_x64.dll" Alias "InputFree" (ByVal fInputPtr As IntPtr) As Short

    Private Declare Function InputGetDataType86 Lib "FitLib8_x86.dll" Alias "InputGetDataType" (fInputPtr As IntPtr) As Short
    Private Declare Function InputGetDataType64 Lib "FitLib8_x64.dll" Alias "InputGetDataType" (fInputPtr As IntPtr) As Short

    Private Declare Function InputGetNumDataPoints86 Lib "FitLib8_x86.dll" Alias "InputGetNumDataPoints" (fInputPtr As IntPtr, Unfiltered As Short) As Integer
    Private Declare Function InputGetNumDataPoints64 Lib "FitLib8_x64.dll" Alias "InputGetNumDataPoints" (fInputPtr As IntPtr, Unfiltered As Short) As Integer

    Private Declare Function InputGetPPData86 Lib "FitLib8_x86.dll" Alias "InputGetPPData" (ByVal fInputPtr As IntPtr, ByVal distPtr As IntPtr, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal data() As Double) As Integer
    Private Declare Function InputGetPPData64 Lib "FitLib8_x64.dll" Alias "InputGetPPData" (ByVal fInputPtr As IntPtr, ByVal distPtr As IntPtr, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal data() As Double) As Integer

    Private Declare Function InputGetQQData86 Lib "FitLib8_x86.dll" Alias "InputGetQQData" (ByVal fInputPtr As IntPtr, ByVal distPtr As IntPtr, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal data() As Double) As Integer
    Private Declare Function InputGetQQData64 Lib "FitLib8_x64.dll" Alias "InputGetQQData" (ByVal fInputPtr As IntPtr, ByVal distPtr As IntPtr, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.R8)> ByVal data() As Double) As Integer

    ''' <summary>
    ''' The statistic collection is passed ByRef, so the native side writes all twelve slots of the
    ''' managed structure in place.
    ''' </summary>
    Private Declare Function InputGetStats86 Lib "FitLib8_x86.dll" Alias "InputGetStats" (fInputPtr As IntPtr, ByRef theStats As StatisticCollection) As Short
    Private Declare Function InputGetStats64 Lib "FitLib8_x64.dll" Alias "InputGetStats" (fInputPtr As IntPtr, ByRef theStats As StatisticCollection) As Short

    Private Declare Function InputGetSummaryStats86 Lib "FitLib8_x86.dll" Alias "InputGetSummaryStats" (ByVal fInputPtr As IntPtr,
                                                 ByRef Mean As Double,
                                                 ByRef Variance As Double,
                                                 ByRef Skewness As Double,
                                                 ByRef Kurtosis As Double,
                                                 ByRef Mode As Double,
                                                 ByRef Min As Double,
                                                 ByRef Max As Double) As Short
    Private Declare Function InputGetSummaryStats64 Lib "FitLib8_x64.dll" Alias "InputGetSummaryStats" (ByVal fInputPtr As IntPtr,
                                                 ByRef Mean As Double,
                                                 ByRef Variance As Double,
                                                 ByRef Skewness As Double,
                                                 ByRef Kurtosis As Double,
                                                 ByRef Mode As Double,
                                                 ByRef Min As Double,
                                                 ByRef Max As Double) As Short

    Private Declare Function InputIsDiscrete86 Lib "FitLib8_x86.dll" Alias "InputIsDiscrete" (fInputPtr As IntPtr) As Short
    Private Declare Function InputIsDiscrete64 Lib "FitLib8_x64.dll" Alias "InputIsDiscrete" (fInputPtr As IntPtr) As Short

    Private Declare Function InputProbabilityPlotMaximumDataArraySize86 Lib "FitLib8_x86.dll" Alias "InputProbabilityPlotMaximumDataArraySize" (ByVal fInputPtr As IntPtr) As Integer
    Private Declare Function InputProbabilityPlotMaximumDataArraySize64 Lib "FitLib8_x64.dll" Alias "InputProbabilityPlotMaximumDataArraySize" (ByVal fInputPtr As IntPtr) As Integer

    Private Declare Function InputPtoX86 Lib "FitLib8_x86.dll" Alias "InputPtoX" (ByVal fInputPtr As IntPtr, ByVal p As Double) As Double
    Private Declare Function InputPtoX64 Lib "FitLib8_x64.dll" Alias "InputPtoX" (ByVal fInputPtr As IntPtr, ByVal p As Double) As Double
    Private Declare Function InputReadFromFile86 Lib "FitLib8_x86.dll" Alias "InputReadFromFile" (ByVal fileName As String, ByRef fitInputPtr As IntPtr) As Short
    Private Declare Function InputReadFromFile64 Lib "FitLib8_x64.dll" Alias "InputReadFromFile" (ByVal fileName As String, ByRef fitInputPtr As IntPtr) As Short
    Private Declare Function InputSetBounds86 Lib "FitLib8_x86.dll" Alias "InputSetBounds" (ByVal fInputPtr As IntPtr, ByVal LowerBoundType As Short, ByVal LowerBound As Double, ByVal UpperBoundType As Short, ByVal UpperBound As Double) As Short
    Private Declare Function InputSetBounds64 Lib "FitLib8_x64.dll" Alias "InputSetBounds" (ByVal fInputPtr As IntPtr, ByVal LowerBoundType As Short, ByVal LowerBound As Double, ByVal UpperBoundType As Short, ByVal UpperBound As Double) As Short

    Private Declare Function InputXtoP86 Lib "FitLib8_x86.dll" Alias "InputXtoP" (ByVal fInputPtr As IntPtr, ByVal X As Double, ByVal InterpolateBetweenContinuousSamplePoints As Short) As Double
    Private Declare Function InputXtoP64 Lib "FitLib8_x64.dll" Alias "InputXtoP" (ByVal fInputPtr As IntPtr, ByVal X As Double, ByVal InterpolateBetweenContinuousSamplePoints As Short) As Double
    Private Declare Function InputXtoY86 Lib "FitLib8_x86.dll" Alias "InputXtoY" (ByVal fInputPtr As IntPtr, ByVal X As Double) As Double
    Private Declare Function InputXtoY64 Lib "FitLib8_x64.dll" Alias "InputXtoY" (ByVal fInputPtr As IntPtr, ByVal X As Double) As Double

    Private Declare Function PDFAltParamsAllowed86 Lib "FitLib8_x86.dll" Alias "PDFAltParamsAllowed" (ByVal distID As Short) As Short
    Private Declare Function PDFAltParamsAllowed64 Lib "FitLib8_x64.dll" Alias "PDFAltParamsAllowed" (ByVal distID As Short) As Short
    Private Declare Function PDFAltParamsUseAdditionalLocationParameter86 Lib "FitLib8_x86.dll" Alias "PDFAltParamsUseAdditionalLocationParameter" (ByVal distID As Short) As Short
    Private Declare Function PDFAltParamsUseAdditionalLocationParameter64 Lib "FitLib8_x64.dll" Alias "PDFAltParamsUseAdditionalLocationParameter" (ByVal distID As Short) As Short

    Private Declare Function PDFDistIsDiscrete86 Lib "FitLib8_x86.dll" Alias "PDFDistIsDiscrete" (ByVal distID As Short) As Short
    Private Declare Function PDFDistIsDiscrete64 Lib "FitLib8_x64.dll" Alias "PDFDistIsDiscrete" (ByVal distID As Short) As Short

    Private Declare Function PDFFindArgumentOfType86 Lib "FitLib8_x86.dll" Alias "PDFFindArgumentOfType" (ByVal distID As Short, ByVal argType As Short) As Short
    Private Declare Function PDFFindArgumentOfType64 Lib "FitLib8_x64.dll" Alias "PDFFindArgumentOfType" (ByVal distID As Short, ByVal argType As Short) As Short

    Private Declare Function PDFFitIsRecommended64 Lib "FitLib8_x64.dll" Alias "PDFFitIsRecommended" (ByVal distID As Short) As Short
    Private Declare Function PDFFitIsRecommended86 Lib "FitLib8_x86.dll" Alias "PDFFitIsRecommended" (ByVal distID As Short) As Short

    Private Declare Function PDFGetArgCount86 Lib "FitLib8_x86.dll" Alias "PDFGetArgCount" (ByVal distID As Short) As Short
    Private Declare Function PDFGetArgCount64 Lib "FitLib8_x64.dll" Alias "PDFGetArgCount" (ByVal distID As Short) As Short

    Private Declare Function PDFGetArgDateUsage86 Lib "FitLib8_x86.dll" Alias "PDFGetArgDateUsage" (ByVal distID As Short, ByVal argIndex As Short) As Short
    Private Declare Function PDFGetArgDateUsage64 Lib "FitLib8_x64.dll" Alias "PDFGetArgDateUsage" (ByVal distID As Short, ByVal argIndex As Short) As Short

    Private Declare Function PDFGetArgDomain86 Lib "FitLib8_x86.dll" Alias "PDFGetArgDomain" (ByVal distID As Short, ByVal argIndex As Short, ByRef Min As Double, ByRef MinInclusive As Short, ByRef Max As Double, ByRef MaxInclusive As Short) As Short
    Private Declare Function PDFGetArgDomain64 Lib "FitLib8_x64.dll" Alias "PDFGetArgDomain" (ByVal distID As Short, ByVal argIndex As Short, ByRef Min As Double, ByRef MinInclusive As Short, ByRef Max As Double, ByRef MaxInclusive As Short) As Short

    Private Declare Function PDFGetArgIsInteger86 Lib "FitLib8_x86.dll" Alias "PDFGetArgIsInteger" (ByVal distID As Short, ByVal argIndex As Short) As Short
    Private Declare Function PDFGetArgIsInteger64 Lib "FitLib8_x64.dll" Alias "PDFGetArgIsInteger" (ByVal distID As Short, ByVal argIndex As Short) As Short

    ''' <summary>
    ''' Declared Unicode with a BStr out parameter, unlike the ANSI name functions, so localized
    ''' argument names keep non-ANSI characters.
    ''' </summary>
    Private Declare Unicode Function PDFGetArgNameLocalW86 Lib "FitLib8_x86.dll" Alias "PDFGetArgNameLocalW" (ByVal DistType As Short, ByVal argIndex As Short, ByVal SymbolFormat As Short, ByVal langID As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef displayText As String) As Short
    Private Declare Unicode Function PDFGetArgNameLocalW64 Lib "FitLib8_x64.dll" Alias "PDFGetArgNameLocalW" (ByVal DistType As Short, ByVal argIndex As Short, ByVal SymbolFormat As Short, ByVal langID As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef displayText As String) As Short

    Private Declare Function PDFGetArgIndex86 Lib "FitLib8_x86.dll" Alias "PDFGetArgIndex" (ByVal DistType As Short, ByVal argName As String, ByRef argIndex As Short) As Short
    Private Declare Function PDFGetArgIndex64 Lib "FitLib8_x64.dll" Alias "PDFGetArgIndex" (ByVal DistType As Short, ByVal argName As String, ByRef argIndex As Short) As Short

    Private Declare Function PDFGetArgRoundingMode86 Lib "FitLib8_x86.dll" Alias "PDFGetArgRoundingMode" (ByVal distType As Short, ByVal argIndex As Short) As Short
    Private Declare Function PDFGetArgRoundingMode64 Lib "FitLib8_x64.dll" Alias "PDFGetArgRoundingMode" (ByVal distType As Short, ByVal argIndex As Short) As Short

    Private Declare Function PDFGetArgType86 Lib "FitLib8_x86.dll" Alias "PDFGetArgType" (ByVal DistType As Short, ByVal argIndex As Short) As Short
    Private Declare Function PDFGetArgType64 Lib "FitLib8_x64.dll" Alias "PDFGetArgType" (ByVal DistType As Short, ByVal argIndex As Short) As Short

    Private Declare Function PDFGetDomainBoundTypes86 Lib "FitLib8_x86.dll" Alias "PDFGetDomainBoundTypes" (ByVal DistType As Short, ByRef MinimumIsBounded As Short, ByRef MaximumIsBounded As Short) As Short
    Private Declare Function PDFGetDomainBoundTypes64 Lib "FitLib8_x64.dll" Alias "PDFGetDomainBoundTypes" (ByVal DistType As Short, ByRef MinimumIsBounded As Short, ByRef MaximumIsBounded As Short) As Short

    Private Declare Function PDFGetID86 Lib "FitLib8_x86.dll" Alias "PDFGetID" (ByVal DistName As String) As Short
    Private Declare Function PDFGetID64 Lib "FitLib8_x64.dll" Alias "PDFGetID" (ByVal DistName As String) As Short

    Private Declare Function PDFGetIDAndParameterization86 Lib "FitLib8_x86.dll" Alias "PDFGetIDAndParameterization" (ByVal DistName As String, ByRef altParamMode As Short) As Short
    Private Declare Function PDFGetIDAndParameterization64 Lib "FitLib8_x64.dll" Alias "PDFGetIDAndParameterization" (ByVal DistName As String, ByRef altParamMode As Short) As Short

    Private Declare Function PDFGetName86 Lib "FitLib8_x86.dll" Alias "PDFGetNameVB" (ByVal distID As Short, ByRef DistName As String) As Short
    Private Declare Function PDFGetName64 Lib "FitLib8_x64.dll" Alias "PDFGetNameVB" (ByVal distID As Short, ByRef DistName As String) As Short

    Private Declare Function PDFShiftFactorCanBeFit86 Lib "FitLib8_x86.dll" Alias "PDFShiftFactorCanBeFit" (ByVal DistType As Short) As Short
    Private Declare Function PDFShiftFactorCanBeFit64 Lib "FitLib8_x64.dll" Alias "PDFShiftFactorCanBeFit" (ByVal DistType As Short) As Short

    Private Declare Function PDFUsesTable86 Lib "FitLib8_x86.dll" Alias "PDFUsesTable" (ByVal DistType As Short, ByVal XOrPTable As Short) As Short
    Private Declare Function PDFUsesTable64 Lib "FitLib8_x64.dll" Alias "PDFUsesTable" (ByVal DistType As Short, ByVal XOrPTable As Short) As Short

    Private Declare Function ResultFree86 Lib "FitLib8_x86.dll" Alias "ResultFree" (ByVal fResultPtr As IntPtr) As Short
    Private Declare Function ResultFree64 Lib "FitLib8_x64.dll" Alias "ResultFree" (ByVal fResultPtr As IntPtr) As Short

    Private Declare Function ResultGetChiSqBinInfo86 Lib "FitLib8_x86.dll" Alias "ResultGetChiSqBinInfo" (ByVal fResultPtr As IntPtr, ByVal BinIndex As Short, ByRef Min As Double, ByRef Max As Double, ByRef occupation As Double, ByRef theoreticalOccupation As Double) As Short
    Private Declare Function ResultGetChiSqBinInfo64 Lib "FitLib8_x64.dll" Alias "ResultGetChiSqBinInfo" (ByVal fResultPtr As IntPtr, ByVal BinIndex As Short, ByRef Min As Double, ByRef Max As Double, ByRef occupation As Double, ByRef theoreticalOccupation As Double) As Short

    Private Declare Function ResultGetChiSqNumBins86 Lib "FitLib8_x86.dll" Alias "ResultGetChiSqNumBins" (ByVal fResultPtr As IntPtr, ByRef NumBins As Short) As Short
    Private Declare Function ResultGetChiSqNumBins64 Lib "FitLib8_x64.dll" Alias "ResultGetChiSqNumBins" (ByVal fResultPtr As IntPtr, ByRef NumBins As Short) As Short

    Private Declare Function ResultGetEstimationMethod86 Lib "FitLib8_x86.dll" Alias "ResultGetEstimationMethod" (ByVal fResultPtr As IntPtr) As Short
    Private Declare Function ResultGetEstimationMethod64 Lib "FitLib8_x64.dll" Alias "ResultGetEstimationMethod" (ByVal fResultPtr As IntPtr) As Short

    Private Declare Function ResultGetFitMask86 Lib "FitLib8_x86.dll" Alias "ResultGetFitMask" (ByVal fResultHandle As IntPtr, ByRef fitMaskDistribution As IntPtr) As Short
    Private Declare Function ResultGetFitMask64 Lib "FitLib8_x64.dll" Alias "ResultGetFitMask" (ByVal fResultHandle As IntPtr, ByRef fitMaskDistribution As IntPtr) As Short
    Private Declare Function ResultGetNumEstimatedParameters86 Lib "FitLib8_x86.dll" Alias "ResultGetNumEstimatedParameters" (ByVal fResultPtr As IntPtr) As Short
    Private Declare Function ResultGetNumEstimatedParameters64 Lib "FitLib8_x64.dll" Alias "ResultGetNumEstimatedParameters" (ByVal fResultPtr As IntPtr) As Short

    Private Declare Function ResultGetStatistics86 Lib "FitLib8_x86.dll" Alias "ResultGetStatistics" (ByVal fResultHandle As IntPtr, ByRef theStats As StatisticCollection) As Short
    Private Declare Function ResultGetStatistics64 Lib "FitLib8_x64.dll" Alias "ResultGetStatistics" (ByVal fResultHandle As IntPtr, ByRef theStats As StatisticCollection) As Short

    Private Declare Function ResultGetTestValue86 Lib "FitLib8_x86.dll" Alias "ResultGetTestValue" (ByVal fResultPtr As IntPtr, ByVal whichStatistic As Short, ByRef TestValue As Double) As Short
    Private Declare Function ResultGetTestValue64 Lib "FitLib8_x64.dll" Alias "ResultGetTestValue" (ByVal fResultPtr As IntPtr, ByVal whichStatistic As Short, ByRef TestValue As Double) As Short

    Private Declare Function ResultIsValid86 Lib "FitLib8_x86.dll" Alias "ResultIsValid" (ByVal fResultPtr As IntPtr) As Short
    Private Declare Function ResultIsValid64 Lib "FitLib8_x64.dll" Alias "ResultIsValid" (ByVal fResultPtr As IntPtr) As Short

#End Region

    ''' <summary>
    ''' Must run before any other wrapper: it loads the DLL for the current bitness from the
    ''' product's system directory and calls the native initializer, throwing on any failure.
    ''' </summary>
    Public Shared Sub InitializeLibrary()
        Dim dll_Full_Path As String = ProductInfo.GalvatorSystemDirectory

        ' The file chosen here must match the Lib name of the Declare set the wrappers will call,
        ' which is also selected by Environment.Is64BitProcess.
        If System.Environment.Is64BitProcess Then
            dll_Full_Path = dll_Full_Path & "\" & DLL_NAME_x64
        Else
            dll_Full_Path = dll_Full_Path & "\" & DLL_NAME_x86
        End If

        ' Checking first gives a FileNotFoundException naming the full path instead of a less
        ' specific load failure.
        If Not IO.File.Exists(dll_Full_Path) Then
            Throw New System.IO.FileNotFoundException(dll_Full_Path)
        End If

        ' Loading the DLL by full path puts it in the process under its file name, so the Declare
        ' statements, which name only the file, can bind to this module rather than search the
        ' default paths; a zero handle means the load failed.
        If LoadLibrary(dll_Full_Path) = IntPtr.Zero Then Throw New System.DllNotFoundException(dll_Full_Path)

        ' A non-zero native result throws from HandleException, which leaves s_Initialized False.
        If Environment.Is64BitProcess Then
            HandleException(FitLibInitializeLibrary64())
        Else
            HandleException(FitLibInitializeLibrary86())
        End If
        s_Initialized = True
    End Sub

    ''' <summary>
    ''' Calls the native release entry and ignores its return code; the module handle from
    ''' LoadLibrary is not kept, so the DLL stays mapped in the process and InitializeLibrary can be
    ''' called again.
    ''' </summary>
    Public Shared Sub FreeLibrary()
        If Environment.Is64BitProcess Then
            FitLibFreeLibrary64()
        Else
            FitLibFreeLibrary86()
        End If

        s_Initialized = False
    End Sub

    Public Shared ReadOnly Property LibraryIsInitialized As Boolean
        Get
            Return s_Initialized
        End Get
    End Property

    ''' <summary>
    ''' Shared across the whole process; setting it changes the language of every later exception
    ''' message built by HandleException.
    ''' </summary>
    Public Shared Property Context() As ProductContext
        Get
            Return s_Context
        End Get
        Set(ByVal value As ProductContext)
            s_Context = value
        End Set
    End Property
#Region "      Distribution Functions"

    ''' <summary>
    ''' Unlike most argument-taking wrappers here, the check value is translated to native form
    ''' first, so infinities and NaN become sentinels; the native Short result is returned unchecked
    ''' for the caller to interpret.
    ''' </summary>
    Public Shared Function DistCheckArgs(ByVal DistPtr As IntPtr, ByVal checkValue As Double) As Short
        checkValue = TranslateToFitLibDouble(checkValue)

        If System.Environment.Is64BitProcess Then
            Return DistCheckArgs64(DistPtr, checkValue)
        Else
            Return DistCheckArgs86(DistPtr, checkValue)
        End If
    End Function

    ''' <summary>
    ''' Returns the native Short result without turning it into an exception.
    ''' </summary>
    Public Shared Function DistCheckArgsDirect(ByVal DistPtr As IntPtr) As Short
        If System.Environment.Is64BitProcess Then
            Return DistCheckArgsDirect64(DistPtr)
        Else
            Return DistCheckArgsDirect86(DistPtr)
        End If
    End Function


    ''' <summary>
    ''' Copies the native distribution behind the source handle into the one behind the destination
    ''' handle; both handles must already exist, and a non-zero code throws.
    ''' </summary>
    Public Shared Sub DistCopy(ByVal p_DestDistPtr As IntPtr, ByVal p_SourceDistPtr As IntPtr)
        Dim RC As Short
        If System.Environment.Is64BitProcess Then
            RC = DistCopy64(p_DestDistPtr, p_SourceDistPtr)
        Else
            RC = DistCopy86(p_DestDistPtr, p_SourceDistPtr)
        End If
        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' Releases a native distribution handle and returns the raw native code without throwing; the
    ''' handle must not be used afterwards.
    ''' </summary>
    Public Shared Function DistFree(ByVal DistPtr As IntPtr) As Short
        If System.Environment.Is64BitProcess Then
            Return DistFree64(DistPtr)
        Else
            Return DistFree86(DistPtr)
        End If
    End Function

    ''' <summary>
    ''' paramIndex is an Integer narrowed to the native Short; VB raises an OverflowException for
    ''' values outside the Short range unless integer checks are removed for the project.
    ''' </summary>
    Public Shared Sub DistGetAltParam(ByVal DistPtr As IntPtr, ByVal paramIndex As Integer, ByRef ParamType As AlternateParameterType, ByRef ParamValue As Double, ByRef ParamPerc As Double)
        Dim RC As Short
        Dim AltParamType As Short
        If System.Environment.Is64BitProcess Then
            RC = DistGetAltParam64(DistPtr, paramIndex, AltParamType, ParamValue, ParamPerc)
        Else
            RC = DistGetAltParam86(DistPtr, paramIndex, AltParamType, ParamValue, ParamPerc)
        End If
        If RC <> 0 Then HandleException(RC)
        ' The type is copied to the caller only after the error check, so on failure ParamType
        ' keeps its previous value, while ParamValue and ParamPerc are written directly by the
        ' native call and may have changed.
        ParamType = AltParamType
    End Sub

    ''' <summary>
    ''' The native mode Short is converted to AlternateParameterMode after a non-zero code has
    ''' thrown.
    ''' </summary>
    Public Shared Function DistGetAltParamsMode(ByVal DistPtr As IntPtr) As FitLib.AlternateParameterMode
        Dim RC As Short, AltParamsMode As Short
        If System.Environment.Is64BitProcess Then
            RC = DistGetAltParamsMode64(DistPtr, AltParamsMode)
        Else
            RC = DistGetAltParamsMode86(DistPtr, AltParamsMode)
        End If
        If RC <> 0 Then HandleException(RC)
        Return AltParamsMode
    End Function

    ''' <summary>
    ''' The native Double is converted from sentinels, so a missing argument comes back as NaN and
    ''' sentinel infinities as real infinities; no return code exists to signal an invalid index.
    ''' </summary>
    Public Shared Function DistGetArg(ByVal DistPtr As IntPtr, ByVal argIndex As Integer) As Double
        Dim l_RC As Double
        If System.Environment.Is64BitProcess Then
            l_RC = DistGetArg64(DistPtr, argIndex)
        Else
            l_RC = DistGetArg86(DistPtr, argIndex)
        End If
        Return TranslateFromFitLibDouble(l_RC)
    End Function

    ''' <summary>
    ''' The native Short is widened to the enum with no range check, so an identifier this enum does
    ''' not name comes back as an unnamed value.
    ''' </summary>
    Public Shared Function DistGetID(ByVal DistPtr As IntPtr) As DistributionType
        If System.Environment.Is64BitProcess Then
            Return DistGetID64(DistPtr)
        Else
            Return DistGetID86(DistPtr)
        End If
    End Function

    ''' <returns>10 ^ n. Negative n means round right of the decimal place. Positive means round left, by this factor</returns>
    Public Shared Function DistGetRoundingScale(ByVal DistPtr As IntPtr) As Double
        ' The rounding scale is returned as the native Double with no sentinel translation.
        If System.Environment.Is64BitProcess Then
            Return DistGetRoundingScale64(DistPtr)
        Else
            Return DistGetRoundingScale86(DistPtr)
        End If
    End Function

    ''' <summary>
    ''' The shift factor is translated from native form, so a missing value becomes NaN.
    ''' </summary>
    Public Shared Function DistGetShiftFactor(ByVal DistPtr As IntPtr) As Double
        Dim Value As Double
        If System.Environment.Is64BitProcess Then
            Value = DistGetShiftFactor64(DistPtr)
        Else
            Value = DistGetShiftFactor86(DistPtr)
        End If
        Return TranslateFromFitLibDouble(Value)
    End Function

    ''' <summary>
    ''' Unlike DistGetShiftFactor, the splice point is returned without sentinel translation.
    ''' </summary>
    Public Shared Function DistGetSplicePoint(ByVal DistPtr As IntPtr) As Double
        If System.Environment.Is64BitProcess Then
            Return DistGetSplicePoint64(DistPtr)
        Else
            Return DistGetSplicePoint86(DistPtr)
        End If
    End Function

    ''' <summary>
    ''' Returns the native code instead of throwing, and the output doubles stay in native sentinel
    ''' form; callers must check the code and translate values themselves.
    ''' </summary>
    Public Shared Function DistGetSummaryStats(ByVal DistPtr As IntPtr, ByRef Mean As Double, ByRef Variance As Double, ByRef Skewness As Double, ByRef Kurtosis As Double, ByRef mode As Double, ByRef Minimum As Double, ByRef Maximum As Double) As Short
        If Environment.Is64BitProcess Then
            Return DistGetSummaryStats64(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        Else
            Return DistGetSummaryStats86(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        End If
    End Function

    ''' <summary>
    ''' Fills the caller's Statistic structures and throws on a non-zero code; each Statistic's
    ''' StdValue gives the translated value.
    ''' </summary>
    Public Shared Sub DistGetSummaryStatsEx(ByVal DistPtr As IntPtr, ByRef Mean As Statistic, ByRef Variance As Statistic, ByRef Skewness As Statistic, ByRef Kurtosis As Statistic, ByRef mode As Statistic, ByRef Minimum As Statistic, ByRef Maximum As Statistic)
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = DistGetSummaryStatsEx64(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        Else
            l_RC = DistGetSummaryStatsEx86(DistPtr, Mean, Variance, Skewness, Kurtosis, mode, Minimum, Maximum)
        End If
        If l_RC <> 0 Then HandleException(l_RC)
    End Sub

    ''' <summary>
    ''' Any non-zero native Short counts as True, so both the VB -1 and a C-style 1 read as
    ''' discrete.
    ''' </summary>
    Public Shared Function DistIsDiscrete(ByVal DistPtr As IntPtr) As Boolean
        If Environment.Is64BitProcess Then
            Return DistIsDiscrete64(DistPtr) <> 0
        Else
            Return DistIsDiscrete86(DistPtr) <> 0
        End If
    End Function

    ''' <summary>
    ''' Returns the raw native Short rather than a Boolean, so callers must treat non-zero as True
    ''' themselves.
    ''' </summary>
    Public Shared Function DistIsMixedDiscreteContinuous(ByVal DistPtr As IntPtr) As Short
        If Environment.Is64BitProcess Then
            Return DistIsMixedDiscreteContinuous64(DistPtr)
        Else
            Return DistIsMixedDiscreteContinuous86(DistPtr)
        End If
    End Function

    ''' <summary>
    ''' Creates a new native distribution and returns its handle; the handle starts as zero and
    ''' stays zero only if the call failed, in which case HandleException throws before returning.
    ''' The caller keeps the handle and releases it with DistFree.
    ''' </summary>
    Public Shared Function DistNew() As IntPtr
        Dim DistPtr As IntPtr = Nothing
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = DistNew64(DistPtr)
        Else
            l_RC = DistNew86(DistPtr)
        End If
        If l_RC <> 0 Then HandleException(l_RC)
        Return DistPtr
    End Function

    ''' <summary>
    ''' The Boolean is sent as VB's -1 for True and 0 for False, the convention every
    ''' Boolean-to-Short conversion in this class follows.
    ''' </summary>
    Public Shared Sub DistSetRiskFunction(ByVal DistPtr As IntPtr, ByVal FuncString As String, Optional ByVal p_AllowXValues As Boolean = False)
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = DistSetRiskFunctionEx64(DistPtr, FuncString, If(p_AllowXValues, -1S, 0S))
        Else
            l_RC = DistSetRiskFunctionEx86(DistPtr, FuncString, If(p_AllowXValues, -1S, 0S))
        End If
        If l_RC <> 0 Then HandleException(l_RC)
    End Sub
    ''' <summary>
    ''' The native side supplies the function text through the ByRef string; a non-zero code throws
    ''' before that text is returned.
    ''' </summary>
    Public Shared Function DistGetRiskFunction(ByVal DistPtr As IntPtr) As String
        Dim l_RC As Short, p_Function As String = Nothing
        If Environment.Is64BitProcess Then
            l_RC = DistGetRiskFunction64(DistPtr, p_Function)
        Else
            l_RC = DistGetRiskFunction86(DistPtr, p_Function)
        End If
        If l_RC <> 0 Then HandleException(l_RC)
        Return p_Function
    End Function

    ''' <summary>
    ''' The Integer parameter named FuncString is passed to the native DistID parameter; the native
    ''' return code comes back unchecked.
    ''' </summary>
    Public Shared Function DistDefault(ByVal DistPtr As IntPtr, ByVal FuncString As Integer) As Short
        If Environment.Is64BitProcess Then
            Return DistDefault64(DistPtr, FuncString)
        Else
            Return DistDefault86(DistPtr, FuncString)
        End If
    End Function
#End Region

    ''' <summary>
    ''' Runs a bootstrap on an existing input and fit result; the native side writes the new
    ''' result's handle into bootstrapFitResultPtr, and a non-zero code throws.
    ''' </summary>
    Public Shared Sub FitBootstrap(ByVal originalInputPtr As IntPtr, ByVal originalFitResultsPtr As IntPtr, ByVal randomSeed As Integer, ByVal includeGOFAnalysis As Boolean, ByRef bootstrapFitResultPtr As IntPtr)
        Dim RC As Short

        If Environment.Is64BitProcess Then
            RC = FitBootstrap64(originalInputPtr, originalFitResultsPtr, randomSeed, If(includeGOFAnalysis, -1S, 0S), bootstrapFitResultPtr)
        Else
            RC = FitBootstrap86(originalInputPtr, originalFitResultsPtr, randomSeed, If(includeGOFAnalysis, -1S, 0S), bootstrapFitResultPtr)
        End If
        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' Returns True only when the native check returns exactly 0, so here zero means permitted, the
    ''' reverse of the non-zero-is-True rule used by the other Boolean queries in this class.
    ''' </summary>
    Public Shared Function FitDistAllowed(ByVal p_DistType As DistributionType, ByVal p_DataIsDiscrete As Boolean, ByVal p_LowerBoundType As FitLib.LimitType, ByVal p_UpperBoundType As FitLib.LimitType, ByVal p_UsesDateFormat As Boolean) As Boolean
        If Environment.Is64BitProcess Then
            Return FitDistAllowed264(p_DistType, If(p_DataIsDiscrete, -1S, 0S), p_LowerBoundType, p_UpperBoundType, If(p_UsesDateFormat, -1S, 0S)) = 0
        Else
            Return FitDistAllowed286(p_DistType, If(p_DataIsDiscrete, -1S, 0S), p_LowerBoundType, p_UpperBoundType, If(p_UsesDateFormat, -1S, 0S)) = 0
        End If
    End Function

    ''' <summary>
    ''' Returns the native code rather than throwing, so a caller can react to specific fit
    ''' failures; fResultsPtr is written by the native side and holds the result handle only when
    ''' the code says the fit succeeded.
    ''' </summary>
    Public Shared Function FitDistribution(ByVal fInputPtr As IntPtr, ByVal distPtr As IntPtr, ByRef fResultsPtr As IntPtr, p_SuppressQuestionableFits As Boolean) As Short
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = FitDistribution64(fInputPtr, distPtr, fResultsPtr, If(p_SuppressQuestionableFits, -1S, 0S))
        Else
            l_RC = FitDistribution86(fInputPtr, distPtr, fResultsPtr, If(p_SuppressQuestionableFits, -1S, 0S))
        End If
        Return l_RC
    End Function

    ''' <summary>
    ''' Fits by distribution type rather than by a prepared distribution handle; the enum and the
    ''' flag are narrowed to Shorts, and the code is returned unchecked as in FitDistribution.
    ''' </summary>
    Public Shared Function FitDistribution2(ByVal fInputPtr As IntPtr, ByVal distType As FitLib.DistributionType, ByVal fixedParamArray As Double(), ByRef fResultPtr As IntPtr, ByVal p_SuppressQuestionableFits As Boolean) As Short
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = FitDistribution264(fInputPtr, distType, fixedParamArray, fResultPtr, If(p_SuppressQuestionableFits, -1S, 0S))
        Else
            l_RC = FitDistribution286(fInputPtr, distType, fixedParamArray, fResultPtr, If(p_SuppressQuestionableFits, -1S, 0S))
        End If
        Return l_RC
    End Function


    ''' <summary>
    ''' Asks the native side to resolve the distribution's alternate parameters; a non-zero code
    ''' throws.
    ''' </summary>
    Public Shared Sub DistResolveAltParams(ByVal DistPtr As IntPtr)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = DistResolveAltParams64(DistPtr)
        Else
            RC = DistResolveAltParams86(DistPtr)
        End If
        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' The enum ParamType and Integer paramIndex are narrowed to Shorts for the native call;
    ''' ParamValue and ParamPerc pass unchanged, with no sentinel translation.
    ''' </summary>
    Public Shared Sub DistSetAltParam(ByVal DistPtr As IntPtr, ByVal paramIndex As Integer, ByVal ParamType As AlternateParameterType, ByVal ParamValue As Double, ByVal ParamPerc As Double)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = DistSetAltParam64(DistPtr, paramIndex, ParamType, ParamValue, ParamPerc)
        Else
            RC = DistSetAltParam86(DistPtr, paramIndex, ParamType, ParamValue, ParamPerc)
        End If
        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' The native return code itself is converted to AlternateParameterMode and returned, so a
    ''' non-zero error code comes back as an enum value instead of an exception.
    ''' </summary>
    Public Shared Function DistSetAltParamsMode(ByVal DistPtr As IntPtr, ByVal Mode As Integer) As FitLib.AlternateParameterMode
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = DistSetAltParamsMode64(DistPtr, Mode)
        Else
            RC = DistSetAltParamsMode86(DistPtr, Mode)
        End If
        Return RC
    End Function


    ''' <remarks>Throws errors if there are problems. Otherwise quietly works.</remarks>
    Public Shared Sub DistSetArg(ByRef DistPtr As IntPtr, ByVal ArgIndex As Integer, ByVal ArgValue As Double)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            ' DistPtr is ByRef only on the managed side; the native call receives it by value and
            ' cannot change it. ArgValue is passed untranslated, unlike DistCheckArgs, so
            ' infinities or NaN reach the native side as .NET values.
            RC = DistSetArg64(DistPtr, ArgIndex, ArgValue)
        Else
            RC = DistSetArg86(DistPtr, ArgIndex, ArgValue)
        End If

        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' The shift factor is passed as is, without sentinel translation.
    ''' </summary>
    Public Shared Sub DistSetShiftFactor(ByVal p_DistPtr As IntPtr, ByVal p_ShiftFactor As Double)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = DistSetShiftFactor64(p_DistPtr, p_ShiftFactor)
        Else
            RC = DistSetShiftFactor86(p_DistPtr, p_ShiftFactor)
        End If
        If RC <> 0 Then HandleException(RC)
    End Sub


    ''' <summary>
    ''' Returns the native code unchecked; XOrPTable takes the TableParameterType values as a raw
    ''' Short.
    ''' </summary>
    Public Shared Function DistSetTable(ByRef DistPtr As IntPtr, ByVal XOrPTable As Short, ByVal TableSize As Short, ByVal TheValues() As Double) As Short
        If Environment.Is64BitProcess Then
            Return DistSetTable64(DistPtr, XOrPTable, TableSize, TheValues)
        Else
            Return DistSetTable86(DistPtr, XOrPTable, TableSize, TheValues)
        End If
    End Function

    ''' <summary>
    ''' Converts a probability to a value on the distribution; translation of sentinels in the
    ''' result is on by default and can be turned off for callers who want the raw native doubles.
    ''' </summary>
    Public Shared Function DistPToX(ByVal DistPtr As IntPtr, ByVal p As Double, Optional p_TranslateFitLibSpecialDoubleValues As Boolean = True) As Double
        Dim retVal As Double
        If Environment.Is64BitProcess Then
            retVal = DistPToX64(DistPtr, p)
        Else
            retVal = DistPToX86(DistPtr, p)
        End If
        If p_TranslateFitLibSpecialDoubleValues Then
            retVal = TranslateFromFitLibDouble(retVal)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Same translation option as DistPToX; X itself is passed unchanged.
    ''' </summary>
    Public Shared Function DistXToY(ByVal DistPtr As IntPtr, ByVal X As Double, Optional p_TranslateFitLibSpecialDoubleValues As Boolean = True) As Double
        Dim Value As Double
        If Environment.Is64BitProcess Then
            Value = DistXToY64(DistPtr, X)
        Else
            Value = DistXToY86(DistPtr, X)
        End If
        If p_TranslateFitLibSpecialDoubleValues Then
            Value = TranslateFromFitLibDouble(Value)
        End If
        Return Value
    End Function


    ''' <summary>
    ''' Same translation option as DistPToX; X itself is passed unchanged.
    ''' </summary>
    Public Shared Function DistXToP(ByVal DistPtr As IntPtr, ByVal X As Double, Optional p_TranslateFitLibSpecialDoubleValues As Boolean = True) As Double
        Dim Value As Double
        If Environment.Is64BitProcess Then
            Value = DistXToP64(DistPtr, X)
        Else
            Value = DistXToP86(DistPtr, X)
        End If
        If p_TranslateFitLibSpecialDoubleValues Then
            Value = TranslateFromFitLibDouble(Value)
        End If
        Return Value
    End Function


#Region "      Input Data Functions"
    ''' <summary>
    ''' Creates a native input data set from the array and returns its handle; HandleException does
    ''' nothing for a zero code, so it can be called unconditionally here.
    ''' </summary>
    Public Shared Function InputDefine(ByVal TypeOfData As InputDataType, ByVal IsDiscrete As Boolean, ByVal Normalize As Boolean, ByVal NumPoints As Integer, ByVal data() As Double) As IntPtr
        Dim inputPtr As IntPtr = Nothing, RC As Short
        If Environment.Is64BitProcess Then
            RC = InputDefine64(TypeOfData, If(IsDiscrete, -1S, 0S), If(Normalize, -1S, 0S), NumPoints, data, inputPtr)
        Else
            RC = InputDefine86(TypeOfData, If(IsDiscrete, -1S, 0S), If(Normalize, -1S, 0S), NumPoints, data, inputPtr)
        End If
        HandleException(RC)
        Return inputPtr
    End Function


    ''' <summary>
    ''' NumBins is narrowed to Short, so values beyond the Short range fail in the VB conversion
    ''' before any native call; the native code then decides whether the count is acceptable.
    ''' </summary>
    Public Shared Sub InputDefineEqualProbableChiSqBins(ByVal fInputPtr As IntPtr, ByVal NumBins As Integer)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = InputDefineEqualProbableChiSqBins64(fInputPtr, NumBins)
        Else
            RC = InputDefineEqualProbableChiSqBins86(fInputPtr, NumBins)
        End If
        HandleException(RC)
    End Sub


    ''' <summary>
    ''' When AutoMinMax is True the Min and Max arguments are still passed; only the native side
    ''' decides whether to use them. The open flags go across as -1 or 0.
    ''' </summary>
    Public Shared Sub InputDefineEqualIntervalChiSqBins(ByVal fInputPtr As IntPtr, ByVal NumBins As Integer, ByVal AutoMinMax As Boolean,
                                                    ByVal Min As Double, ByVal Max As Double, ByVal FirstBinIsOpen As Boolean, ByVal LastBinIsOpen As Boolean)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = InputDefineEqualIntervalChiSqBins64(fInputPtr, NumBins, If(AutoMinMax, -1S, 0S), Min, Max, If(FirstBinIsOpen, -1S, 0S), If(LastBinIsOpen, -1S, 0S))
        Else
            RC = InputDefineEqualIntervalChiSqBins86(fInputPtr, NumBins, If(AutoMinMax, -1S, 0S), Min, Max, If(FirstBinIsOpen, -1S, 0S), If(LastBinIsOpen, -1S, 0S))
        End If
        HandleException(RC)
    End Sub

    ''' <summary>
    ''' CustomBinArray holds bin edges, so its length is one more than the number of bins.
    ''' </summary>
    Public Shared Sub InputDefineCustomChiSqBinsVB(ByVal fInputPtr As IntPtr, ByVal CustomBinArray() As Double)
        Dim RC As Short
        ' Five edges, for example, give four bins; an empty array gives -1, and a Nothing array
        ' throws NullReferenceException before the native call.
        Dim l_NumBins As Integer = CustomBinArray.Length - 1

        If System.Environment.Is64BitProcess Then
            RC = InputDefineCustomChiSqBins64(fInputPtr, l_NumBins, CustomBinArray)
        Else
            RC = InputDefineCustomChiSqBins86(fInputPtr, l_NumBins, CustomBinArray)
        End If
        HandleException(RC)
    End Sub

    ''' <summary>
    ''' AbsoluteOrRelative is passed as a raw Short chosen by the caller; the range and
    ''' standard-deviation arguments pass untranslated.
    ''' </summary>
    Public Shared Sub InputFilterApply(ByVal fInputPtr As IntPtr, ByVal AbsoluteOrRelative As Short, ByVal FixedMinX As Double, ByVal FixedMaxX As Double, ByVal NumStdDevs As Double)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = InputFilterApply64(fInputPtr, AbsoluteOrRelative, FixedMinX, FixedMaxX, NumStdDevs)
        Else
            RC = InputFilterApply86(fInputPtr, AbsoluteOrRelative, FixedMinX, FixedMaxX, NumStdDevs)
        End If
        HandleException(RC)
    End Sub

    ''' <summary>
    ''' Releases a native input handle and returns the raw code without throwing.
    ''' </summary>
    Public Shared Function InputFree(ByVal fInputPtr As IntPtr) As Short
        If Environment.Is64BitProcess Then
            Return InputFree64(fInputPtr)
        Else
            Return InputFree86(fInputPtr)
        End If
    End Function

    ''' <summary>
    ''' Returns the raw native Short widened to Integer; comparing it with InputDataType gives its
    ''' meaning.
    ''' </summary>
    Public Shared Function InputGetDataType(ByVal fInputPtr As IntPtr) As Integer
        If Environment.Is64BitProcess Then
            Return InputGetDataType64(fInputPtr)
        Else
            Return InputGetDataType86(fInputPtr)
        End If
    End Function

    ''' <summary>
    ''' The Unfiltered flag is a raw Short, so callers must pass -1 or 0 themselves; the count is
    ''' returned unchecked.
    ''' </summary>
    Public Shared Function InputGetNumDataPoints(ByVal fInputPtr As IntPtr, ByVal Unfiltered As Short) As Integer
        If Environment.Is64BitProcess Then
            Return InputGetNumDataPoints64(fInputPtr, Unfiltered)
        Else
            Return InputGetNumDataPoints86(fInputPtr, Unfiltered)
        End If
    End Function

    ''' <summary>
    ''' Returns a 2-by-n array of P-P plot pairs, or Nothing when the native side produces no
    ''' points.
    ''' </summary>
    Public Shared Function InputGetPPData(ByVal fInputPtr As IntPtr, ByVal distPtr As IntPtr) As Double(,)
        Dim maxPts As Integer = InputProbabilityPlotMaximumDataArraySize(fInputPtr)
        ' The native call writes interleaved pairs into a flat buffer, so twice the reported
        ' maximum point count is allocated; a maximum of 0 yields an empty array.
        Dim fullArray(2 * maxPts - 1) As Double
        Dim numPts As Integer
        If Environment.Is64BitProcess Then
            numPts = InputGetPPData64(fInputPtr, distPtr, fullArray)
        Else
            numPts = InputGetPPData86(fInputPtr, distPtr, fullArray)
        End If
        ' The native call returns a point count, so only negative values are errors here rather
        ' than any non-zero value.
        If numPts < 0 Then HandleException(numPts)
        Dim dataArray As Double(,)
        If numPts = 0 Then
            dataArray = Nothing
        Else
            ' Splits the interleaved buffer by row: for three points [a0, b0, a1, b1, a2, b2], row
            ' 0 becomes a0, a1, a2 and row 1 becomes b0, b1, b2.
            ReDim dataArray(1, numPts - 1)
            For i As Integer = 0 To numPts - 1
                dataArray(0, i) = fullArray(2 * i)
                dataArray(1, i) = fullArray(2 * i + 1)
            Next
        End If
        Return dataArray
    End Function

    ''' <summary>
    ''' Same buffer sizing, error rule and reshaping as InputGetPPData, but for Q-Q plot pairs.
    ''' </summary>
    Public Shared Function InputGetQQData(ByVal fInputPtr As IntPtr, ByVal distPtr As IntPtr) As Double(,)
        Dim maxPts As Integer = InputProbabilityPlotMaximumDataArraySize(fInputPtr)
        Dim fullArray(2 * maxPts - 1) As Double
        Dim numPts As Integer
        If Environment.Is64BitProcess Then
            numPts = InputGetQQData64(fInputPtr, distPtr, fullArray)
        Else
            numPts = InputGetQQData86(fInputPtr, distPtr, fullArray)
        End If
        If numPts < 0 Then HandleException(numPts)
        Dim dataArray As Double(,)
        If numPts = 0 Then
            dataArray = Nothing
        Else
            ReDim dataArray(1, numPts - 1)
            For i As Integer = 0 To numPts - 1
                dataArray(0, i) = fullArray(2 * i)
                dataArray(1, i) = fullArray(2 * i + 1)
            Next
        End If
        Return dataArray
    End Function

    ''' <summary>
    ''' theStats starts as a default structure and is overwritten in place by the native call; a
    ''' non-zero code throws before it is returned.
    ''' </summary>
    Public Shared Function InputGetStats(ByVal fInputPtr As IntPtr) As StatisticCollection
        Dim theStats As StatisticCollection
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = InputGetStats64(fInputPtr, theStats)
        Else
            RC = InputGetStats86(fInputPtr, theStats)
        End If
        HandleException(RC)
        Return theStats
    End Function

    ''' <summary>
    ''' Returns the native code and raw doubles without translation or exception, as
    ''' DistGetSummaryStats does.
    ''' </summary>
    Public Shared Function InputGetSummaryStats(ByVal fInputPtr As IntPtr, ByRef Mean As Double, ByRef Variance As Double, ByRef Skewness As Double, ByRef Kurtosis As Double, ByRef Mode As Double, ByRef Min As Double, ByRef Max As Double) As Short
        If Environment.Is64BitProcess Then
            Return InputGetSummaryStats64(fInputPtr, Mean, Variance, Skewness, Kurtosis, Mode, Min, Max)
        Else
            Return InputGetSummaryStats86(fInputPtr, Mean, Variance, Skewness, Kurtosis, Mode, Min, Max)
        End If
    End Function

    ''' <summary>
    ''' Returns the raw native Short rather than a Boolean.
    ''' </summary>
    Public Shared Function InputIsDiscrete(ByVal fInputPtr As IntPtr) As Short
        If Environment.Is64BitProcess Then
            Return InputIsDiscrete64(fInputPtr)
        Else
            Return InputIsDiscrete86(fInputPtr)
        End If
    End Function

    ''' <summary>
    ''' A negative size is an error code and throws; zero or positive is the pair capacity used to
    ''' size the plot buffers.
    ''' </summary>
    Private Shared Function InputProbabilityPlotMaximumDataArraySize(ByVal fInputPtr As IntPtr) As Integer
        Dim sz As Integer
        If Environment.Is64BitProcess Then
            sz = InputProbabilityPlotMaximumDataArraySize64(fInputPtr)
        Else
            sz = InputProbabilityPlotMaximumDataArraySize86(fInputPtr)
        End If
        If sz < 0 Then HandleException(sz)
        Return sz
    End Function

    ''' <summary>
    ''' The result is translated from native sentinels, so a missing value comes back as NaN.
    ''' </summary>
    Public Shared Function InputPtoX(ByVal fInputPtr As IntPtr, ByVal p As Double) As Double
        Dim X As Double
        If Environment.Is64BitProcess Then
            X = InputPtoX64(fInputPtr, p)
        Else
            X = InputPtoX86(fInputPtr, p)
        End If
        Return TranslateFromFitLibDouble(X)
    End Function


    ''' <summary>
    ''' Returns the native code unchecked; fitInputPtr receives the new input handle from the native
    ''' side.
    ''' </summary>
    Public Shared Function InputReadFromFile(ByVal fileName As String, ByRef fitInputPtr As IntPtr) As Short
        If Environment.Is64BitProcess Then
            Return InputReadFromFile64(fileName, fitInputPtr)
        Else
            Return InputReadFromFile86(fileName, fitInputPtr)
        End If
    End Function

    ''' <summary>
    ''' Both LimitType values are narrowed to Shorts; the bound values pass untranslated, so a
    ''' caller wanting an infinite bound must use the sentinels or rely on the LimitType.
    ''' </summary>
    Public Shared Sub InputSetBounds(ByVal fInputPtr As IntPtr, ByVal LowerBoundType As LimitType, ByVal LowerBound As Double, ByVal UpperBoundType As LimitType, ByVal UpperBound As Double)
        Dim RC As Integer
        If Environment.Is64BitProcess Then
            RC = InputSetBounds64(fInputPtr, LowerBoundType, LowerBound, UpperBoundType, UpperBound)
        Else
            RC = InputSetBounds86(fInputPtr, LowerBoundType, LowerBound, UpperBoundType, UpperBound)
        End If
        HandleException(RC)
    End Sub


    ''' <summary>
    ''' Interpolation flag goes across as -1 or 0; the probability is translated from native
    ''' sentinels.
    ''' </summary>
    Public Shared Function InputXtoP(ByVal fInputPtr As IntPtr, ByVal X As Double, ByVal InterpolateBetweenContinuousSamplePoints As Boolean) As Double
        Dim P As Double
        If Environment.Is64BitProcess Then
            P = InputXtoP64(fInputPtr, X, If(InterpolateBetweenContinuousSamplePoints, -1S, 0S))
        Else
            P = InputXtoP86(fInputPtr, X, If(InterpolateBetweenContinuousSamplePoints, -1S, 0S))
        End If
        Return TranslateFromFitLibDouble(P)
    End Function

    ''' <summary>
    ''' The result is translated from native sentinels in the same way as InputXtoP.
    ''' </summary>
    Public Shared Function InputXtoY(ByVal fInputPtr As IntPtr, ByVal X As Double) As Double
        Dim Value As Double
        If Environment.Is64BitProcess Then
            Value = InputXtoY64(fInputPtr, X)
        Else
            Value = InputXtoY86(fInputPtr, X)
        End If
        Return TranslateFromFitLibDouble(Value)
    End Function
#End Region

#Region "      PDF Functions"

    ''' <summary>
    ''' Any non-zero native result counts as True.
    ''' </summary>
    Public Shared Function PDFAltParamsAllowed(ByVal p_DistType As DistributionType) As Boolean
        If Environment.Is64BitProcess Then
            Return PDFAltParamsAllowed64(p_DistType) <> 0
        Else
            Return PDFAltParamsAllowed86(p_DistType) <> 0
        End If
    End Function

    ''' <summary>
    ''' Any non-zero native result counts as True.
    ''' </summary>
    Public Shared Function PDFAltParamsUseAdditionalLocationParameter(ByVal p_DistType As DistributionType) As Boolean
        If Environment.Is64BitProcess Then
            Return PDFAltParamsUseAdditionalLocationParameter64(p_DistType) <> 0
        Else
            Return PDFAltParamsUseAdditionalLocationParameter86(p_DistType) <> 0
        End If
    End Function

    ''' <summary>
    ''' Decides from argument metadata alone whether a date shift is needed: True when no central or
    ''' lower location argument exists, or when the one found is not used as a date value.
    ''' </summary>
    Public Shared Function PDFDateShiftRequired(ByVal p_DistributionType As DistributionType, ByVal p_AltParamMode As FitLib.AlternateParameterMode) As Boolean
        ' Alternate parameterizations never need the shift.
        If p_AltParamMode <> FitLib.AlternateParameterMode.NotUsed Then Return False
        ' Distributions that use an X table do not need the shift either.
        If PDFUsesTable(p_DistributionType, FitLib.TableParameterType.XTable) Then Return False

        ' A central location argument is preferred; the lower location argument is tried only when
        ' the native search returns a negative index.
        Dim l_ArgIndex As Integer = PDFFindArgumentOfType(p_DistributionType, FitLib.ArgumentType.CentralLocation)
        If l_ArgIndex < 0 Then l_ArgIndex = PDFFindArgumentOfType(p_DistributionType, FitLib.ArgumentType.LowerLocation)
        ' Neither kind of location argument exists, so there is nothing that can carry a date and
        ' a shift is required.
        If l_ArgIndex < 0 Then Return True

        ' Example: a location argument whose date usage is Duration or Numeric gives True; one
        ' with DateValue gives False.
        Return PDFGetArgDateUsage(p_DistributionType, l_ArgIndex) <> FitLib.ArgumentDateUsage.DateValue
    End Function

    Public Shared Function PDFDistIsDiscrete(ByVal p_DistType As DistributionType) As Boolean
        If Environment.Is64BitProcess Then
            Return PDFDistIsDiscrete64(p_DistType) <> 0
        Else
            Return PDFDistIsDiscrete86(p_DistType) <> 0
        End If
    End Function


    ''' <summary>
    ''' Returns the native index unchanged; a negative value means no argument of that type, which
    ''' PDFDateShiftRequired relies on.
    ''' </summary>
    Public Shared Function PDFFindArgumentOfType(ByVal p_DistType As DistributionType, ByVal p_ArgType As FitLib.ArgumentType) As Integer
        If Environment.Is64BitProcess Then
            Return PDFFindArgumentOfType64(p_DistType, p_ArgType)
        Else
            Return PDFFindArgumentOfType86(p_DistType, p_ArgType)
        End If
    End Function

    Public Shared Function PDFFitIsRecommended(ByVal p_DistributionType As FitLib.DistributionType) As Boolean
        ' Reciprocal is reported as not recommended without asking the native side.
        If p_DistributionType = FitLib.DistributionType.Reciprocal Then Return False
        If Environment.Is64BitProcess Then
            Return PDFFitIsRecommended64(p_DistributionType) <> 0
        Else
            Return PDFFitIsRecommended86(p_DistributionType) <> 0
        End If
    End Function

    ''' <summary>
    ''' Returns the native count without an error check.
    ''' </summary>
    Public Shared Function PDFGetArgCount(ByVal p_DistributionType As DistributionType) As Integer
        If Environment.Is64BitProcess Then
            Return PDFGetArgCount64(p_DistributionType)
        Else
            Return PDFGetArgCount86(p_DistributionType)
        End If
    End Function

    Public Shared Function PDFGetArgDateUsage(ByVal p_DistType As DistributionType, ByVal p_ArgIndex As Integer) As ArgumentDateUsage
        If Environment.Is64BitProcess Then
            Return PDFGetArgDateUsage64(p_DistType, p_ArgIndex)
        Else
            Return PDFGetArgDateUsage86(p_DistType, p_ArgIndex)
        End If
    End Function

    ''' <summary>
    ''' Reads both ends of an argument's valid range and wraps them as DomainLimit values after
    ''' converting native sentinels.
    ''' </summary>
    Public Shared Sub PDFGetArgDomain(ByVal p_DistType As DistributionType, ByVal p_ArgIndex As Integer, ByRef p_Minimum As DomainLimit, ByRef p_Maximum As DomainLimit)
        Dim l_RC As Short
        Dim minValue As Double
        Dim minInclusive As Short
        Dim maxValue As Double
        Dim maxInclusive As Short
        If Environment.Is64BitProcess Then
            l_RC = PDFGetArgDomain64(p_DistType, p_ArgIndex, minValue, minInclusive, maxValue, maxInclusive)
        Else
            l_RC = PDFGetArgDomain86(p_DistType, p_ArgIndex, minValue, minInclusive, maxValue, maxInclusive)
        End If
        If l_RC <> 0 Then HandleException(l_RC)

        ' After translation a missing end becomes NaN and an unbounded end an infinity, matching
        ' DomainLimit's Exists and Unbounded checks.
        minValue = TranslateFromFitLibDouble(minValue)
        maxValue = TranslateFromFitLibDouble(maxValue)
        p_Minimum = New FitLib.DomainLimit(minValue, minInclusive <> 0)
        p_Maximum = New FitLib.DomainLimit(maxValue, maxInclusive <> 0)
    End Sub

    ''' <summary>
    ''' Any non-zero native result counts as True.
    ''' </summary>
    Public Shared Function PDFGetArgIsInteger(ByVal p_DistType As DistributionType, ByVal p_ArgIndex As Integer) As Boolean
        If Environment.Is64BitProcess Then
            Return PDFGetArgIsInteger64(p_DistType, p_ArgIndex) <> 0
        Else
            Return PDFGetArgIsInteger86(p_DistType, p_ArgIndex) <> 0
        End If
    End Function

    ''' <summary>
    ''' Returns the argument's display name in the given language; when the native text starts with
    ''' a backslash code it is replaced by a single symbol character.
    ''' </summary>
    Public Shared Function PDFGetArgName(ByVal p_DistType As DistributionType, ByVal p_ArgIndex As Integer, ByVal p_SymbolFormat As Boolean, Optional ByVal p_LanguageID As Language = Language.English) As String
        Dim displayText As String = Nothing
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = PDFGetArgNameLocalW64(p_DistType, p_ArgIndex, If(p_SymbolFormat, -1S, 0S), p_LanguageID, displayText)
        Else
            l_RC = PDFGetArgNameLocalW86(p_DistType, p_ArgIndex, If(p_SymbolFormat, -1S, 0S), p_LanguageID, displayText)
        End If
        If l_RC <> 0 Then HandleException(l_RC)
        ' The character after the backslash selects a Greek small letter by Unicode code point,
        ' e.g. ChrW(945) for "a"; any other letter becomes "?".
        If displayText.StartsWith("\") Then
            Dim symbol As Char = "?"c
            Select Case displayText(1)
                Case "a"c : symbol = ChrW(945)
                Case "b"c : symbol = ChrW(946)
                Case "g"c : symbol = ChrW(947)
                Case "q"c : symbol = ChrW(952)
                Case "l"c : symbol = ChrW(955)
                Case "m"c : symbol = ChrW(956)
                Case "n"c : symbol = ChrW(957)
                Case "s"c : symbol = ChrW(963)
            End Select
            ' Only the backslash and the code letter are replaced: a native "\sX" becomes the
            ' sigma character followed by "X".
            displayText = symbol & displayText.Substring(2)
        End If
        Return displayText
    End Function

    ''' <summary>
    ''' The Short index the native side writes is returned converted to AlternateParameterType; a
    ''' non-zero code throws first.
    ''' </summary>
    Public Shared Function PDFGetArgIndex(ByVal p_DistType As DistributionType, ByVal p_ArgName As String) As FitLib.AlternateParameterType
        Dim l_RC As Short, p_ArgIndex As Short
        If Environment.Is64BitProcess Then
            l_RC = PDFGetArgIndex64(p_DistType, p_ArgName, p_ArgIndex)
        Else
            l_RC = PDFGetArgIndex86(p_DistType, p_ArgName, p_ArgIndex)
        End If
        If l_RC <> 0 Then HandleException(l_RC)
        Return p_ArgIndex
    End Function

    ''' <summary>
    ''' The native result is converted straight to the enum without checking for an error code.
    ''' </summary>
    Public Shared Function PDFGetArgRoundingMode(ByVal p_DistType As DistributionType, ByVal p_ArgIndex As Integer) As ArgumentRoundingMode
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = PDFGetArgRoundingMode64(p_DistType, p_ArgIndex)
        Else
            l_RC = PDFGetArgRoundingMode86(p_DistType, p_ArgIndex)
        End If
        Return l_RC
    End Function

    ''' <summary>
    ''' Returns the native Short as ArgumentType without checking for an error code.
    ''' </summary>
    Public Shared Function PDFGetArgType(ByVal p_DistType As DistributionType, ByVal p_ArgIndex As Integer) As ArgumentType
        If Environment.Is64BitProcess Then
            Return PDFGetArgType64(p_DistType, p_ArgIndex)
        Else
            Return PDFGetArgType86(p_DistType, p_ArgIndex)
        End If
    End Function


    ''' <summary>
    ''' The outputs are assigned before the return code is checked, so on failure the ByRef Booleans
    ''' are updated and then HandleException throws.
    ''' </summary>
    Public Shared Sub PDFGetDomainBoundTypes(ByVal p_DistType As DistributionType, ByRef MinimumIsBounded As Boolean, ByRef MaximumIsBounded As Boolean)
        Dim RC As Short
        Dim MinBounded As Short
        Dim MaxBounded As Short
        If Environment.Is64BitProcess Then
            RC = PDFGetDomainBoundTypes64(p_DistType, MinBounded, MaxBounded)
        Else
            RC = PDFGetDomainBoundTypes86(p_DistType, MinBounded, MaxBounded)
        End If
        MinimumIsBounded = (MinBounded <> 0)
        MaximumIsBounded = (MaxBounded <> 0)
        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' Returns the native identifier without checking for an error, so an unknown name yields
    ''' whatever value the native side returns.
    ''' </summary>
    Public Shared Function PDFGetID(ByVal p_DistName As String) As DistributionType
        If Environment.Is64BitProcess Then
            Return PDFGetID64(p_DistName)
        Else
            Return PDFGetID86(p_DistName)
        End If
    End Function

    ''' <summary>
    ''' A negative identifier is treated as an error code and throws, and the mode is written to the
    ''' caller only after that check.
    ''' </summary>
    Public Shared Function PDFGetIDAndParameterization(ByVal p_DistName As String, ByRef p_AltParamMode As FitLib.AlternateParameterMode) As DistributionType
        Dim id As Short, altMode As Short
        If Environment.Is64BitProcess Then
            id = PDFGetIDAndParameterization64(p_DistName, altMode)
        Else
            id = PDFGetIDAndParameterization86(p_DistName, altMode)
        End If
        If id < 0 Then HandleException(id)
        p_AltParamMode = altMode
        Return id
    End Function

    ''' <summary>
    ''' Builds the display name from the native base name, adding the fixed prefix when requested
    ''' and a suffix for alternate parameter modes.
    ''' </summary>
    Public Shared Function PDFGetName(ByVal p_DistType As DistributionType, Optional ByVal p_IncludeRiskPrefix As Boolean = False, Optional p_AltParameterMode As FitLib.AlternateParameterMode = FitLib.AlternateParameterMode.NotUsed) As String
        Dim l_RC As Short
        Dim l_Name As String = Nothing
        If Environment.Is64BitProcess Then
            l_RC = PDFGetName64(p_DistType, l_Name)
        Else
            l_RC = PDFGetName86(p_DistType, l_Name)
        End If
        If l_RC <> 0 Then HandleException(l_RC)
        ' The prefix is added before the suffix, so a base name X with the prefix and
        ' CumDesPercentiles becomes prefix & "X" & "AltD".
        If p_IncludeRiskPrefix Then l_Name = "Risk" & l_Name
        Select Case p_AltParameterMode
            Case FitLib.AlternateParameterMode.CumAscPercentiles : l_Name = l_Name & "Alt"
            Case FitLib.AlternateParameterMode.CumDesPercentiles : l_Name = l_Name & "AltD"
        End Select
        Return l_Name
    End Function

    ''' <summary>
    ''' Purely managed: returns True for eleven named types and False for every other value,
    ''' including the negative flag values.
    ''' </summary>
    Public Shared Function PDFZeroBasedScaler(ByVal p_DistType As FitLib.DistributionType) As Boolean
        Select Case p_DistType
            Case FitLib.DistributionType.Erlang : Return True
            Case FitLib.DistributionType.Expon : Return True
            Case FitLib.DistributionType.Gamma : Return True
            Case FitLib.DistributionType.InvGauss : Return True
            Case FitLib.DistributionType.Lognorm : Return True
            Case FitLib.DistributionType.Lognorm2 : Return True
            Case FitLib.DistributionType.Pareto2 : Return True
            Case FitLib.DistributionType.Pearson5 : Return True
            Case FitLib.DistributionType.Pearson6 : Return True
            Case FitLib.DistributionType.Rayleigh : Return True
            Case FitLib.DistributionType.Weibull : Return True
            Case Else : Return False
        End Select
    End Function


    ''' <summary>
    ''' Any non-zero native result counts as True.
    ''' </summary>
    Public Shared Function PDFShiftFactorCanBeFit(ByVal p_DistType As DistributionType) As Boolean
        If Environment.Is64BitProcess Then
            Return PDFShiftFactorCanBeFit64(p_DistType) <> 0
        Else
            Return PDFShiftFactorCanBeFit86(p_DistType) <> 0
        End If
    End Function

    ''' <summary>
    ''' The table kind is narrowed to Short; any non-zero native result counts as True.
    ''' </summary>
    Public Shared Function PDFUsesTable(ByVal p_DistType As DistributionType, ByVal p_XOrPTable As FitLib.TableParameterType) As Boolean
        If Environment.Is64BitProcess Then
            Return PDFUsesTable64(p_DistType, p_XOrPTable) <> 0
        Else
            Return PDFUsesTable86(p_DistType, p_XOrPTable) <> 0
        End If
    End Function
#End Region

#Region "      Result Functions"
    ''' <summary>
    ''' Releases a native fit-result handle; unlike InputFree and DistFree, a non-zero code throws.
    ''' </summary>
    Public Shared Sub ResultFree(ByVal fResultPtr As IntPtr)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = ResultFree64(fResultPtr)
        Else
            RC = ResultFree86(fResultPtr)
        End If
        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' Reads one chi-square bin's range, observed occupation and theoretical occupation; p_BinIndex
    ''' is narrowed to Short and the doubles are not translated.
    ''' </summary>
    Public Shared Sub ResultGetChiSqBinInfo(ByVal fResultPtr As IntPtr, ByVal p_BinIndex As Integer, ByRef p_Min As Double, ByRef p_Max As Double, ByRef p_Occupation As Double, ByRef p_TheoreticalOccupation As Double)
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = ResultGetChiSqBinInfo64(fResultPtr, p_BinIndex, p_Min, p_Max, p_Occupation, p_TheoreticalOccupation)
        Else
            RC = ResultGetChiSqBinInfo86(fResultPtr, p_BinIndex, p_Min, p_Max, p_Occupation, p_TheoreticalOccupation)
        End If
        If RC <> 0 Then HandleException(RC)
    End Sub

    ''' <summary>
    ''' The native call writes the count into a Short, which is widened to Integer after a non-zero
    ''' code has thrown.
    ''' </summary>
    Public Shared Function ResultGetChiSqNumBins(ByVal fResultPtr As IntPtr) As Integer
        Dim RC As Short, numBins As Short
        If Environment.Is64BitProcess Then
            RC = ResultGetChiSqNumBins64(fResultPtr, numBins)
        Else
            RC = ResultGetChiSqNumBins86(fResultPtr, numBins)
        End If
        If RC <> 0 Then HandleException(RC)
        Return numBins
    End Function

    ''' <summary>
    ''' The native result is a method value or, when negative, an error code passed to
    ''' HandleException.
    ''' </summary>
    Public Shared Function ResultGetEstimationMethod(ByVal fResultPtr As IntPtr) As FitLib.FitEstimationMethod
        Dim estimationMethod As Integer
        If Environment.Is64BitProcess Then
            estimationMethod = ResultGetEstimationMethod64(fResultPtr)
        Else
            estimationMethod = ResultGetEstimationMethod86(fResultPtr)
        End If
        If estimationMethod < 0 Then
            HandleException(estimationMethod)
        End If
        Return estimationMethod
    End Function

    ''' <summary>
    ''' Returns a distribution handle taken from the fit result; a non-zero code throws before it is
    ''' returned.
    ''' </summary>
    Public Shared Function ResultGetFitMask(ByVal fResultHandle As IntPtr) As IntPtr
        Dim l_FitMaskDistribution As IntPtr
        Dim l_RC As Short
        If Environment.Is64BitProcess Then
            l_RC = ResultGetFitMask64(fResultHandle, l_FitMaskDistribution)
        Else
            l_RC = ResultGetFitMask86(fResultHandle, l_FitMaskDistribution)
        End If
        If l_RC <> 0 Then HandleException(l_RC)
        Return l_FitMaskDistribution
    End Function

    ''' <summary>
    ''' Non-negative values are counts and negative values are error codes.
    ''' </summary>
    Public Shared Function ResultGetNumEstimatedParameters(ByVal fResultPtr As IntPtr) As Integer
        Dim RC As Integer
        If Environment.Is64BitProcess Then
            RC = ResultGetNumEstimatedParameters64(fResultPtr)
        Else
            RC = ResultGetNumEstimatedParameters86(fResultPtr)
        End If
        If RC < 0 Then HandleException(RC)
        Return RC
    End Function

    ''' <summary>
    ''' Fills a StatisticCollection from the fit result in the same way InputGetStats does for input
    ''' data.
    ''' </summary>
    Public Shared Function ResultGetStatistics(ByVal fResultPtr As IntPtr) As StatisticCollection
        Dim theStats As StatisticCollection
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = ResultGetStatistics64(fResultPtr, theStats)
        Else
            RC = ResultGetStatistics86(fResultPtr, theStats)
        End If
        If RC <> 0 Then HandleException(RC)
        Return theStats
    End Function

    ''' <summary>
    ''' The statistic choice is narrowed to Short, and the test value is translated from native
    ''' sentinels before returning.
    ''' </summary>
    Public Shared Function ResultGetTestValue(ByVal fResultPtr As IntPtr, ByVal p_Statistic As FitLib.FitTestStatistic) As Double
        Dim TestValue As Double
        Dim RC As Short
        If Environment.Is64BitProcess Then
            RC = ResultGetTestValue64(fResultPtr, p_Statistic, TestValue)
        Else
            RC = ResultGetTestValue86(fResultPtr, p_Statistic, TestValue)
        End If
        If RC <> 0 Then HandleException(RC)
        Return TranslateFromFitLibDouble(TestValue)
    End Function

    ''' <summary>
    ''' Any non-zero native result counts as True.
    ''' </summary>
    Public Shared Function ResultIsValid(ByVal fResultPtr As IntPtr) As Boolean
        If Environment.Is64BitProcess Then
            Return ResultIsValid64(fResultPtr) <> 0
        Else
            Return ResultIsValid86(fResultPtr) <> 0
        End If
    End Function
#End Region

#Region "      Translation"
    ''' <summary>
    ''' Only exact matches to the three sentinels change; every other double, including values close
    ''' to them, passes through. A real result of exactly 1.0E+300 therefore reads as positive
    ''' infinity.
    ''' </summary>
    Public Shared Function TranslateFromFitLibDouble(ByVal v As Double) As Double
        If v = FITLIB_NO_VALUE Then
            Return Double.NaN
        ElseIf v = FITLIB_INFINITY Then
            Return Double.PositiveInfinity
        ElseIf v = FITLIB_MINUS_INFINITY Then
            Return Double.NegativeInfinity
        Else
            Return v
        End If
    End Function


    ''' <summary>
    ''' Translates a Double which possibly contains a special numerical value (Infinity, NaN) for use with
    ''' FitLib. Returns the Double without a translation if no translation is required.
    ''' </summary>
    ''' <param name="v">The value which might be translated.</param>
    ''' <returns>The translated value.</returns>
    Public Shared Function TranslateToFitLibDouble(ByVal v As Double) As Double
        ' Inverse of TranslateFromFitLibDouble for the three special values; finite values are
        ' returned unchanged, so a round trip keeps infinities and NaN.
        If Double.IsPositiveInfinity(v) Then
            Return FITLIB_INFINITY
        ElseIf Double.IsNegativeInfinity(v) Then
            Return FITLIB_MINUS_INFINITY
        ElseIf Double.IsNaN(v) Then
            Return FITLIB_NO_VALUE
        Else
            Return v
        End If
    End Function
#End Region

#Region "      Exception Throwing"
    ''' <summary>
    ''' The native return value is ignored; the text written to the ByRef string is returned, and
    ''' the English default comes from the optional parameter.
    ''' </summary>
    Public Shared Function ExceptionText(ByVal p_DllRC As Integer, Optional p_Language As Language = Language.English) As String
        Dim l_ExceptionText As String = ""
        If Environment.Is64BitProcess Then
            FitLibExceptionText64(p_DllRC, p_Language, l_ExceptionText)
        Else
            FitLibExceptionText86(p_DllRC, p_Language, l_ExceptionText)
        End If
        Return l_ExceptionText
    End Function

    ''' <summary>
    ''' Central error path for the wrappers: a zero code returns quietly and any other code throws a
    ''' PalDisplayableException carrying the native message text.
    ''' </summary>
    Public Shared Sub HandleException(ByVal p_DllRC As Integer, Optional p_ExtraInformation As String = Nothing)
        If p_DllRC <> 0 Then
            ' Without a shared Context the message is always English.
            Dim l_Language As Language = If(s_Context Is Nothing, Language.English, s_Context.Language)
            Dim l_ExceptionText = ExceptionText(p_DllRC, l_Language)
            ' Extra information, when not blank, is appended on a new line after the native text.
            If Not String.IsNullOrWhiteSpace(p_ExtraInformation) Then l_ExceptionText &= ControlChars.NewLine & p_ExtraInformation

            Throw New PalDisplayableException(l_ExceptionText)
        End If
    End Sub

    ''' <summary>
    ''' Tells whether a native code means the user cancelled, without throwing.
    ''' </summary>
    Public Shared Function ExceptionIsUserCancel(ByVal p_DllRC As Integer) As Boolean
        Dim l_ExceptionText As String = ""

        ' -3077 is recognised directly; zero and every other negative code return False without a
        ' native call.
        If p_DllRC = -3077 Then
            Return True
        ElseIf p_DllRC <= 0 Then
            Return False
        End If

        Dim l_Return As Integer
        If Environment.Is64BitProcess Then
            l_Return = FitLibExceptionText64(p_DllRC, Language.Custom, l_ExceptionText)
        Else
            l_Return = FitLibExceptionText86(p_DllRC, Language.Custom, l_ExceptionText)
        End If
        ' Positive codes are looked up with Language.Custom, and only a native result of 19 counts
        ' as a cancel; the text itself is not used.
        Return l_Return = 19
    End Function
#End Region

    ''' <summary>
    ''' Flags combine bit by bit, so a statistic can be both Estimated and NotUnique (value 5); the
    ''' Short base type keeps Statistic's flag field at two bytes for the native layout.
    ''' </summary>
    <Flags>
    Public Enum StatisticFlags As Short
        OK = 0                 'everything is alright
        Estimated = 1        'The number generated by the library is only an estimate of the statistic. 
        DoesNotExist = 2  'The statistic does not exist (infinite, NAN, etc.) and is not representable with a number. The value field in this case is ignored. 
        NotUnique = 4     'The value returned is one of a range of discrete values which yield the same value for the statistic in question. The value is not unique.
        CalculationError = 8 'Numerical approximations lead to a significant uncertainty in the value. (The value returned could be negative for a positive only statistic, for example.) 
    End Enum

End Class
