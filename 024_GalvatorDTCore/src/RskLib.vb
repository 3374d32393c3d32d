' Wraps a native simulation library that ships as separate 32-bit and 64-bit DLLs, so that the
' rest of the program can call one set of shared methods. Each public method checks
' Environment.Is64BitProcess and forwards its arguments to the import for that bitness, casting
' enum arguments to Short where the native signature needs it. A few wrappers turn a non-zero
' native result into an InvalidOperationException; two of them use ThrowRskLibException, which
' asks the library for exception details before throwing. The core-count wrapper substitutes fixed
' defaults on failure. Nested structures and enums define the values passed across the boundary.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Abstractions.Enums
Imports Galvator.DT.Core.RskLib8net

''' <summary>
''' All members are Shared and the class keeps no state of its own; every call that takes hVars
''' simply passes the caller's handle through to the native library.
''' </summary>
Public Class RskLib

    ''' <summary>
    ''' Each native entry point is declared twice, once per DLL, under the same Alias. P/Invoke
    ''' resolves a DLL only when one of its functions is first called, so a process needs only the
    ''' DLL that matches its own bitness. File names differ only in case, which Windows ignores.
    ''' </summary>
    Private Declare Function RSK4_EndMacro86 Lib "RSKLIB8_x86.DLL" Alias "RSK4_EndMacro" (ByVal hVars As Integer) As Short
    Private Declare Function RSK4_EndMacro64 Lib "RSKLIB8_x64.DLL" Alias "RSK4_EndMacro" (ByVal hVars As Integer) As Short
    ''' <summary>
    ''' Both counters are ByRef, so the native side writes them straight into the caller's
    ''' variables.
    ''' </summary>
    Private Declare Function RSK4_GetSimStats86 Lib "RSKLIB8_X86.DLL" Alias "RSK4_GetSimStats" (ByVal hVars As Integer, ByRef numSims As Integer, ByRef numIters As Integer) As Short
    Private Declare Function RSK4_GetSimStats64 Lib "RSKLIB8_X64.DLL" Alias "RSK4_GetSimStats" (ByVal hVars As Integer, ByRef numSims As Integer, ByRef numIters As Integer) As Short
    ''' <summary>
    ''' The channel and the set/get selector cross as 16-bit Short values. The count is ByRef, so
    ''' one call can both read it and write it back.
    ''' </summary>
    Private Declare Function RSK4_SetGetNumRiskResultsGraphFunctions86 Lib "RSKLIB8_X86.DLL" Alias "RSK4_SetGetNumRiskResultsGraphFunctions" (ByVal hVars As Integer, ByVal channelNum As Short, ByVal setOrGet As Short, ByRef numRiskResultsGraphFunctions As Integer) As Short
    Private Declare Function RSK4_SetGetNumRiskResultsGraphFunctions64 Lib "RSKLIB8_X64.DLL" Alias "RSK4_SetGetNumRiskResultsGraphFunctions" (ByVal hVars As Integer, ByVal channelNum As Short, ByVal setOrGet As Short, ByRef numRiskResultsGraphFunctions As Integer) As Short
    ''' <summary>
    ''' All five counters are ByRef, so the native code can read them and write them. The setOrGet
    ''' Short selects the direction for the call.
    ''' </summary>
    Private Declare Function RSK4_SetGetSimulationParameters86 Lib "RSKLIB8_x86.DLL" Alias "RSK4_SetGetSimulationParameters" (ByVal hVars As Integer, ByVal setOrGet As Short, ByRef numSims As Integer, ByRef numSimsDone As Integer, ByRef itersPerSim As Integer, ByRef itersDoneOnLastSim As Integer, ByRef numStratifications As Integer) As Short
    Private Declare Function RSK4_SetGetSimulationParameters64 Lib "RSKLIB8_x64.DLL" Alias "RSK4_SetGetSimulationParameters" (ByVal hVars As Integer, ByVal setOrGet As Short, ByRef numSims As Integer, ByRef numSimsDone As Integer, ByRef itersPerSim As Integer, ByRef itersDoneOnLastSim As Integer, ByRef numStratifications As Integer) As Short
    Private Declare Function RSK4_StartMacro86 Lib "RSKLIB8_x86.DLL" Alias "RSK4_StartMacro" (ByVal hVars As Integer) As Short
    Private Declare Function RSK4_StartMacro64 Lib "RSKLIB8_x64.DLL" Alias "RSK4_StartMacro" (ByVal hVars As Integer) As Short
    Private Declare Function RSK4_StopSimulation86 Lib "RSKLIB8_X86.DLL" Alias "RSK4_StopSimulation" (ByVal hVars As Integer, ByVal iFunc As Short, ByVal iFlag As Short) As Short
    Private Declare Function RSK4_StopSimulation64 Lib "RSKLIB8_X64.DLL" Alias "RSK4_StopSimulation" (ByVal hVars As Integer, ByVal iFunc As Short, ByVal iFlag As Short) As Short
    ''' <summary>
    ''' Declaring data as ByRef Double passes the address of a single element. The wrapper passes
    ''' the first element of its array, so the native code receives a pointer into the array's
    ''' storage.
    ''' </summary>
    Private Declare Function RSK5_CalcArrayCorrelationCoeffsNet86 Lib "RskLib8_x86.dll" Alias "RSK5_CalcArrayCorrelationCoeffsNet" (ByVal n As Integer, ByRef data As Double, ByVal pearsonOrRank As Integer) As Double
    Private Declare Function RSK5_CalcArrayCorrelationCoeffsNet64 Lib "RskLib8_x64.dll" Alias "RSK5_CalcArrayCorrelationCoeffsNet" (ByVal n As Integer, ByRef data As Double, ByVal pearsonOrRank As Integer) As Double
    Private Declare Function RSK5_GetIterationTime86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_GetIterationTime" (ByVal hVars As Integer, ByVal justMostRecentIteration As Integer, ByVal removeRealTimeResultsTime As Integer) As Double
    Private Declare Function RSK5_GetIterationTime64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_GetIterationTime" (ByVal hVars As Integer, ByVal justMostRecentIteration As Integer, ByVal removeRealTimeResultsTime As Integer) As Double
    ''' <summary>
    ''' The structure is returned by value, so its field order and sizes must match the native
    ''' layout; see RSK5_NORMAL_EXCEL_RECALC_SETTINGS.
    ''' </summary>
    Private Declare Function RSK5_GetNormalExcelRecalcSettings86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_GetNormalExcelRecalcSettings" (ByVal hVars As Integer) As RSK5_NORMAL_EXCEL_RECALC_SETTINGS
    Private Declare Function RSK5_GetNormalExcelRecalcSettings64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_GetNormalExcelRecalcSettings" (ByVal hVars As Integer) As RSK5_NORMAL_EXCEL_RECALC_SETTINGS
    Private Declare Function RSK5_GetRealTimeResultsPause86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_GetRealTimeResultsPause" (ByVal hVars As Integer) As Integer
    Private Declare Function RSK5_GetRealTimeResultsPause64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_GetRealTimeResultsPause" (ByVal hVars As Integer) As Integer
    Private Declare Function RSK5_GetRealTimeResultsPeriod86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_GetRealTimeResultsPeriod" (ByVal hVars As Integer) As Integer
    Private Declare Function RSK5_GetRealTimeResultsPeriod64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_GetRealTimeResultsPeriod" (ByVal hVars As Integer) As Integer
    ''' <summary>
    ''' Declared as Sub because the native routine reports results only through the two ByRef
    ''' integers.
    ''' </summary>
    Private Declare Sub RSK5_GetSamplingIteration86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_GetSamplingIteration" (ByVal hVars As Integer, ByRef simNum As Integer, ByRef iterNum As Integer)
    Private Declare Sub RSK5_GetSamplingIteration64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_GetSamplingIteration" (ByVal hVars As Integer, ByRef simNum As Integer, ByRef iterNum As Integer)
    Private Declare Function RSK5_GetScreenUpdateFlag86 Lib "RSKLIB8_X86.DLL" Alias "RSK5_GetScreenUpdateFlag" (ByVal hVars As Integer) As Short
    Private Declare Function RSK5_GetScreenUpdateFlag64 Lib "RSKLIB8_X64.DLL" Alias "RSK5_GetScreenUpdateFlag" (ByVal hVars As Integer) As Short
    Private Declare Function RSK5_GetSimulationSeed86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_GetSimulationSeed" (ByVal hVars As Integer, ByVal SimNum As Integer) As Integer
    Private Declare Function RSK5_GetSimulationSeed64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_GetSimulationSeed" (ByVal hVars As Integer, ByVal SimNum As Integer) As Integer
    ''' <summary>
    ''' The settings go ByRef, which passes a pointer to the caller's structure rather than a copy
    ''' on the stack.
    ''' </summary>
    Private Declare Sub RSK5_SetNormalExcelRecalcSettings86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_SetNormalExcelRecalcSettings" (ByVal hVars As Integer, ByRef Settings As RSK5_NORMAL_EXCEL_RECALC_SETTINGS)
    Private Declare Sub RSK5_SetNormalExcelRecalcSettings64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_SetNormalExcelRecalcSettings" (ByVal hVars As Integer, ByRef Settings As RSK5_NORMAL_EXCEL_RECALC_SETTINGS)
    Private Declare Sub RSK5_SetRealTimeResultsPause86 Lib "RSKLIB8_X86.DLL" Alias "RSK5_SetRealTimeResultsPause" (ByVal hVars As Integer, ByVal pause As Integer)
    Private Declare Sub RSK5_SetRealTimeResultsPause64 Lib "RSKLIB8_X64.DLL" Alias "RSK5_SetRealTimeResultsPause" (ByVal hVars As Integer, ByVal pause As Integer)
    Private Declare Sub RSK5_SetRealTimeResultsPeriod86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_SetRealTimeResultsPeriod" (ByVal hVars As Integer, ByVal realTimeResultsPeriod As Integer)
    Private Declare Sub RSK5_SetRealTimeResultsPeriod64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_SetRealTimeResultsPeriod" (ByVal hVars As Integer, ByVal realTimeResultsPeriod As Integer)
    Private Declare Sub RSK5_SetSamplingIteration86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_SetSamplingIteration" (ByVal hVars As Integer, ByVal simNum As Integer, ByVal iterNum As Integer)
    Private Declare Sub RSK5_SetSamplingIteration64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_SetSamplingIteration" (ByVal hVars As Integer, ByVal simNum As Integer, ByVal iterNum As Integer)
    Private Declare Sub RSK5_SetSamplingPercentile86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_SetSamplingPercentile" (ByVal hVars As Integer, ByVal percentile As Double)
    Private Declare Sub RSK5_SetSamplingPercentile64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_SetSamplingPercentile" (ByVal hVars As Integer, ByVal percentile As Double)
    Private Declare Sub RSK5_SetScreenUpdateFlag86 Lib "RSKLIB8_X86.DLL" Alias "RSK5_SetScreenUpdateFlag" (ByVal hVars As Integer, ByVal flag As Short)
    Private Declare Sub RSK5_SetScreenUpdateFlag64 Lib "RSKLIB8_X64.DLL" Alias "RSK5_SetScreenUpdateFlag" (ByVal hVars As Integer, ByVal flag As Short)
    ''' <summary>
    ''' The snapshot handle is 64 bits wide in both builds, so the 32-bit import also takes Int64.
    ''' </summary>
    Private Declare Function RSK5_SimResultsSnapshotDeleteVB86 Lib "RSKLIB8_x86.DLL" Alias "RSK5_SimResultsSnapshotDeleteVB" (ByVal handle As Int64) As Integer
    Private Declare Function RSK5_SimResultsSnapshotDeleteVB64 Lib "RSKLIB8_x64.DLL" Alias "RSK5_SimResultsSnapshotDeleteVB" (ByVal handle As Int64) As Integer
    ''' <summary>
    ''' Unicode Declares with BStr ByRef strings let the native code allocate BSTRs. The marshaler
    ''' converts them to .NET Strings on return and frees the native copies.
    ''' </summary>
    Private Declare Unicode Function RSK7_GetExceptionInfoVB86 Lib "RSKLIB8_x86.DLL" Alias "RSK7_GetExceptionInfoVB" (ByVal hVars As Integer, ByVal exceptionId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef messageString As String) As Integer
    Private Declare Unicode Function RSK7_GetExceptionInfoVB64 Lib "RSKLIB8_x64.DLL" Alias "RSK7_GetExceptionInfoVB" (ByVal hVars As Integer, ByVal exceptionId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef messageString As String) As Integer
    ''' <summary>
    ''' Unlike most imports here, this one returns an Integer status that the wrapper checks; the
    ''' two core counts come back through ByRef.
    ''' </summary>
    Private Declare Function RSK8_GetNumCoresForSim86 Lib "RSKLIB8_x86.DLL" Alias "RSK8_GetNumCoresForSim" (ByVal p_FlexAuthorizationHandle As Integer, ByVal p_LicenseSystem As Short, ByRef p_DefaultNumCoresToUse As Integer, ByRef p_MaxLicensedCoresToUse As Integer) As Integer
    Private Declare Function RSK8_GetNumCoresForSim64 Lib "RSKLIB8_x64.DLL" Alias "RSK8_GetNumCoresForSim" (ByVal p_FlexAuthorizationHandle As Integer, ByVal p_LicenseSystem As Short, ByRef p_DefaultNumCoresToUse As Integer, ByRef p_MaxLicensedCoresToUse As Integer) As Integer
    ''' <summary>
    ''' The cell address comes back as a BSTR, and the data type and index come back through ByRef.
    ''' </summary>
    Private Declare Unicode Function RSK7_GetRiskResultsGraphFunctionVB86 Lib "RSKLIB8_X86.DLL" Alias "RSK7_GetRiskResultsGraphFunctionVB" (ByVal hVars As Integer, ByVal channelNum As Short, ByVal index As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef cellAddrString As String, ByRef dataType As Short, ByRef dataIndex As Integer) As Short
    Private Declare Unicode Function RSK7_GetRiskResultsGraphFunctionVB64 Lib "RSKLIB8_X64.DLL" Alias "RSK7_GetRiskResultsGraphFunctionVB" (ByVal hVars As Integer, ByVal channelNum As Short, ByVal index As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef cellAddrString As String, ByRef dataType As Short, ByRef dataIndex As Integer) As Short
    ''' <summary>
    ''' The file name is passed as a BSTR; the Integer result is an exception id that the wrapper
    ''' checks.
    ''' </summary>
    Private Declare Unicode Function RSK7_LoadReviewVB86 Lib "RSKLIB8_x86.DLL" Alias "RSK7_LoadReviewVB" (ByVal hVars As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef fileNameString As String) As Integer
    Private Declare Unicode Function RSK7_LoadReviewVB64 Lib "RSKLIB8_x64.DLL" Alias "RSK7_LoadReviewVB" (ByVal hVars As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef fileNameString As String) As Integer
    Private Declare Unicode Function RSK7_SaveReviewVB86 Lib "RSKLIB8_x86.DLL" Alias "RSK7_SaveReviewVB" (ByVal hVars As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef fileNameString As String) As Integer
    Private Declare Unicode Function RSK7_SaveReviewVB64 Lib "RSKLIB8_x64.DLL" Alias "RSK7_SaveReviewVB" (ByVal hVars As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef fileNameString As String) As Integer

    ''' <summary>
    ''' PreserveSig:=False tells the marshaler that the native function returns an HRESULT and
    ''' passes its Int64 result through a hidden trailing out parameter. A failing HRESULT is raised
    ''' as a .NET exception instead of being returned. The array is marshaled as a SAFEARRAY of
    ''' doubles.
    ''' </summary>
    <DllImport("Rsklib8_x86.dll", EntryPoint:="RSK7_SimResultsSnapshotCreateFromArrayNet", PreserveSig:=False)>
    Private Shared Function RSK7_SimResultsSnapshotCreateFromArrayNet86(ByVal hVars As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef data() As Double, ByVal discreteFlag As Short, ByVal isFormattedAsDate As Integer) As Int64
    End Function
    <DllImport("Rsklib8_x64.dll", EntryPoint:="RSK7_SimResultsSnapshotCreateFromArrayNet", PreserveSig:=False)>
    Private Shared Function RSK7_SimResultsSnapshotCreateFromArrayNet64(ByVal hVars As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef data() As Double, ByVal discreteFlag As Short, ByVal isFormattedAsDate As Integer) As Int64
    End Function
    ''' <summary>
    ''' The session id is marshaled as an ANSI BSTR; PreserveSig:=False maps the native HRESULT to
    ''' an exception and the Integer to the hidden return parameter.
    ''' </summary>
    <DllImport("Rsklib8_x86.dll", EntryPoint:="PCR7_AllocLicenseNet", CharSet:=CharSet.Ansi, PreserveSig:=False)>
    Private Shared Function PCR7_AllocLicenseNet_X86(<MarshalAs(UnmanagedType.AnsiBStr)> ByVal userSessionID As String) As Integer
    End Function
    <DllImport("Rsklib8_x64.dll", EntryPoint:="PCR7_AllocLicenseNet", CharSet:=CharSet.Ansi, PreserveSig:=False)>
    Private Shared Function PCR7_AllocLicenseNet_X64(<MarshalAs(UnmanagedType.AnsiBStr)> ByVal userSessionID As String) As Integer
    End Function
    ''' <summary>
    ''' CharSet here is Unicode, but the explicit AnsiBStr attribute governs how the string
    ''' parameter is marshaled.
    ''' </summary>
    <DllImport("Rsklib8_x86.dll", EntryPoint:="PCR7_FreeLicenseNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function PCR7_FreeLicenseNet_X86(<MarshalAs(UnmanagedType.AnsiBStr)> ByVal userSessionID As String) As Integer
    End Function
    <DllImport("Rsklib8_x64.dll", EntryPoint:="PCR7_FreeLicenseNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function PCR7_FreeLicenseNet_X64(<MarshalAs(UnmanagedType.AnsiBStr)> ByVal userSessionID As String) As Integer
    End Function
    ''' <summary>
    ''' The product handle is a 16-bit out value that the public wrapper converts to a
    ''' LicenseSystem.
    ''' </summary>
    <DllImport("Rsklib8_x86.dll", EntryPoint:="PCR8_GetProductHandleNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function PCR8_GetProductHandleNet_X86(<MarshalAs(UnmanagedType.AnsiBStr)> ByVal userSessionID As String, ByRef productHandle As Short) As Integer
    End Function
    <DllImport("Rsklib8_x64.dll", EntryPoint:="PCR8_GetProductHandleNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function PCR8_GetProductHandleNet_X64(<MarshalAs(UnmanagedType.AnsiBStr)> ByVal userSessionID As String, ByRef productHandle As Short) As Integer
    End Function

    ''' <summary>
    ''' This Declare has no Unicode or Auto modifier, so VB marshals its String arguments as ANSI
    ''' strings.
    ''' </summary>
    Private Declare Sub RSK4_SetVaryDefaults286 Lib "RSKLIB8_x86.DLL" Alias "RSK4_SetVaryDefaults2" (ByVal hVars As Integer, ByVal lowRangeNum As Double, ByVal lowRangeString As String, ByVal highRangeNum As Double, ByVal highRangeString As String, ByVal iRangeType As Integer, ByVal numNormalStepsNum As Integer, ByVal numNormalStepsString As String, ByVal iNumMultiSteps As Integer, ByVal lpDistrib As String)
    Private Declare Sub RSK4_SetVaryDefaults264 Lib "RSKLIB8_x64.DLL" Alias "RSK4_SetVaryDefaults2" (ByVal hVars As Integer, ByVal lowRangeNum As Double, ByVal lowRangeString As String, ByVal highRangeNum As Double, ByVal highRangeString As String, ByVal iRangeType As Integer, ByVal numNormalStepsNum As Integer, ByVal numNormalStepsString As String, ByVal iNumMultiSteps As Integer, ByVal lpDistrib As String)
    ''' <summary>
    ''' The group size goes in by value and the native Integer result is handed back unchanged.
    ''' </summary>
    Private Declare Function RSK4_VaryMultiGroupSize86 Lib "RSKLIB8_x86.DLL" Alias "RSK4_VaryMultiGroupSize" (ByVal hVars As Integer, ByVal varyMultiGroupSize As Integer) As Integer
    Private Declare Function RSK4_VaryMultiGroupSize64 Lib "RSKLIB8_x64.DLL" Alias "RSK4_VaryMultiGroupSize" (ByVal hVars As Integer, ByVal varyMultiGroupSize As Integer) As Integer
    ''' <summary>
    ''' outList is declared as a single ByRef Short so the wrapper can pass the first element of an
    ''' array; numFuncs tells the native side how many elements it may fill.
    ''' </summary>
    Private Declare Sub RSK4_GetVaryCountList86 Lib "RSKLIB8_x86.DLL" Alias "RSK4_GetVaryCountList" (ByVal hVars As Integer, ByRef outList As Short, ByVal numFuncs As Integer)
    Private Declare Sub RSK4_GetVaryCountList64 Lib "RSKLIB8_x64.DLL" Alias "RSK4_GetVaryCountList" (ByVal hVars As Integer, ByRef outList As Short, ByVal numFuncs As Integer)


    ''' <summary>
    ''' Every simple wrapper below follows the same pattern: it picks the 64-bit or the 32-bit
    ''' import from the process bitness and passes the arguments through. None of these wrappers
    ''' inspects a Short status returned by the native function.
    ''' </summary>
    Public Shared Sub RSK4_EndMacro(ByVal p_HVars As Integer)
        If Environment.Is64BitProcess Then
            RSK4_EndMacro64(p_HVars)
        Else
            RSK4_EndMacro86(p_HVars)
        End If
    End Sub
    ''' <summary>
    ''' ByRef parameters are forwarded ByRef, so the native writes reach the caller's variables
    ''' directly.
    ''' </summary>
    Public Shared Sub RSK4_GetSimStats(ByVal p_HVars As Integer, ByRef p_NumSims As Integer, ByRef p_NumIters As Integer)
        If Environment.Is64BitProcess Then
            RSK4_GetSimStats64(p_HVars, p_NumSims, p_NumIters)
        Else
            RSK4_GetSimStats86(p_HVars, p_NumSims, p_NumIters)
        End If
    End Sub
    ''' <summary>
    ''' The enums are cast to Short with their default numbering: Model and ActionSet become 0, and
    ''' Simulation and ActionGet become 1.
    ''' </summary>
    Public Shared Sub RSK4_SetGetNumRiskResultsGraphFunctions(ByVal p_HVars As Integer, ByVal p_Channel As ScanChannel, ByVal p_Action As SetOrGet, ByRef p_NumRiskResultsGraphFunctions As Integer)
        If Environment.Is64BitProcess Then
            RSK4_SetGetNumRiskResultsGraphFunctions64(p_HVars, CShort(p_Channel), CShort(p_Action), p_NumRiskResultsGraphFunctions)
        Else
            RSK4_SetGetNumRiskResultsGraphFunctions86(p_HVars, CShort(p_Channel), CShort(p_Action), p_NumRiskResultsGraphFunctions)
        End If
    End Sub
    ''' <summary>
    ''' Forwards the caller's ByRef counters directly, so any values the native call writes appear
    ''' in the caller's variables when it returns.
    ''' </summary>
    Public Shared Sub RSK4_SetGetSimulationParameters(ByVal p_HVars As Integer, ByVal p_SetOrGet As SetOrGet, ByRef p_NumSims As Integer, ByRef p_NumSimsDone As Integer, ByRef p_ItersPerSim As Integer, ByRef p_ItersDoneOnLastSim As Integer, ByRef p_NumStratifications As Integer)
        If Environment.Is64BitProcess Then
            RSK4_SetGetSimulationParameters64(p_HVars, CShort(p_SetOrGet), p_NumSims, p_NumSimsDone, p_ItersPerSim, p_ItersDoneOnLastSim, p_NumStratifications)
        Else
            RSK4_SetGetSimulationParameters86(p_HVars, CShort(p_SetOrGet), p_NumSims, p_NumSimsDone, p_ItersPerSim, p_ItersDoneOnLastSim, p_NumStratifications)
        End If
    End Sub
    ''' <summary>
    ''' Takes only the handle and passes no other state.
    ''' </summary>
    Public Shared Sub RSK4_StartMacro(ByVal p_HVars As Integer)
        If Environment.Is64BitProcess Then
            RSK4_StartMacro64(p_HVars)
        Else
            RSK4_StartMacro86(p_HVars)
        End If
    End Sub
    ''' <summary>
    ''' Assigning to the function name sets its return value, so the native Short is returned
    ''' unchanged. p_GetOrSet is passed as a raw Short, not as the SetOrGet enum.
    ''' </summary>
    Public Shared Function RSK4_StopSimulation(ByVal p_HVars As Integer, ByVal p_GetOrSet As Short, ByVal p_Flag As Short) As Short
        If Environment.Is64BitProcess Then
            RSK4_StopSimulation = RSK4_StopSimulation64(p_HVars, p_GetOrSet, p_Flag)
        Else
            RSK4_StopSimulation = RSK4_StopSimulation86(p_HVars, p_GetOrSet, p_Flag)
        End If
    End Function
    ''' <summary>
    ''' data(0, 0) must exist, so an empty array throws IndexOutOfRangeException before any native
    ''' call. .NET stores a rectangular array contiguously in row-major order, so the native code
    ''' sees element (0,1) right after (0,0). For example, a 3x2 array is laid out as
    ''' (0,0),(0,1),(1,0),(1,1),(2,0),(2,1).
    ''' </summary>
    Public Shared Function RSK5_CalcArrayCorrelationCoeffsNet(ByVal n As Integer, ByVal data(,) As Double, ByVal pearsonOrRank As Integer) As Double
        If Environment.Is64BitProcess Then
            RSK5_CalcArrayCorrelationCoeffsNet = RSK5_CalcArrayCorrelationCoeffsNet64(n, data(0, 0), pearsonOrRank)
        Else
            RSK5_CalcArrayCorrelationCoeffsNet = RSK5_CalcArrayCorrelationCoeffsNet86(n, data(0, 0), pearsonOrRank)
        End If
    End Function
    ''' <summary>
    ''' Both flags are passed as Integers exactly as given, and the Double result is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function RSK5_GetIterationTime(ByVal hVars As Integer, ByVal justMostRecentIteration As Integer, ByVal removeRealTimeResultsTime As Integer) As Double
        If Environment.Is64BitProcess Then
            RSK5_GetIterationTime = RSK5_GetIterationTime64(hVars, justMostRecentIteration, removeRealTimeResultsTime)
        Else
            RSK5_GetIterationTime = RSK5_GetIterationTime86(hVars, justMostRecentIteration, removeRealTimeResultsTime)
        End If
    End Function
    ''' <summary>
    ''' The structure is returned by value.
    ''' </summary>
    Public Shared Function RSK5_GetNormalExcelRecalcSettings(ByVal hVars As Integer) As RSK5_NORMAL_EXCEL_RECALC_SETTINGS
        If Environment.Is64BitProcess Then
            RSK5_GetNormalExcelRecalcSettings = RSK5_GetNormalExcelRecalcSettings64(hVars)
        Else
            RSK5_GetNormalExcelRecalcSettings = RSK5_GetNormalExcelRecalcSettings86(hVars)
        End If
    End Function
    ''' <summary>
    ''' Returns the native Integer unchanged; the matching setter is RSK5_SetRealTimeResultsPause.
    ''' </summary>
    Public Shared Function RSK5_GetRealTimeResultsPause(ByVal hVars As Integer) As Integer
        If Environment.Is64BitProcess Then
            RSK5_GetRealTimeResultsPause = RSK5_GetRealTimeResultsPause64(hVars)
        Else
            RSK5_GetRealTimeResultsPause = RSK5_GetRealTimeResultsPause86(hVars)
        End If
    End Function
    ''' <summary>
    ''' Both outputs are written by the native code through ByRef; nothing is returned.
    ''' </summary>
    Public Shared Sub RSK5_GetSamplingIteration(ByVal hVars As Integer, ByRef simNum As Integer, ByRef iterNum As Integer)
        If Environment.Is64BitProcess Then
            RSK5_GetSamplingIteration64(hVars, simNum, iterNum)
        Else
            RSK5_GetSamplingIteration86(hVars, simNum, iterNum)
        End If
    End Sub
    ''' <summary>
    ''' The Short flag is returned as is; RSK5_SetScreenUpdateFlag writes the same setting.
    ''' </summary>
    Public Shared Function RSK5_GetScreenUpdateFlag(ByVal hVars As Integer) As Short
        If Environment.Is64BitProcess Then
            RSK5_GetScreenUpdateFlag = RSK5_GetScreenUpdateFlag64(hVars)
        Else
            RSK5_GetScreenUpdateFlag = RSK5_GetScreenUpdateFlag86(hVars)
        End If
    End Function
    ''' <summary>
    ''' p_SimIndex is passed as the native SimNum argument, and the seed comes back as an Integer.
    ''' </summary>
    Public Shared Function RSK5_GetSimulationSeed(ByVal hVars As Integer, ByVal p_SimIndex As Integer) As Integer
        If Environment.Is64BitProcess Then
            RSK5_GetSimulationSeed = RSK5_GetSimulationSeed64(hVars, p_SimIndex)
        Else
            RSK5_GetSimulationSeed = RSK5_GetSimulationSeed86(hVars, p_SimIndex)
        End If
    End Function
    ''' <summary>
    ''' p_Settings arrives ByVal, so the native call receives a pointer to this method's local copy,
    ''' and the caller's structure is never changed.
    ''' </summary>
    Public Shared Sub RSK5_SetNormalExcelRecalcSettings(ByVal hVars As Integer, ByVal p_Settings As RSK5_NORMAL_EXCEL_RECALC_SETTINGS)
        If Environment.Is64BitProcess Then
            RSK5_SetNormalExcelRecalcSettings64(hVars, p_Settings)
        Else
            RSK5_SetNormalExcelRecalcSettings86(hVars, p_Settings)
        End If
    End Sub
    ''' <summary>
    ''' The pause state is an Integer passed by value.
    ''' </summary>
    Public Shared Sub RSK5_SetRealTimeResultsPause(ByVal hVars As Integer, ByVal pauseState As Integer)
        If Environment.Is64BitProcess Then
            RSK5_SetRealTimeResultsPause64(hVars, pauseState)
        Else
            RSK5_SetRealTimeResultsPause86(hVars, pauseState)
        End If
    End Sub
    ''' <summary>
    ''' The getter for the period that RSK5_SetRealTimeResultsPeriod writes.
    ''' </summary>
    Public Shared Function RSK5_GetRealTimeResultsPeriod(ByVal hVars As Integer) As Integer
        If Environment.Is64BitProcess Then
            RSK5_GetRealTimeResultsPeriod = RSK5_GetRealTimeResultsPeriod64(hVars)
        Else
            RSK5_GetRealTimeResultsPeriod = RSK5_GetRealTimeResultsPeriod86(hVars)
        End If
    End Function
    ''' <summary>
    ''' Simulation and iteration numbers are passed by value; RSK5_GetSamplingIteration reads them
    ''' back.
    ''' </summary>
    Public Shared Sub RSK5_SetSamplingIteration(ByVal hVars As Integer, ByVal simNum As Integer, ByVal iterNum As Integer)
        If Environment.Is64BitProcess Then
            RSK5_SetSamplingIteration64(hVars, simNum, iterNum)
        Else
            RSK5_SetSamplingIteration86(hVars, simNum, iterNum)
        End If
    End Sub
    ''' <summary>
    ''' The percentile Double is forwarded without any range check.
    ''' </summary>
    Public Shared Sub RSK5_SetSamplingPercentile(ByVal hVars As Integer, ByVal p_Percentile As Double)
        If Environment.Is64BitProcess Then
            RSK5_SetSamplingPercentile64(hVars, p_Percentile)
        Else
            RSK5_SetSamplingPercentile86(hVars, p_Percentile)
        End If
    End Sub
    ''' <summary>
    ''' The flag is a Short passed straight through, with no validation.
    ''' </summary>
    Public Shared Sub RSK5_SetScreenUpdateFlag(ByVal hVars As Integer, ByVal flag As Short)
        If Environment.Is64BitProcess Then
            RSK5_SetScreenUpdateFlag64(hVars, flag)
        Else
            RSK5_SetScreenUpdateFlag86(hVars, flag)
        End If
    End Sub
    ''' <summary>
    ''' VB's Long is Int64, so the handle needs no conversion for either import.
    ''' </summary>
    Public Shared Sub RSK5_SimResultsSnapshotDelete(ByVal p_SnapshotHandle As Long)
        Dim retVal As Integer
        If Environment.Is64BitProcess Then
            retVal = RSK5_SimResultsSnapshotDeleteVB64(p_SnapshotHandle)
        Else
            retVal = RSK5_SimResultsSnapshotDeleteVB86(p_SnapshotHandle)
        End If

        ' Any non-zero native result counts as failure; the message is fixed and carries no native
        ' details.
        If retVal <> 0 Then
            Throw New InvalidOperationException("Unable to free datasnapshot.")
        End If
    End Sub

    ''' <summary>
    ''' The native call returns an exception id instead of throwing, and zero means success.
    ''' </summary>
    Public Shared Sub RSK7_LoadReviewFile(ByVal hVars As Integer, ByVal p_FileName As String)
        Dim ret As Integer
        If Environment.Is64BitProcess Then
            ret = RSK7_LoadReviewVB64(hVars, p_FileName)
        Else
            ret = RSK7_LoadReviewVB86(hVars, p_FileName)
        End If

        ' A non-zero id is converted into a managed exception so that failures cannot go
        ' unnoticed.
        If (ret <> 0) Then

            ' The native entry point's name is passed so that it appears in the exception text.
            ThrowRskLibException(hVars, ret, "RSK7_LoadReviewVB")
        End If

    End Sub
    ''' <summary>
    ''' Mirrors RSK7_LoadReviewFile: a non-zero id from the native save is turned into an
    ''' InvalidOperationException that names the call.
    ''' </summary>
    Public Shared Sub RSK7_SaveReviewFile(ByVal hVars As Integer, ByVal p_FileName As String)
        Dim ret As Integer
        If (Environment.Is64BitProcess) Then
            ret = RSK7_SaveReviewVB64(hVars, p_FileName)
        Else
            ret = RSK7_SaveReviewVB86(hVars, p_FileName)
        End If

        If (ret <> 0) Then
            ThrowRskLibException(hVars, ret, "RSK7_SaveReviewVB")
        End If

    End Sub
    ''' <summary>
    ''' The license system enum is cast to Short for the native call; the two counts come back
    ''' ByRef.
    ''' </summary>
    Public Shared Sub RSK8_GetNumCoresForSim(ByVal p_AuthorizationHandle As Integer, ByVal p_LicenseSystem As LicenseSystem, ByRef p_DefaultNumCoresToUse As Integer, ByRef p_MaxLicensedCoresToUse As Integer)
        Dim ret As Integer
        If (Environment.Is64BitProcess) Then
            ret = RSK8_GetNumCoresForSim64(p_AuthorizationHandle, CShort(p_LicenseSystem), p_DefaultNumCoresToUse, p_MaxLicensedCoresToUse)
        Else
            ret = RSK8_GetNumCoresForSim86(p_AuthorizationHandle, CShort(p_LicenseSystem), p_DefaultNumCoresToUse, p_MaxLicensedCoresToUse)
        End If

        'If API call fails for some reason, default to 4 cores
        If ret <> 0 Then
            ' The fallback also caps the licensed maximum at 8, so after a failure the caller sees
            ' default 4 and maximum 8 whatever the ByRef variables held before.
            p_DefaultNumCoresToUse = 4
            p_MaxLicensedCoresToUse = 8
        End If
    End Sub
    ''' <summary>
    ''' The cell address string comes back ByRef from the native BSTR, and p_FunctionIndex selects
    ''' which entry is read on the chosen channel.
    ''' </summary>
    Public Shared Sub RSK7_GetRiskResultsGraphFunctionVB(ByVal p_HVars As Integer, ByVal p_Channel As ScanChannel, ByVal p_FunctionIndex As Integer, ByRef p_CellAddrString As String, ByRef p_DataType As Short, ByRef p_DataIndex As Integer)
        If Environment.Is64BitProcess Then
            RSK7_GetRiskResultsGraphFunctionVB64(p_HVars, CShort(p_Channel), p_FunctionIndex, p_CellAddrString, p_DataType, p_DataIndex)
        Else
            RSK7_GetRiskResultsGraphFunctionVB86(p_HVars, CShort(p_Channel), p_FunctionIndex, p_CellAddrString, p_DataType, p_DataIndex)
        End If
    End Sub

    ''' <summary>
    ''' The period is passed by value, with no range check.
    ''' </summary>
    Public Shared Sub RSK5_SetRealTimeResultsPeriod(ByVal hVars As Integer, ByVal p_Period As Integer)
        If Environment.Is64BitProcess Then
            RSK5_SetRealTimeResultsPeriod64(hVars, p_Period)
        Else
            RSK5_SetRealTimeResultsPeriod86(hVars, p_Period)
        End If
    End Sub

    ''' <summary>
    ''' The ByRef SafeArray parameter lets the native side replace the caller's array reference.
    ''' Because the imports use PreserveSig:=False, a native failure surfaces here as an exception,
    ''' not as a return code. The Int64 result has the same width as the handle that
    ''' RSK5_SimResultsSnapshotDelete takes.
    ''' </summary>
    Public Shared Function RSK7_SimResultsSnapshotCreateFromArrayNet(ByVal hVars As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef data() As Double, ByVal discreteFlag As Short, ByVal isFormattedAsDate As Integer) As Int64
        If Environment.Is64BitProcess Then
            RSK7_SimResultsSnapshotCreateFromArrayNet = RSK7_SimResultsSnapshotCreateFromArrayNet64(hVars, data, discreteFlag, isFormattedAsDate)
        Else
            RSK7_SimResultsSnapshotCreateFromArrayNet = RSK7_SimResultsSnapshotCreateFromArrayNet86(hVars, data, discreteFlag, isFormattedAsDate)
        End If
    End Function

    ''' <summary>
    ''' Always throws when p_ExceptionId is non-zero and does nothing for zero, so callers can call
    ''' it unconditionally after a native call.
    ''' </summary>
    Private Shared Sub ThrowRskLibException(ByVal hVars As Integer, ByVal p_ExceptionId As Integer, Optional ByVal p_CallName As String = Nothing)
        If (p_ExceptionId <> 0) Then
            ' The three strings start as Nothing; the BStr ByRef marshaling replaces them with
            ' whatever the native lookup returns.
            Dim exceptionName As String = Nothing
            Dim methodName As String = Nothing
            Dim messageString As String = Nothing

            Dim ret As Integer
            ' Looks up the details for the id using the same hVars handle that produced it.
            If (Environment.Is64BitProcess) Then
                ret = RSK7_GetExceptionInfoVB64(hVars, p_ExceptionId, exceptionName, methodName, messageString)
            Else
                ret = RSK7_GetExceptionInfoVB86(hVars, p_ExceptionId, exceptionName, methodName, messageString)
            End If

            ' The message is built from a fixed prefix, then the optional call name, then the
            ' native details, each on its own line.
            Dim message As String = "A rsklib exception occurred."
            ' p_CallName is Optional with a Nothing default, so callers that omit it get no "Call
            ' =" line.
            If (p_CallName IsNot Nothing) Then
                message = message & vbCrLf & "Call = " & p_CallName
            End If

            If (ret <> 0) Then
                message = message & vbCrLf & "Exception = " & exceptionName
                message = message & vbCrLf & "Method = " & methodName
                message = message & vbCrLf & "Message = " & messageString
            End If

            ' Always InvalidOperationException, whatever kind of exception the native library
            ' reports, so callers need to catch only this one type.
            Throw New InvalidOperationException(message)
        End If
    End Sub

    ''' <summary>
    ''' Returns the Integer produced by the PreserveSig:=False import; a failing HRESULT has already
    ''' been raised as an exception.
    ''' </summary>
    Public Shared Function PCR7_AllocLicenseNet(ByVal UserSessionID As String) As Integer
        If Environment.Is64BitProcess Then
            Return PCR7_AllocLicenseNet_X64(UserSessionID)
        Else
            Return PCR7_AllocLicenseNet_X86(UserSessionID)
        End If
    End Function

    ''' <summary>
    ''' Takes the same session id string as PCR7_AllocLicenseNet and returns the import's Integer
    ''' result unchanged.
    ''' </summary>
    Public Shared Function PCR7_FreeLicenseNet(ByVal UserSessionID As String) As Integer
        If Environment.Is64BitProcess Then
            Return PCR7_FreeLicenseNet_X64(UserSessionID)
        Else
            Return PCR7_FreeLicenseNet_X86(UserSessionID)
        End If
    End Function

    ''' <summary>
    ''' The import writes a 16-bit Short, so a local Short receives it and is then converted to
    ''' LicenseSystem.
    ''' </summary>
    Public Shared Function PCR8_GetProductHandleNet(ByVal UserSessionID As String, ByRef p_LicenseSystem As LicenseSystem) As Integer
        If Environment.Is64BitProcess Then
            Dim p As Short
            PCR8_GetProductHandleNet = PCR8_GetProductHandleNet_X64(UserSessionID, p)
            ' CType does not validate enum members, so a native value with no matching
            ' LicenseSystem member is kept as a plain number.
            p_LicenseSystem = CType(p, LicenseSystem)

        Else
            Dim p As Short
            PCR8_GetProductHandleNet = PCR8_GetProductHandleNet_X86(UserSessionID, p)
            p_LicenseSystem = CType(p, LicenseSystem)

        End If

    End Function

    ''' <summary>
    ''' All arguments go through unchanged; the string arguments are marshaled as ANSI by the
    ''' Declare.
    ''' </summary>
    Public Shared Sub RSK4_SetVaryDefaults2(ByVal p_HVars As Integer, ByVal p_LowRangeNum As Double, ByVal p_LowRangeString As String, ByVal p_HighRangeNum As Double, ByVal p_HighRangeString As String, ByVal p_RangeType As Integer, ByVal p_NumNormalStepsNum As Integer, ByVal p_NumNormalStepsString As String, ByVal p_NumMultiSteps As Integer, ByVal p_DistributionName As String)
        If Environment.Is64BitProcess Then
            RSK4_SetVaryDefaults264(p_HVars, p_LowRangeNum, p_LowRangeString, p_HighRangeNum, p_HighRangeString, p_RangeType, p_NumNormalStepsNum, p_NumNormalStepsString, p_NumMultiSteps, p_DistributionName)
        Else
            RSK4_SetVaryDefaults286(p_HVars, p_LowRangeNum, p_LowRangeString, p_HighRangeNum, p_HighRangeString, p_RangeType, p_NumNormalStepsNum, p_NumNormalStepsString, p_NumMultiSteps, p_DistributionName)
        End If
    End Sub

    ''' <summary>
    ''' Returns the native Integer result unchanged.
    ''' </summary>
    Public Shared Function RSK4_VaryMultiGroupSize(ByVal p_HVars As Integer, ByVal p_VaryMultiGroupSize As Integer) As Integer
        If Environment.Is64BitProcess Then
            RSK4_VaryMultiGroupSize = RSK4_VaryMultiGroupSize64(p_HVars, p_VaryMultiGroupSize)
        Else
            RSK4_VaryMultiGroupSize = RSK4_VaryMultiGroupSize86(p_HVars, p_VaryMultiGroupSize)
        End If
    End Function
    ''' <summary>
    ''' p_OutList must be allocated by the caller with the desired length; an empty or Nothing array
    ''' throws before the native call. The array's Length becomes numFuncs, so for example a
    ''' 5-element array lets the native side fill indices 0 to 4.
    ''' </summary>
    Public Shared Sub RSK4_GetVaryCountList(ByVal p_HVars As Integer, ByRef p_OutList() As Short)
        If Environment.Is64BitProcess Then
            RSK4_GetVaryCountList64(p_HVars, p_OutList(0), p_OutList.Length)
        Else
            RSK4_GetVaryCountList86(p_HVars, p_OutList(0), p_OutList.Length)
        End If
    End Sub
    ''' <summary>
    ''' This structure crosses the native boundary by value and ByRef. VB structures use sequential
    ''' layout, so the three private fields define the native layout in declaration order: Integer,
    ''' then a 4-byte enum, then Double. Reordering or retyping the fields changes what the native
    ''' side reads.
    ''' </summary>
    Public Structure RSK5_NORMAL_EXCEL_RECALC_SETTINGS
        Private _UseRandomSamples As Integer
        ''' <summary>
        ''' SamplingTypes has Integer as its underlying type, so this field occupies 4 bytes in the
        ''' layout.
        ''' </summary>
        Private _StaticValuesSamplingType As SamplingTypes
        Private _Percentile As Double
        Property UseRandomSamples() As Integer
            Get
                Return _UseRandomSamples
            End Get
            Set(ByVal value As Integer)
                _UseRandomSamples = value
            End Set
        End Property
        Property StaticValuesSamplingType() As SamplingTypes
            Get
                Return _StaticValuesSamplingType
            End Get
            Set(ByVal value As SamplingTypes)
                _StaticValuesSamplingType = value
            End Set
        End Property
        Property Percentile() As Double
            Get
                Return _Percentile
            End Get
            Set(ByVal value As Double)
                _Percentile = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a preset with UseRandomSamples 1, StaticValuesSamplingType MonteCarlo (numeric 2)
        ''' and Percentile 0.5.
        ''' </summary>
        Shared Function RandomSampling() As RSK5_NORMAL_EXCEL_RECALC_SETTINGS
            Return New RSK5_NORMAL_EXCEL_RECALC_SETTINGS() With {
            .UseRandomSamples = 1,
            .StaticValuesSamplingType = SamplingTypes.MonteCarlo,
            .Percentile = 0.5
            }
        End Function
    End Structure

    ''' <summary>
    ''' A plain value holder with a name, a status string and an iteration count; its properties
    ''' simply read and write the backing fields.
    ''' </summary>
    Public Structure WorkerStatusVB
        Private _Name As String
        Private _NumIterationsRun As Integer
        Private _Status As String
        Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property
        Property NumIterationsRun() As Integer
            Get
                Return _NumIterationsRun
            End Get
            Set(ByVal value As Integer)
                _NumIterationsRun = value
            End Set
        End Property
        Property Status() As String
            Get
                Return _Status
            End Get
            Set(ByVal value As String)
                _Status = value
            End Set
        End Property
    End Structure
    ''' <summary>
    ''' Numbering starts at 0 for TrueExpectedValue and runs to 3 for LatinHypercube. The explicit 7
    ''' below restarts the count, so 4 to 6 have no member.
    ''' </summary>
    Public Enum SamplingTypes
        TrueExpectedValue
        CorrectedExpectedValue
        MonteCarlo
        LatinHypercube
        ''' <summary>
        ''' Members after this one count up from 7, so PDF_P_TO_X is 8, SIM_RESULTS is 19 and Noop
        ''' is 22. Inserting a member shifts every later value.
        ''' </summary>
        PDF_X_TO_P = 7
        PDF_P_TO_X
        TOP_RANK
        PDF_X_TO_Y
        PDF_MIN
        PDF_MAX
        PDF_VAR
        PDF_SKEWNESS
        PDF_KURTOSIS
        PDF_MODE
        PDF_X_TO_Q
        PDF_Q_TO_X
        SIM_RESULTS
        CurrentValue
        DefinedValue
        Noop
    End Enum
    ''' <summary>
    ''' Cast to Short for the native channel argument: Model is 0 and Simulation is 1.
    ''' </summary>
    Public Enum ScanChannel
        Model
        Simulation
    End Enum
    ''' <summary>
    ''' Cast to Short for the native setOrGet argument: ActionSet is 0 and ActionGet is 1.
    ''' </summary>
    Public Enum SetOrGet
        ActionSet
        ActionGet
    End Enum
End Class
