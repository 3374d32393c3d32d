' Wraps a native goal-seek library that searches for the input value at which a caller-evaluated
' function reaches a target value. The class loads the x86 or x64 DLL that matches the process,
' then holds one native search-state pointer per instance. The caller first calls CreateGoalSeek,
' then loops: it evaluates its function at the value NextValue returned and passes that result
' back to get the next value to try. Non-OK native codes, including the ones that end a search,
' reach the caller as GoalSeekException, after which BestValue can report the best pair found.
' Dispose releases the native state.
Imports System.IO

Public Class GoalSeek
    Implements IDisposable

    ''' <summary>
    ''' Absolute and relative threshold (1e-13) shared by PercentAccurracyTooSmall and
    ''' LimitsTooClose.
    ''' </summary>
    Public Const EPSILON As Double = 0.0000000000001

    ''' <summary>
    ''' Numeric codes returned by the native functions; every wrapper casts the Int16 result to this
    ''' enum and throws for anything other than OK.
    ''' </summary>
    Public Enum GSReturnCode As Integer
        OK = 0
        PARAMETER_ERROR = 1
        BRACKET_ALGO_CODE_ERR = 2
        ROOT_FIND_ALGO_CODE_ERR = 3
        STORAGE_ADDRESS_NULL = 4
        MEMORY_ALLOCATION_FAILURE = 5
        ALGO_NEEDS_CHANGING_CELL_VAL = 6
        ALGO_CODE_NOT_ON_LIST = 7
        EXCEEDED_MAX_REPS = 8
        BRACKET_ALGO_INIT_ERROR = 9
        ROOT_FIND_ALGO_INIT_ERROR = 10
        LAST_RESULT_WITHIN_ACCURACY = 11
        ALGO_RETURNED_NAN_OR_INFINITY = 12
        ALGO_CANNOT_GENERATE_NEXT_VAL = 13
        ACCURACY_VAL_TOO_SMALL = 14
        ALGO_REACHED_PRECISION_LIMIT = 15
        INIT_INTERVAL_LIMITS_TOO_CLOSE = 16
        LAST_RESULT_NAN_OR_INFINITY = 17
        SEARCH_IS_OVER = 18
        TOO_EARLY_TO_CALL_GS_BEST = 19
        ' Outcomes of a goal-seek analysis run that the codes above do not name.
        GS_CANCELLED_SIMULATION = 20
        GS_FINAL_EXCEEDED_BEST_H = 21
        GS_FINAL_EXCEEDED_BEST_L = 22
        GS_DLL_PROGRAM_ERROR = 99
    End Enum

    Public Enum BracketAlgo
        NO_LIMITS_ZBRAC = 100
        ONE_LIMIT_ZBRAC = 200
        TWO_LIMITS_BISECT = 300
    End Enum

    Public Enum RootFindAlgo
        Ridders = 400
        Secant = 401
    End Enum

    ''' <summary>
    ''' Carries the native return code so callers can tell normal search endings, such as
    ''' LAST_RESULT_WITHIN_ACCURACY or EXCEEDED_MAX_REPS, from errors.
    ''' </summary>
    Public Class GoalSeekException
        Inherits System.Exception
        Private _ReturnCode As GSReturnCode
        Public ReadOnly Property ReturnCode() As GSReturnCode
            Get
                Return _ReturnCode
            End Get
        End Property
        Friend Sub New(ByVal p_ReturnCode As GSReturnCode)
            _ReturnCode = p_ReturnCode
        End Sub
    End Class


    ''' <summary>
    ''' Used only by InitializeLibrary to load the DLL from a full path before any of the declared
    ''' entry points below is called.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr

    Private Declare Function GS_Init86 Lib "GoalSeek8_x86.dll" Alias "GS_Init" (ByVal loLimitInf As Int16, ByVal upLimitInf As Int16, _
                    ByVal loLimit As Double, ByVal upLimit As Double, _
                    ByVal changingCellErr As Int16, ByVal changingCellVal As Double, _
                    ByVal targetVal As Double, ByVal bracketAlgo As Int16, _
                    ByVal rootFindAlgo As Int16, ByVal maxReps As Int32, _
                    ByVal AccuracyIsPercent As Int16, ByVal accuracy As Double, _
                    ByRef storageAddressPtr As IntPtr) As Int16

    Private Declare Function GS_Init64 Lib "GoalSeek8_x64.dll" Alias "GS_Init" (ByVal loLimitInf As Int16, ByVal upLimitInf As Int16, _
                           ByVal loLimit As Double, ByVal upLimit As Double, _
                           ByVal changingCellErr As Int16, ByVal changingCellVal As Double, _
                           ByVal targetVal As Double, ByVal bracketAlgo As Int16, _
                           ByVal rootFindAlgo As Int16, ByVal maxReps As Int32, _
                           ByVal AccuracyIsPercent As Int16, ByVal accuracy As Double, _
                           ByRef storageAddressPtr As IntPtr) As Int16

    Private Shared s_Initialized As Boolean = False
    ''' <summary>
    ''' Sends the call to the x64 or x86 export to match the bitness of the running process; the
    ''' GS_End, GS_NextVal and GS_Best wrappers below follow the same pattern.
    ''' </summary>
    Private Shared Function GS_Init(ByVal loLimitInf As Int16, ByVal upLimitInf As Int16, _
                               ByVal loLimit As Double, ByVal upLimit As Double, _
                               ByVal changingCellErr As Int16, ByVal changingCellVal As Double, _
                               ByVal targetVal As Double, ByVal bracketAlgo As Int16, _
                               ByVal rootFindAlgo As Int16, ByVal maxReps As Int32, _
                               ByVal AccuracyIsPercent As Int16, ByVal accuracy As Double, _
                               ByRef storageAddressPtr As IntPtr) As Int16

        If Environment.Is64BitProcess Then
            Return GS_Init64(loLimitInf, upLimitInf, loLimit, upLimit, changingCellErr, changingCellVal, targetVal, bracketAlgo, rootFindAlgo, maxReps, AccuracyIsPercent, accuracy, storageAddressPtr)
        Else
            Return GS_Init86(loLimitInf, upLimitInf, loLimit, upLimit, changingCellErr, changingCellVal, targetVal, bracketAlgo, rootFindAlgo, maxReps, AccuracyIsPercent, accuracy, storageAddressPtr)
        End If
    End Function

    Private Declare Sub GS_End86 Lib "GoalSeek8_x86.dll" Alias "GS_End" (ByVal storageAddress As IntPtr)

    Private Declare Sub GS_End64 Lib "GoalSeek8_x64.dll" Alias "GS_End" (ByVal storageAddress As IntPtr)

    Private Shared Sub GS_End(ByVal storageAddress As IntPtr)
        If Environment.Is64BitProcess Then
            GS_End64(storageAddress)
        Else
            GS_End86(storageAddress)
        End If
    End Sub

    Private Declare Function GS_NextVal86 Lib "GoalSeek8_x86.dll" Alias "GS_NextVal" (ByVal storageAddress As IntPtr, ByVal lastResult As Double, ByRef nextValue As Double) As Int16

    Private Declare Function GS_NextVal64 Lib "GoalSeek8_x64.dll" Alias "GS_NextVal" (ByVal storageAddress As IntPtr, ByVal lastResult As Double, ByRef nextValue As Double) As Int16

    Private Overloads Function GS_NextVal(ByVal storageAddress As IntPtr, ByVal lastResult As Double, ByRef nextValue As Double) As Int16
        If Environment.Is64BitProcess Then
            Return GS_NextVal64(storageAddress, lastResult, nextValue)
        Else
            Return GS_NextVal86(storageAddress, lastResult, nextValue)
        End If
    End Function

    Private Declare Function GS_Best86 Lib "GoalSeek8_x86.dll" Alias "GS_Best" (ByVal storageAddress As IntPtr, ByRef theVal As Double, ByRef theResult As Double) As Int16

    Private Declare Function GS_Best64 Lib "GoalSeek8_x64.dll" Alias "GS_Best" (ByVal storageAddress As IntPtr, ByRef theVal As Double, ByRef theResult As Double) As Int16

    Private Overloads Function GS_Best(ByVal storageAddress As IntPtr, ByRef theVal As Double, ByRef theResult As Double) As Int16
        If Environment.Is64BitProcess Then
            Return GS_Best64(storageAddress, theVal, theResult)
        Else
            Return GS_Best86(storageAddress, theVal, theResult)
        End If
    End Function

    Private Shared Sub InitializeLibrary()
        If (Not s_Initialized) Then
            ' Builds the path from the process bitness, so a 64-bit process needs
            ' GoalSeek8_x64.dll in the system directory and a 32-bit process needs
            ' GoalSeek8_x86.dll.
            Dim fileName As String = ProductInfo.GalvatorSystemDirectory & "\GoalSeek8_" & (If(Environment.Is64BitProcess, "x64", "x86")) & ".dll"
            If (Not File.Exists(fileName)) Then
                Throw New FileNotFoundException(fileName)
            End If
            ' Loading the DLL by its full path lets the later calls, which name the DLL only by
            ' file name, bind to the module that is already loaded.
            LoadLibrary(fileName)
            s_Initialized = True
        End If

    End Sub

    Public Shared Function PercentAccurracyTooSmall(ByVal p_AccuracyPercent As Double, ByVal p_GoalValue As Double) As Boolean
        ' Multiplies the raw inputs, so the test is scale-aware: accuracy 1e-15 with goal 2 gives
        ' 2e-15, which is below EPSILON and returns True.
        Return Math.Abs(p_AccuracyPercent * p_GoalValue) < GoalSeek.EPSILON
    End Function

    Public Shared Function LimitsTooClose(ByVal p_LoLimit As Double, ByVal p_UpLimit As Double) As Boolean
        ' When a limit is negative infinity, the distance check is skipped and the limits count as
        ' far apart.
        If (Double.IsNegativeInfinity(p_LoLimit) OrElse Double.IsNegativeInfinity(p_UpLimit)) Then
            Return False
        End If
        ' A positive-infinity upper limit gives an infinite difference and an infinite divisor;
        ' Infinity/Infinity is NaN, and NaN is never less than EPSILON, so the result is False.
        Dim dif As Double = Math.Abs(p_UpLimit - p_LoLimit)
        ' The absolute test comes first and short-circuits, which avoids a 0/0 when both limits
        ' are 0. Example: 1 and 1+1e-14 fail the absolute test, giving True. Example: 1e6 and
        ' 1e6+1e-6 give a difference of 1e-6 and a relative gap of 1e-12, so the result is False.
        Return dif < GoalSeek.EPSILON OrElse dif / Math.Max(Math.Abs(p_LoLimit), Math.Abs(p_UpLimit)) < GoalSeek.EPSILON
    End Function

    ''' <summary>
    ''' Native search-state handle from GS_Init. It is IntPtr.Zero after disposal, and each native
    ''' call passes it back.
    ''' </summary>
    Private m_InternalObject As IntPtr

    Private Sub New(ByVal p_InternalObject As IntPtr)
        m_InternalObject = p_InternalObject
    End Sub

    Private m_DisposedValue As Boolean
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag and the zero check make repeated Dispose calls safe, so GS_End runs at most
        ' once per handle.
        If (Not m_DisposedValue AndAlso m_InternalObject <> IntPtr.Zero) Then
            GS_End(m_InternalObject)
            m_InternalObject = IntPtr.Zero
        End If
        m_DisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Sets up the native search. Infinite limits and a NaN starting value are sent as Int16 1/0
    ''' flags next to the raw doubles. The enum members (100 to 300 and 400 to 401) are narrowed to
    ''' Int16 for the native call.
    ''' </summary>
    Public Shared Function CreateGoalSeek(ByVal p_LoLimit As Double, ByVal p_UpLimit As Double,
                             ByVal p_ChangingCellVal As Double, ByVal p_TargetVal As Double,
                             ByVal p_BracketAlgo As BracketAlgo, ByVal p_RootFindAlgo As RootFindAlgo,
                             ByVal p_MaxReps As Int32, ByVal p_AccuracyIsPercent As Boolean,
                             ByVal p_Accuracy As Double) As GoalSeek
        Dim retCode As GSReturnCode
        Dim gsPointer As IntPtr = IntPtr.Zero
        InitializeLibrary()
        ' A fractional accuracy becomes a percentage before it is passed, e.g. 0.01 becomes 1.
        If p_AccuracyIsPercent Then
            p_Accuracy *= 100
        End If
        retCode = CType(GS_Init(CType(IIf(Double.IsNegativeInfinity(p_LoLimit), 1, 0), Int16),
                            CType(IIf(Double.IsPositiveInfinity(p_UpLimit), 1, 0), Int16),
                            p_LoLimit, p_UpLimit,
                            CType(IIf(Double.IsNaN(p_ChangingCellVal), 1, 0), Int16),
                            p_ChangingCellVal, p_TargetVal, p_BracketAlgo, p_RootFindAlgo,
                            p_MaxReps, CType(IIf(p_AccuracyIsPercent, 1, 0), Int16),
                            p_Accuracy, gsPointer), GSReturnCode)
        ' Frees any state GS_Init allocated before it reported failure, so a failed creation
        ' leaves nothing native behind.
        If retCode <> GSReturnCode.OK Then
            If (gsPointer <> IntPtr.Zero) Then GS_End(gsPointer)
            Throw New GoalSeekException(retCode)
        End If
        Return New GoalSeek(gsPointer)
    End Function

    Public Shared Function CreateGoalSeek(ByVal p_LoLimit As Double, ByVal p_UpLimit As Double,
                             ByVal p_ChangingCellVal As Double, ByVal p_TargetVal As Double,
                             ByVal p_MaxReps As Int32, ByVal p_AccuracyIsPercent As Boolean,
                             ByVal p_Accuracy As Double) As GoalSeek
        Dim bracketAlgoValue As BracketAlgo
        Dim rootFindAlgoValue As RootFindAlgo = RootFindAlgo.Ridders
        ' Counts the infinite bounds and uses the count to pick the bracketing method. Example: lo
        ' = 0 and up = +Infinity give 0 + 1 = 1, which selects ONE_LIMIT_ZBRAC. Only a
        ' negative-infinity lower limit and a positive-infinity upper limit are counted.
        Select Case (If(Double.IsNegativeInfinity(p_LoLimit), 1, 0) + If(Double.IsPositiveInfinity(p_UpLimit), 1, 0))
            Case 0
                bracketAlgoValue = BracketAlgo.TWO_LIMITS_BISECT
            Case 1
                bracketAlgoValue = BracketAlgo.ONE_LIMIT_ZBRAC
            Case Else
                bracketAlgoValue = BracketAlgo.NO_LIMITS_ZBRAC
        End Select
        Return CreateGoalSeek(p_LoLimit, p_UpLimit, p_ChangingCellVal, p_TargetVal,
                                            bracketAlgoValue, rootFindAlgoValue, p_MaxReps,
                                            p_AccuracyIsPercent, p_Accuracy)
    End Function

    ''' <summary>
    ''' Pass in the function's result at the value returned by the previous call, or at the starting
    ''' value on the first call. Search endings arrive as exceptions, not as return values, so the
    ''' caller's loop ends in a Catch.
    ''' </summary>
    Public Function NextValue(ByVal p_LastResult As Double) As Double
        Dim retCode As GSReturnCode
        Dim nextVal As Double
        retCode = CType(GS_NextVal(m_InternalObject, p_LastResult, nextVal), GSReturnCode)
        If retCode <> GSReturnCode.OK Then
            Throw New GoalSeekException(retCode)
        End If
        Return nextVal
    End Function

    ''' <summary>
    ''' Returns the pair (value tried, result at that value). If a search stops without success,
    ''' such as after EXCEEDED_MAX_REPS, this pair reports the best point found.
    ''' </summary>
    Public Function BestValue() As Tuple(Of Double, Double)
        Dim retCode As GSReturnCode
        Dim bestVal As Double
        Dim bestScore As Double
        retCode = CType(GS_Best(m_InternalObject, bestVal, bestScore), GSReturnCode)
        If retCode <> GSReturnCode.OK Then
            Throw New GoalSeekException(retCode)
        End If
        Return New Tuple(Of Double, Double)(bestVal, bestScore)
    End Function

    ''' <summary>
    ''' Self-check that finds the square root of 2 by seeking x where x*x = 2, with lower limit 0,
    ''' no upper limit and a starting value of 0.
    ''' </summary>
    Public Shared Function Test(ByVal p_MaxNumIterations As Int32, ByVal p_Accuracy As Double) As String
        Dim nextval As Double = 0.0
        Dim resultStr As String = String.Format("MaxNumIterations = {0}, Accuracy = {1}" + vbCrLf + vbCrLf, p_MaxNumIterations, p_Accuracy)
        Dim gs As GoalSeek = Nothing
        Try
            gs = GoalSeek.CreateGoalSeek(0.0, Double.PositiveInfinity, nextval, 2.0, BracketAlgo.ONE_LIMIT_ZBRAC, RootFindAlgo.Ridders, p_MaxNumIterations, False, p_Accuracy)
            ' The loop has no exit condition: it ends only when NextValue throws, either a
            ' GoalSeekException handled below or any other exception, which propagates after the
            ' Finally block runs.
            Do
                nextval = gs.NextValue((nextval * nextval))
            Loop
        Catch ex As GoalSeekException
            Select Case ex.ReturnCode
                Case GSReturnCode.LAST_RESULT_WITHIN_ACCURACY
                    ' NextValue threw before its result could be assigned, so nextval still holds
                    ' the value whose square was within accuracy.
                    Return String.Format(resultStr + "Solution found! Square root of 2 is approximately {0}." + vbCrLf + vbCrLf + "{0} * {0} = {1}", nextval, nextval * nextval)
                Case GSReturnCode.EXCEEDED_MAX_REPS
                    Dim tp As Tuple(Of Double, Double) = gs.BestValue
                    Return String.Format(resultStr + "Couldn't find square root of 2. The best solution found is {0}." + vbCrLf + vbCrLf + "{0} * {0} = {1}", tp.Item1, tp.Item2)
                Case Else
                    Return resultStr + "The algorithm returned an exception: " + System.Enum.GetName(GetType(GSReturnCode), ex.ReturnCode) + "."
            End Select
        Finally
            ' Runs on every exit path, releasing the native state even when a message string is
            ' returned from inside the Catch.
            If gs IsNot Nothing Then gs.Dispose()
        End Try
    End Function

End Class
