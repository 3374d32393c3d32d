' Binds managed code to the native engine XLL, which exists as a 32-bit and a 64-bit build, so
' each native entry point is declared twice and a public Shared wrapper picks the declaration that
' matches Environment.Is64BitProcess. Start-up runs through InitializeXLL: it probes Excel for a
' loaded engine version, loads and registers the XLL when none answers, then hands the add-in's
' identity to the engine. UnInitializeXLL reverses the registration of application information.
' Most wrappers turn a nonzero native return code into a DtoolsException. Several optimizer
' wrappers disable the host application around the native call and put back its earlier enabled
' state afterwards.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core.RskLib
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports System.IO
Imports Galvator.DT.Simulation.Excel

Partial Public Class Dtools

#Region "Internal Dtools Constants/Enums"

    ''' <summary>
    ''' Application id that InitializeForRISKOptimizer and UnInitializeForRISKOptimizer both hand to
    ''' the engine, in place of the product value InitializeXLL passes. Because both calls share
    ''' this one constant, the uninitialize always names the same id that was registered.
    ''' </summary>
    Private Const RISKOPTIMIZER_DTOOLS_ID As Short = 6

    ''' <summary>
    ''' Sent to the XLL as a raw Short channelNum by IdentifyDataSource, RiskUpdateWorkbookGuids,
    ''' RiskProcessVaryFuncs2 and RiskVaryCount. The numeric values are the contract with native
    ''' code, so reordering or renumbering members changes what the engine receives.
    ''' </summary>
    Public Enum Channel As Short
        ModelScan = 0
        Simulation = 1
        All = 2
        Raw = 3
    End Enum

    ''' <summary>
    ''' Passed to RiskProcessVaryFuncs2, where the Short value is widened to the native Integer
    ''' funcFlag. The members run 0 through 6 in declaration order, and the XLL reads them only by
    ''' number, so they must stay in step with the engine.
    ''' </summary>
    Public Enum FunctionFlag As Short
        UpdateRiskVary = 0
        RemoveRiskAutoVary = 1
        RemoveRiskVaryAll = 2
        RemoveRiskAll = 3
        RemoveRiskAutoVaryTemp = 4
        UpdateRiskAutoVary = 5
        All = 6
    End Enum

#End Region

#Region "Internal Dtools Native APIs"

#Region "Kernel32 APIs"
    ' Declare function about Dll loading
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr
#End Region

#Region "Internal Dtools APIs"
    ''' <summary>
    ''' Declare binds lazily by module name when first called. The six macro strings are ByRef
    ''' BSTRs, so the engine could write to them. The names array goes through a plain Object
    ''' parameter, which the interop marshaller sends as a VARIANT wrapping the array. The Short
    ''' Cancelled is an out flag the caller reads after the call.
    ''' </summary>
    Private Declare Function SetupSim8x86 Lib "DTOOLS8_X86.XLL" Alias "SetupSim8" (ByVal p_MultiCoreUsage As Integer, ByVal p_MaxCoresToUse As Integer, ByVal NumSimulations As Integer, ByVal SimulationNamesStringArray As Object, ByVal NumIterations As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef BeforeSimulationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef BeforeIterationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef AfterIterationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef AfterSimulationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef AfterSimulationPrivateMacroString As String, ByVal PauseOnErr As Integer, ByVal UpdateDisplay As Integer, ByVal RandomNumberGenerator As Integer, ByVal Seed As Integer, ByVal useSameRandomNumberStreamForEachSim As Integer, ByVal SamplingType As Integer, ByVal SaveSamplesMode As Integer, ByVal RealTimeUpdatePeriod As Integer, ByVal ConvergenceTestingEnabled As Integer, ByVal ConvergenceTestingPeriod As Integer, ByVal ConvergenceTestAllOutputs As Integer, ByVal ConvergenceTolerance As Double, ByVal ConvergenceConfidenceLevel As Double, ByVal ConvergenceMeanTest As Integer, ByVal ConvergenceStdDeviationTest As Integer, ByVal ConvergencePercentileTest As Integer, ByVal ConvergencePercentileToTest As Double, ByVal IsAdvancedAnalysis As Integer, ByVal SmartSensitivityAnalysisEnabled As Integer, ByVal UpdateStatisticFunctionsMethod As Integer, ByVal MacroRecalcSamplingMode As Integer, ByVal p_ShowProgressOnStatusBar As Integer, ByVal p_CorrelationEnabledState As Integer, ByRef Cancelled As Short) As Integer
    ''' <summary>
    ''' The 64-bit twin must keep exactly the x86 parameter list, because the SetupSim8 wrapper
    ''' forwards the same argument list to whichever declaration matches the process bitness.
    ''' </summary>
    Private Declare Function SetupSim8x64 Lib "DTOOLS8_X64.XLL" Alias "SetupSim8" (ByVal p_MultiCoreUsage As Integer, ByVal p_MaxCoresToUse As Integer, ByVal NumSimulations As Integer, ByVal SimulationNamesStringArray As Object, ByVal NumIterations As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef BeforeSimulationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef BeforeIterationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef AfterIterationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef AfterSimulationMacroString As String, <MarshalAs(UnmanagedType.BStr)> ByRef AfterSimulationPrivateMacroString As String, ByVal PauseOnErr As Integer, ByVal UpdateDisplay As Integer, ByVal RandomNumberGenerator As Integer, ByVal Seed As Integer, ByVal useSameRandomNumberStreamForEachSim As Integer, ByVal SamplingType As Integer, ByVal SaveSamplesMode As Integer, ByVal RealTimeUpdatePeriod As Integer, ByVal ConvergenceTestingEnabled As Integer, ByVal ConvergenceTestingPeriod As Integer, ByVal ConvergenceTestAllOutputs As Integer, ByVal ConvergenceTolerance As Double, ByVal ConvergenceConfidenceLevel As Double, ByVal ConvergenceMeanTest As Integer, ByVal ConvergenceStdDeviationTest As Integer, ByVal ConvergencePercentileTest As Integer, ByVal ConvergencePercentileToTest As Double, ByVal IsAdvancedAnalysis As Integer, ByVal SmartSensitivityAnalysisEnabled As Integer, ByVal UpdateStatisticFunctionsMethod As Integer, ByVal MacroRecalcSamplingMode As Integer, ByVal p_ShowProgressOnStatusBar As Integer, ByVal p_CorrelationEnabledState As Integer, ByRef Cancelled As Short) As Integer

    ''' <summary>
    ''' The module names here use lower-case x86/x64 while most others are upper case. Windows
    ''' resolves file names case-insensitively, so both spellings reach the same loaded XLL. The
    ''' Workbook argument crosses as a COM interface pointer.
    ''' </summary>
    Private Declare Sub DeleteRsklibDataFromWorkbook86 Lib "DTOOLS8_x86.XLL" Alias "DeleteRsklibDataFromWorkbook" (ByVal wb As Microsoft.Office.Interop.Excel.Workbook)
    Private Declare Sub DeleteRsklibDataFromWorkbook64 Lib "DTOOLS8_x64.XLL" Alias "DeleteRsklibDataFromWorkbook" (ByVal wb As Microsoft.Office.Interop.Excel.Workbook)

    ''' <summary>
    ''' Takes no arguments and returns no status, so a failure inside the engine is not reported to
    ''' managed code through this call.
    ''' </summary>
    Private Declare Sub DeleteSwappedHiddenSheets64 Lib "DTOOLS8_x64.XLL" Alias "DeleteSwappedHiddenSheets" ()
    Private Declare Sub DeleteSwappedHiddenSheets86 Lib "DTOOLS8_x86.XLL" Alias "DeleteSwappedHiddenSheets" ()

    ''' <summary>
    ''' Declared Unicode because the entry point is the wide-character variant. The three
    ''' distribution names go as BSTRs, and snapshotHandle is a 64-bit Long that the engine fills
    ''' in.
    ''' </summary>
    Private Declare Unicode Function GenerateSnapshotFromRiskCompoundW64 Lib "DTOOLS8_x64.XLL" Alias "GenerateSnapshotFromRiskCompoundW" (<MarshalAs(UnmanagedType.BStr)> ByRef compoundDistNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef frequencyDistNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef severityDistNameString As String, ByVal frequencyValue As Double, ByVal numPoints As Integer, ByRef snapshotHandle As Long) As Integer
    Private Declare Unicode Function GenerateSnapshotFromRiskCompoundW86 Lib "DTOOLS8_x86.XLL" Alias "GenerateSnapshotFromRiskCompoundW" (<MarshalAs(UnmanagedType.BStr)> ByRef compoundDistNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef frequencyDistNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef severityDistNameString As String, ByVal frequencyValue As Double, ByVal numPoints As Integer, ByRef snapshotHandle As Long) As Integer

    ''' <summary>
    ''' The IntPtr parameter has the width of the process pointer, so the same managed signature
    ''' works for both builds. It takes the same handle type that MakeDataProxy and
    ''' MakeDataProxyFromMatrix return.
    ''' </summary>
    Private Declare Sub FreeDataProxy86 Lib "DTOOLS8_x86.XLL" Alias "FreeDataProxy" (ByVal dataProxy As IntPtr)
    Private Declare Sub FreeDataProxy64 Lib "DTOOLS8_x64.XLL" Alias "FreeDataProxy" (ByVal dataProxy As IntPtr)

    ''' <summary>
    ''' Returns the coefficient for the variable pair (i, j) held in a proxy. Nothing here checks i
    ''' or j against the proxy's variable count.
    ''' </summary>
    Private Declare Function GetDataProxyCorrelationCoefficient86 Lib "DTOOLS8_x86.XLL" Alias "GetDataProxyCorrelationCoefficient" (ByVal dataProxy As IntPtr, ByVal i As Integer, ByVal j As Integer) As Double
    Private Declare Function GetDataProxyCorrelationCoefficient64 Lib "DTOOLS8_x64.XLL" Alias "GetDataProxyCorrelationCoefficient" (ByVal dataProxy As IntPtr, ByVal i As Integer, ByVal j As Integer) As Double

    ''' <summary>
    ''' Returns a 64-bit Long, the same type GenerateSnapshotFromRiskCompound uses for its snapshot
    ''' handle.
    ''' </summary>
    Private Declare Function GetDataProxySnapshot86 Lib "DTOOLS8_x86.XLL" Alias "GetDataProxySnapshot" (ByVal dataProxy As IntPtr, ByVal index As Integer) As Long
    Private Declare Function GetDataProxySnapshot64 Lib "DTOOLS8_x64.XLL" Alias "GetDataProxySnapshot" (ByVal dataProxy As IntPtr, ByVal index As Integer) As Long

    ''' <summary>
    ''' The Boolean return uses the default marshalling for Declare, a 4-byte Win32 BOOL where any
    ''' nonzero value reads as True.
    ''' </summary>
    Private Declare Function GetDataProxyVariableHasData64 Lib "DTOOLS8_x64.XLL" Alias "GetDataProxyVariableHasData" (ByVal dataProxy As IntPtr, ByVal index As Integer) As Boolean
    Private Declare Function GetDataProxyVariableHasData86 Lib "DTOOLS8_x86.XLL" Alias "GetDataProxyVariableHasData" (ByVal dataProxy As IntPtr, ByVal index As Integer) As Boolean

    ''' <summary>
    ''' Takes no arguments. InitializeXLL returns this value as its success result, and
    ''' UnInitializeXLL returns it after unregistering.
    ''' </summary>
    Private Declare Function GetDtoolsInstanceId86 Lib "DTOOLS8_x86.XLL" Alias "GetDtoolsInstanceId" () As Integer
    Private Declare Function GetDtoolsInstanceId64 Lib "DTOOLS8_x64.XLL" Alias "GetDtoolsInstanceId" () As Integer

    ''' <summary>
    ''' Uses AnsiBStr for its three out strings, so the engine fills them as ANSI-encoded BSTRs
    ''' rather than the wide BSTRs used by most declarations here.
    ''' </summary>
    Private Declare Function GetExceptionInfoVB86 Lib "DTOOLS8_x86.XLL" Alias "GetExceptionInfoVB" (ByVal exceptionId As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef exceptionName As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef methodName As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef message As String) As Integer
    Private Declare Function GetExceptionInfoVB64 Lib "DTOOLS8_x64.XLL" Alias "GetExceptionInfoVB" (ByVal exceptionId As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef exceptionName As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef methodName As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef message As String) As Integer

    ''' <summary>
    ''' The result is returned as a BSTR. The marshaller converts it to a managed String and frees
    ''' the native string.
    ''' </summary>
    Private Declare Unicode Function GetInputNameFromCellAddrAndIndex86 Lib "DTOOLS8_x86.XLL" Alias "GetInputNameFromCellAddrAndIndex" (<MarshalAs(UnmanagedType.BStr)> ByVal p_FQRangeAddress As String, ByVal p_InputIndex As Integer) As <MarshalAs(UnmanagedType.BStr)> String
    Private Declare Unicode Function GetInputNameFromCellAddrAndIndex64 Lib "DTOOLS8_x64.XLL" Alias "GetInputNameFromCellAddrAndIndex" (<MarshalAs(UnmanagedType.BStr)> ByVal p_FQRangeAddress As String, ByVal p_InputIndex As Integer) As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' Returns a Short error code, and the found flag, data type and data index come back through
    ''' ByRef parameters. dataSourceIsCellReference is an input Short, not a Boolean.
    ''' </summary>
    Private Declare Unicode Function IdentifyDataSource86 Lib "DTOOLS8_x86.XLL" Alias "IdentifyDataSourceW" (ByVal hVars As Integer, ByVal channelNum As Short, <MarshalAs(UnmanagedType.BStr)> ByRef dataSourceString As String, ByVal dataSourceIsCellReference As Short, ByRef dataType As Short, ByRef dataIndex As Integer, ByRef found As Short) As Short
    Private Declare Unicode Function IdentifyDataSource64 Lib "DTOOLS8_x64.XLL" Alias "IdentifyDataSourceW" (ByVal hVars As Integer, ByVal channelNum As Short, <MarshalAs(UnmanagedType.BStr)> ByRef dataSourceString As String, ByVal dataSourceIsCellReference As Short, ByRef dataType As Short, ByRef dataIndex As Integer, ByRef found As Short) As Short

    ''' <summary>
    ''' Both Excel and the callback object are marshalled as IDispatch, so the engine can call back
    ''' through late binding. The alias points at the third variant of the entry point, which takes
    ''' the help path, fit-function permission and licence system.
    ''' </summary>
    Private Declare Sub InitializeXlaInformation86 Lib "DTOOLS8_x86.XLL" Alias "InitializeXlaInformation3VB" (<MarshalAs(UnmanagedType.IDispatch)> ByVal xlApplication As Object, <MarshalAs(UnmanagedType.IDispatch)> ByVal callbackObject As Object, ByVal appId As Short, <MarshalAs(UnmanagedType.BStr)> ByRef fullyQualifiedXlaFileNameString As String, ByVal languageID As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef appVersionString As String, ByVal p_AuthorizationHandle As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef p_HelpFilePath As String, ByVal p_RiskFitFuncsAllowed As Integer, ByVal licenseSystem As Short)
    Private Declare Sub InitializeXlaInformation64 Lib "DTOOLS8_x64.XLL" Alias "InitializeXlaInformation3VB" (<MarshalAs(UnmanagedType.IDispatch)> ByVal xlApplication As Object, <MarshalAs(UnmanagedType.IDispatch)> ByVal callbackObject As Object, ByVal appId As Short, <MarshalAs(UnmanagedType.BStr)> ByRef fullyQualifiedXlaFileNameString As String, ByVal languageID As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef appVersionString As String, ByVal p_AuthorizationHandle As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef p_HelpFilePath As String, ByVal p_RiskFitFuncsAllowed As Integer, ByVal licenseSystem As Short)

    ''' <summary>
    ''' The three BSTRs are ByRef, so the engine can replace each string. The
    ''' MakeAllInputsIdentifiers wrapper passes them straight through to its own ByRef parameters.
    ''' </summary>
    Private Declare Unicode Function MakeAllInputsIdentifiers86 Lib "DTOOLS8_x86.XLL" Alias "MakeAllInputsIdentifiersW" (<MarshalAs(UnmanagedType.BStr)> ByRef badCellAddrString As String, <MarshalAs(UnmanagedType.BStr)> ByRef badInput1String As String, <MarshalAs(UnmanagedType.BStr)> ByRef badInput2String As String) As Integer
    Private Declare Unicode Function MakeAllInputsIdentifiers64 Lib "DTOOLS8_x64.XLL" Alias "MakeAllInputsIdentifiersW" (<MarshalAs(UnmanagedType.BStr)> ByRef badCellAddrString As String, <MarshalAs(UnmanagedType.BStr)> ByRef badInput1String As String, <MarshalAs(UnmanagedType.BStr)> ByRef badInput2String As String) As Integer

    ''' <summary>
    ''' Takes the range address as a null-terminated wide string (LPWStr), not a BSTR. Layout,
    ''' exclusion mode and correlation method travel as plain integers.
    ''' </summary>
    Private Declare Function MakeDataProxy86 Lib "DTOOLS8_x86.XLL" Alias "MakeDataProxy" (<MarshalAs(UnmanagedType.LPWStr)> ByVal dataRange As String, ByVal dataLayout As Integer, ByVal exclusionMode As Integer, ByVal pearsonOrSpearman As Integer) As IntPtr
    Private Declare Function MakeDataProxy64 Lib "DTOOLS8_x64.XLL" Alias "MakeDataProxy" (<MarshalAs(UnmanagedType.LPWStr)> ByVal dataRange As String, ByVal dataLayout As Integer, ByVal exclusionMode As Integer, ByVal pearsonOrSpearman As Integer) As IntPtr

    'MakeDataProxyFromMatrix does not work with strings, only numbers. To handle errors in data values, assign arbitrary numbers for each error string of interest
    Private Declare Function MakeDataProxyFromMatrix86 Lib "DTOOLS8_x86.XLL" Alias "MakeDataProxyFromMatrix" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double, ByVal dataLayout As Integer, ByVal exclusionMode As Integer, ByVal pearsonOrSpearman As Integer) As IntPtr
    ''' <summary>
    ''' Passes the same SafeArray of Double by reference as the x86 twin. A SafeArray keeps its own
    ''' bounds, so the engine sees both dimensions without extra size arguments.
    ''' </summary>
    Private Declare Function MakeDataProxyFromMatrix64 Lib "DTOOLS8_x64.XLL" Alias "MakeDataProxyFromMatrix" (<MarshalAs(UnmanagedType.SafeArray)> ByRef p_Data(,) As Double, ByVal dataLayout As Integer, ByVal exclusionMode As Integer, ByVal pearsonOrSpearman As Integer) As IntPtr

    ''' <summary>
    ''' Reports through two channels: the Integer return is an engine error code, and successCode is
    ''' a separate Short status. The wrapper checks both.
    ''' </summary>
    Private Declare Function ReadRsklibDataFromWorkbook86 Lib "DTOOLS8_x86.XLL" Alias "ReadRsklibDataFromWorkbook" (ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByRef successCode As Short) As Integer
    Private Declare Function ReadRsklibDataFromWorkbook64 Lib "DTOOLS8_x64.XLL" Alias "ReadRsklibDataFromWorkbook" (ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByRef successCode As Short) As Integer

    ''' <summary>
    ''' The formula is an ANSI BSTR passed ByRef, so the engine overwrites it with the resolved
    ''' text. Both flags travel as Short 1 or 0.
    ''' </summary>
    Private Declare Function ResolveFormulaVB86 Lib "DTOOLS8_x86.XLL" Alias "ResolveFormulaVB" (ByVal p_Range As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_Formula As String, ByVal p_RemovePropertyFunctions As Short, ByVal p_FormulaIsInLocalLanguage As Short) As Integer
    Private Declare Function ResolveFormulaVB64 Lib "DTOOLS8_x64.XLL" Alias "ResolveFormulaVB" (ByVal p_Range As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_Formula As String, ByVal p_RemovePropertyFunctions As Short, ByVal p_FormulaIsInLocalLanguage As Short) As Integer

    ''' <summary>
    ''' Both header cells are ByRef Range parameters, so the engine can hand back COM references to
    ''' the row and column label cells it picked.
    ''' </summary>
    Private Declare Function Risk4FindLabelWVB86 Lib "DTOOLS8_x86.XLL" Alias "Risk4FindLabelWVB" (ByVal inputCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.BStr)> ByRef defaultNameString As String, ByRef rowHeaderCell As Microsoft.Office.Interop.Excel.Range, ByRef colHeaderCell As Microsoft.Office.Interop.Excel.Range) As Integer
    Private Declare Function Risk4FindLabelWVB64 Lib "DTOOLS8_x64.XLL" Alias "Risk4FindLabelWVB" (ByVal inputCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.BStr)> ByRef defaultNameString As String, ByRef rowHeaderCell As Microsoft.Office.Interop.Excel.Range, ByRef colHeaderCell As Microsoft.Office.Interop.Excel.Range) As Integer

    Private Declare Function RiskCellIsFormattedAsDate86 Lib "DTOOLS8_x86.XLL" Alias "RiskCellIsFormattedAsDate" (ByVal cell As Microsoft.Office.Interop.Excel.Range) As Boolean
    Private Declare Function RiskCellIsFormattedAsDate64 Lib "DTOOLS8_x64.XLL" Alias "RiskCellIsFormattedAsDate" (ByVal cell As Microsoft.Office.Interop.Excel.Range) As Boolean

    ''' <summary>
    ''' Both the Boolean argument and the result cross as 4-byte BOOLs.
    ''' </summary>
    Private Declare Function RiskCellTokenTestingState86 Lib "DTOOLS8_x86.XLL" Alias "RiskCellTokenTestingState" (ByVal newState As Boolean) As Boolean
    Private Declare Function RiskCellTokenTestingState64 Lib "DTOOLS8_x64.XLL" Alias "RiskCellTokenTestingState" (ByVal newState As Boolean) As Boolean

    ''' <summary>
    ''' The matrix and weights go as SafeArrays, and the result comes back as a new SafeArray. A
    ''' null result reaches managed code as Nothing, which is the case RiskCheckCorrelationMatrix
    ''' treats as "matrix accepted".
    ''' </summary>
    Private Declare Function RiskCheckCorrelationMatrixNet86 Lib "DTOOLS8_x86.XLL" Alias "RiskCheckCorrelationMatrixNet" (<MarshalAs(UnmanagedType.SafeArray)> ByVal matrix(,) As Double, <MarshalAs(UnmanagedType.SafeArray)> ByVal weights(,) As Double) As <MarshalAs(UnmanagedType.SafeArray)> Double(,)
    Private Declare Function RiskCheckCorrelationMatrixNet64 Lib "DTOOLS8_x64.XLL" Alias "RiskCheckCorrelationMatrixNet" (<MarshalAs(UnmanagedType.SafeArray)> ByVal matrix(,) As Double, <MarshalAs(UnmanagedType.SafeArray)> ByVal weights(,) As Double) As <MarshalAs(UnmanagedType.SafeArray)> Double(,)

    ''' <summary>
    ''' Exchanges Short flags. The RiskDoingEvaluate wrapper converts its Boolean argument to Short
    ''' and compares the returned Short with zero.
    ''' </summary>
    Private Declare Function RiskDoingEvaluate86 Lib "DTOOLS8_x86.XLL" Alias "RiskDoingEvaluate" (ByVal p_Evaluating As Short) As Short
    Private Declare Function RiskDoingEvaluate64 Lib "DTOOLS8_x64.XLL" Alias "RiskDoingEvaluate" (ByVal p_Evaluating As Short) As Short

    ''' <summary>
    ''' The blocking flag is forced to a 1-byte bool (I1), unlike the 4-byte default used by other
    ''' Boolean parameters here. p_WasCanceled is an Integer out flag, and the return is the error
    ''' code.
    ''' </summary>
    Private Declare Function RiskFindInputsAndOutputs86 Lib "DTOOLS8_x86.XLL" Alias "RiskFindInputsAndOutputs3" (ByVal p_StartingSimulation As Short, ByVal p_InputSaveMode As Integer, <MarshalAs(UnmanagedType.I1)> ByVal p_BlockMixedDistributionTimeSeriesCorrelations As Boolean, ByRef p_WasCanceled As Integer) As Integer
    Private Declare Function RiskFindInputsAndOutputs64 Lib "DTOOLS8_x64.XLL" Alias "RiskFindInputsAndOutputs3" (ByVal p_StartingSimulation As Short, ByVal p_InputSaveMode As Integer, <MarshalAs(UnmanagedType.I1)> ByVal p_BlockMixedDistributionTimeSeriesCorrelations As Boolean, ByRef p_WasCanceled As Integer) As Integer

    ''' <summary>
    ''' The wide-string entry point fills the input's name and cell address through ByRef BSTRs and
    ''' returns a Short error code.
    ''' </summary>
    Private Declare Unicode Function RiskGetInputNameAndAddressFromIndex86 Lib "DTOOLS8_x86.XLL" Alias "RiskGetInputNameAndAddressFromIndexW" (ByVal Index As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef theNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef cellAddrString As String) As Short
    Private Declare Unicode Function RiskGetInputNameAndAddressFromIndex64 Lib "DTOOLS8_x64.XLL" Alias "RiskGetInputNameAndAddressFromIndexW" (ByVal Index As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef theNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef cellAddrString As String) As Short

    ''' <summary>
    ''' Mirrors the input lookup for outputs, with the same ByRef BSTR pair and Short error code.
    ''' </summary>
    Private Declare Unicode Function RiskGetOutputNameAndAddressFromIndex86 Lib "DTOOLS8_x86.XLL" Alias "RiskGetOutputNameAndAddressFromIndexW" (ByVal Index As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef theNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef cellAddrString As String) As Short
    Private Declare Unicode Function RiskGetOutputNameAndAddressFromIndex64 Lib "DTOOLS8_x64.XLL" Alias "RiskGetOutputNameAndAddressFromIndexW" (ByVal Index As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef theNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef cellAddrString As String) As Short

    ' Returns the results for the specified organism.
    ' the local (this/master) instance of XLoptim should call the appropriate MultiCore functions for the specified OrganismID

    Private Declare Function RiskOptEstimateNumCores2VB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptEstimateNumCores2VB" (ByVal itersPerSim As Integer, ByVal runExtent As Integer, ByRef numCoresToUseVB As Integer) As Integer
    ''' <summary>
    ''' numCoresToUseVB is an out parameter, and the Integer return is an error code that the
    ''' RiskOptEstimateNumCores wrapper turns into an exception.
    ''' </summary>
    Private Declare Function RiskOptEstimateNumCores2VB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptEstimateNumCores2VB" (ByVal itersPerSim As Integer, ByVal runExtent As Integer, ByRef numCoresToUseVB As Integer) As Integer

    ''' <summary>
    ''' The results arrive as a SAFEARRAY of VT_R8 into a ByRef System.Array, not a Double(). A
    ''' generic Array can carry whatever lower bound the engine sets, which the wrapper then
    ''' normalises.
    ''' </summary>
    Private Declare Function RiskOptMultiCoreGetRunResultsVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptMultiCoreGetRunResultsVB" (ByVal organismID As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByRef haveResultsVB As Boolean, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef cellsToGetValueFor As System.Array, ByRef NumIters As Integer, ByRef startSimTime As Double, ByRef endSimTime As Double) As Integer

    Private Declare Function RiskOptMultiCoreGetRunResultsVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptMultiCoreGetRunResultsVB" (ByVal organismID As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByRef haveResultsVB As Boolean, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef cellsToGetValueFor As System.Array, ByRef NumIters As Integer, ByRef startSimTime As Double, ByRef endSimTime As Double) As Integer

    ''' <summary>
    ''' No arguments and no status. The wrapper only logs before and after calling it.
    ''' </summary>
    Private Declare Sub RiskOptNewBestJustFoundVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptNewBestJustFoundVB" ()
    Private Declare Sub RiskOptNewBestJustFoundVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptNewBestJustFoundVB" ()

    ''' <summary>
    ''' Returns a SAFEARRAY of VT_BOOL, which the caller receives as an untyped System.Array.
    ''' </summary>
    Private Declare Function RiskOptDetectRiskPrecedentsVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptDetectRiskPrecedentsVB" (ByVal cell As Microsoft.Office.Interop.Excel.Range) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BOOL)> System.Array
    Private Declare Function RiskOptDetectRiskPrecedentsVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptDetectRiskPrecedentsVB" (ByVal cell As Microsoft.Office.Interop.Excel.Range) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BOOL)> System.Array

    ''' <summary>
    ''' No arguments and no status. The wrapper disables the host application around it.
    ''' </summary>
    Private Declare Sub RiskOptPreDetectRiskPrecedentsVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptPreDetectRiskPrecedentsVB" ()
    Private Declare Sub RiskOptPreDetectRiskPrecedentsVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptPreDetectRiskPrecedentsVB" ()

    Private Declare Sub RiskOptPostDetectRiskPrecedentsVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptPostDetectRiskPrecedentsVB" ()
    Private Declare Sub RiskOptPostDetectRiskPrecedentsVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptPostDetectRiskPrecedentsVB" ()

    ''' <summary>
    ''' No arguments and no status. The wrapper forwards the call with no checks.
    ''' </summary>
    Private Declare Sub RiskOptRestoreBestRiskInfoFunctionValuesVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptRestoreBestRiskInfoFunctionValuesVB" ()
    Private Declare Sub RiskOptRestoreBestRiskInfoFunctionValuesVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptRestoreBestRiskInfoFunctionValuesVB" ()

    ''' <summary>
    ''' simNum is passed through unchecked, and nothing comes back.
    ''' </summary>
    Private Declare Sub RiskOptRestoreSimulationValuesVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptRestoreSimulationValuesVB" (ByVal simNum As Integer)
    Private Declare Sub RiskOptRestoreSimulationValuesVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptRestoreSimulationValuesVB" (ByVal simNum As Integer)

    ''' <summary>
    ''' Returns an Integer code that its wrapper hands back unchanged instead of throwing.
    ''' </summary>
    Private Declare Function RiskOptRunCleanupVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptRunCleanupVB" () As Integer
    Private Declare Function RiskOptRunCleanupVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptRunCleanupVB" () As Integer

    ''' <summary>
    ''' Takes an organism id and returns an error code. Its wrapper throws when the code is nonzero.
    ''' </summary>
    Private Declare Function RiskOptMultiCoreRestoreSimulationValuesVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptMultiCoreRestoreSimulationValuesVB" (ByVal organismID As Integer) As Integer
    Private Declare Function RiskOptMultiCoreRestoreSimulationValuesVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptMultiCoreRestoreSimulationValuesVB" (ByVal organismID As Integer) As Integer

    Private Declare Function RiskOptMultiCoreRunCleanupVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptMultiCoreRunCleanupVB" () As Integer
    Private Declare Function RiskOptMultiCoreRunCleanupVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptMultiCoreRunCleanupVB" () As Integer

    ''' <summary>
    ''' Every Boolean marked VariantBool crosses as a 16-bit VARIANT_BOOL, where True is -1 and
    ''' False is 0. The macro string is a ByRef BSTR, and cancelled is an out VARIANT_BOOL.
    ''' </summary>
    Private Declare Function RiskOptRunSetupVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptRunSetupVB" (ByVal targetCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.VariantBool)> ByVal constraintSolverMode As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal iterConstraintsDontStopSim As Boolean, ByVal stoppingMode As Integer, ByVal minMaxClosest As Integer, ByVal targetValue As Double, ByVal numAdjustableCells As Integer, ByVal vbaCallPeriod As Integer, ByVal maxIters As Integer, ByVal macroTypes As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef macroString As String, <MarshalAs(UnmanagedType.VariantBool)> ByVal updateDisplay As Boolean, ByVal rngType As Integer, ByVal seed As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal useSameRandomNumberStreamForEachSim As Boolean, ByVal samplingType As Integer, ByVal saveInputsMode As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal convergenceTestingEnabled As Boolean, ByVal convergenceTestingPeriod As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal testAllOutputsForConvergence As Boolean, ByVal convergenceTolerance As Double, ByVal convergenceConfidenceLevel As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal testMeanForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testStdDevForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testPercentileForConvergence As Boolean, ByVal percentileToTestForConvergence As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal smartSensitivityAnalysis As Boolean, ByVal updateStatsFuncsMethod As Integer, ByVal macroRecalcSamplingMode As Integer, ByVal correlationsEnabledState As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByRef cancelled As Boolean) As Integer
    Private Declare Function RiskOptRunSetupVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptRunSetupVB" (ByVal targetCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.VariantBool)> ByVal constraintSolverMode As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal iterConstraintsDontStopSim As Boolean, ByVal stoppingMode As Integer, ByVal minMaxClosest As Integer, ByVal targetValue As Double, ByVal numAdjustableCells As Integer, ByVal vbaCallPeriod As Integer, ByVal maxIters As Integer, ByVal macroTypes As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef macroString As String, <MarshalAs(UnmanagedType.VariantBool)> ByVal updateDisplay As Boolean, ByVal rngType As Integer, ByVal seed As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal useSameRandomNumberStreamForEachSim As Boolean, ByVal samplingType As Integer, ByVal saveInputsMode As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal convergenceTestingEnabled As Boolean, ByVal convergenceTestingPeriod As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal testAllOutputsForConvergence As Boolean, ByVal convergenceTolerance As Double, ByVal convergenceConfidenceLevel As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal testMeanForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testStdDevForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testPercentileForConvergence As Boolean, ByVal percentileToTestForConvergence As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal smartSensitivityAnalysis As Boolean, ByVal updateStatsFuncsMethod As Integer, ByVal macroRecalcSamplingMode As Integer, ByVal correlationsEnabledState As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByRef cancelled As Boolean) As Integer

    ''' <summary>
    ''' The multi-core setup replaces several single-core parameters, such as the min/max/closest
    ''' choice and target value, with a core count, an engine selector and three SafeArrays of Excel
    ''' Range objects passed ByRef.
    ''' </summary>
    Private Declare Function RiskOptMultiCoreRunSetupVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptMultiCoreRunSetupVB" (ByVal targetCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.VariantBool)> ByVal iterConstraintsDontStopSim As Boolean, ByVal stoppingMode As Integer, ByVal vbaCallPeriod As Integer, ByVal maxIters As Integer, ByVal macroTypes As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef macroString As String, ByVal rngType As Integer, ByVal seed As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal useSameRandomNumberStreamForEachSim As Boolean, ByVal samplingType As Integer, ByVal saveInputsMode As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal convergenceTestingEnabled As Boolean, ByVal convergenceTestingPeriod As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal testAllOutputsForConvergence As Boolean, ByVal convergenceTolerance As Double, ByVal convergenceConfidenceLevel As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal testMeanForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testStdDevForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testPercentileForConvergence As Boolean, ByVal percentileToTestForConvergence As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal smartSensitivityAnalysis As Boolean, ByVal updateStatsFuncsMethod As Integer, ByVal macroRecalcSamplingMode As Integer, ByVal numCores As Integer, ByVal OptEngine As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef AdjustableCellRanges() As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.SafeArray)> ByRef cellsToGetValueFor() As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.SafeArray)> ByRef rangesToCheckForConvergence() As Microsoft.Office.Interop.Excel.Range, ByVal correlationsEnabledState As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByRef cancelled As Boolean) As Integer
    Private Declare Function RiskOptMultiCoreRunSetupVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptMultiCoreRunSetupVB" (ByVal targetCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.VariantBool)> ByVal iterConstraintsDontStopSim As Boolean, ByVal stoppingMode As Integer, ByVal vbaCallPeriod As Integer, ByVal maxIters As Integer, ByVal macroTypes As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef macroString As String, ByVal rngType As Integer, ByVal seed As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal useSameRandomNumberStreamForEachSim As Boolean, ByVal samplingType As Integer, ByVal saveInputsMode As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal convergenceTestingEnabled As Boolean, ByVal convergenceTestingPeriod As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal testAllOutputsForConvergence As Boolean, ByVal convergenceTolerance As Double, ByVal convergenceConfidenceLevel As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal testMeanForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testStdDevForConvergence As Boolean, <MarshalAs(UnmanagedType.VariantBool)> ByVal testPercentileForConvergence As Boolean, ByVal percentileToTestForConvergence As Double, <MarshalAs(UnmanagedType.VariantBool)> ByVal smartSensitivityAnalysis As Boolean, ByVal updateStatsFuncsMethod As Integer, ByVal macroRecalcSamplingMode As Integer, ByVal numCores As Integer, ByVal OptEngine As Integer, <MarshalAs(UnmanagedType.SafeArray)> ByRef AdjustableCellRanges() As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.SafeArray)> ByRef cellsToGetValueFor() As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.SafeArray)> ByRef rangesToCheckForConvergence() As Microsoft.Office.Interop.Excel.Range, ByVal correlationsEnabledState As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByRef cancelled As Boolean) As Integer

    ''' <summary>
    ''' Registers one constraint cell. Whether it is hard or soft, and whether it is checked per
    ''' iteration or per simulation, travel as plain integers.
    ''' </summary>
    Private Declare Function RiskOptAddConstraintVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptAddConstraintVB" (ByVal constraintDeltaCell As Microsoft.Office.Interop.Excel.Range, ByVal hardOrSoft As Integer, ByVal iterOrSim As Integer) As Integer
    Private Declare Function RiskOptAddConstraintVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptAddConstraintVB" (ByVal constraintDeltaCell As Microsoft.Office.Interop.Excel.Range, ByVal hardOrSoft As Integer, ByVal iterOrSim As Integer) As Integer

    ''' <summary>
    ''' constraintArray is a ByRef SAFEARRAY of VT_R8, so the engine can fill or replace it. The
    ''' iteration count and cancelled flag come back through ByRef parameters too.
    ''' </summary>
    Private Declare Function RiskOptRunVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptRunVB" (ByVal worstResultInPop As Double, ByRef numItersRun As Integer, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray() As Double, <MarshalAs(UnmanagedType.VariantBool)> ByRef cancelled As Boolean) As Integer
    Private Declare Function RiskOptRunVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptRunVB" (ByVal worstResultInPop As Double, ByRef numItersRun As Integer, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray() As Double, <MarshalAs(UnmanagedType.VariantBool)> ByRef cancelled As Boolean) As Integer

    ''' <summary>
    ''' Sends the adjustable-cell values as a ByRef SAFEARRAY of doubles. The organism id is
    ''' declared ByRef on the native side.
    ''' </summary>
    Private Declare Function RiskOptMultiCoreRunVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptMultiCoreRunVB" (<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef adjustableCellValuesVB() As Double, ByRef organismIdVB As Integer) As Integer
    Private Declare Function RiskOptMultiCoreRunVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptMultiCoreRunVB" (<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef adjustableCellValuesVB() As Double, ByRef organismIdVB As Integer) As Integer

    ''' <summary>
    ''' The save flag is marshalled as a VARIANT_BOOL, and the Integer return is an error code.
    ''' </summary>
    Private Declare Function RiskOptMultiCoreSaveResultsVB86 Lib "DTOOLS8_x86.XLL" Alias "RiskOptMultiCoreSaveResultsVB" (ByVal organismID As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal save As Boolean) As Integer
    Private Declare Function RiskOptMultiCoreSaveResultsVB64 Lib "DTOOLS8_x64.XLL" Alias "RiskOptMultiCoreSaveResultsVB" (ByVal organismID As Integer, <MarshalAs(UnmanagedType.VariantBool)> ByVal save As Boolean) As Integer

    ''' <summary>
    ''' Takes the effective simulation number and returns an Integer code that the
    ''' RiskSetEffectiveSimNum wrapper passes back unchecked.
    ''' </summary>
    Private Declare Function RiskSetEffectiveSimNum86 Lib "DTOOLS8_x86.XLL" Alias "RiskSetEffectiveSimNum" (ByVal effectiveSimNum As Integer) As Integer
    Private Declare Function RiskSetEffectiveSimNum64 Lib "DTOOLS8_x64.XLL" Alias "RiskSetEffectiveSimNum" (ByVal effectiveSimNum As Integer) As Integer

    ''' <summary>
    ''' Takes the channel as a Short and returns nothing.
    ''' </summary>
    Private Declare Sub RiskUpdateWorkbookGuids86 Lib "DTOOLS8_x86.XLL" Alias "RiskUpdateWorkbookGuids" (ByVal channelNum As Short)
    Private Declare Sub RiskUpdateWorkbookGuids64 Lib "DTOOLS8_x64.XLL" Alias "RiskUpdateWorkbookGuids" (ByVal channelNum As Short)

    ''' <summary>
    ''' Both Short flags are ByRef outputs: whether results are available and whether the run was
    ''' cancelled. The Integer return is the engine code.
    ''' </summary>
    Private Declare Function RunSim586 Lib "DTOOLS8_x86.XLL" Alias "RunSim5" (ByRef ResultsAvailable As Short, ByRef Cancelled As Short) As Integer
    Private Declare Function RunSim564 Lib "DTOOLS8_x64.XLL" Alias "RunSim5" (ByRef ResultsAvailable As Short, ByRef Cancelled As Short) As Integer

    ''' <summary>
    ''' The formula is a ByRef BSTR, so the engine receives a wide string it could rewrite.
    ''' </summary>
    Private Declare Sub SetArrayFormulaEnglishWVB86 Lib "DTOOLS8_x86.XLL" Alias "SetArrayFormulaEnglishWVB" (ByVal p_ArrayRange As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.BStr)> ByRef p_Formula As String)
    Private Declare Sub SetArrayFormulaEnglishWVB64 Lib "DTOOLS8_x64.XLL" Alias "SetArrayFormulaEnglishWVB" (ByVal p_ArrayRange As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.BStr)> ByRef p_Formula As String)

    ''' <summary>
    ''' The completed flag is an Integer out parameter, and the return is an error code.
    ''' </summary>
    Private Declare Function SwapFunctionsVB86 Lib "DTOOLS8_x86.XLL" Alias "SwapFunctionsVB" (ByVal isSwapOut As Integer, ByVal samplingMode As Integer, ByVal hiddenMode As Integer, ByRef completed As Integer) As Integer
    Private Declare Function SwapFunctionsVB64 Lib "DTOOLS8_x64.XLL" Alias "SwapFunctionsVB" (ByVal isSwapOut As Integer, ByVal samplingMode As Integer, ByVal hiddenMode As Integer, ByRef completed As Integer) As Integer

    ''' <summary>
    ''' Takes and returns a Short. The wrapper hands back whatever Short the engine returns.
    ''' </summary>
    Private Declare Function SuppressPropertyFunctionReturnArray86 Lib "DTOOLS8_x86.XLL" Alias "SuppressPropertyFunctionReturnArray" (ByVal p_Suppress As Short) As Short
    Private Declare Function SuppressPropertyFunctionReturnArray64 Lib "DTOOLS8_x64.XLL" Alias "SuppressPropertyFunctionReturnArray" (ByVal p_Suppress As Short) As Short

    ''' <summary>
    ''' Takes only the application id that was used when the information was registered.
    ''' </summary>
    Private Declare Sub UninitializeXlaInformation86 Lib "DTOOLS8_x86.XLL" Alias "UninitializeXlaInformation" (ByVal appId As Short)
    Private Declare Sub UninitializeXlaInformation64 Lib "DTOOLS8_x64.XLL" Alias "UninitializeXlaInformation" (ByVal appId As Short)

    ''' <summary>
    ''' Uses the same error-code plus successCode pattern as the read call.
    ''' </summary>
    Private Declare Function WriteRsklibDataIntoWorkbook86 Lib "DTOOLS8_x86.XLL" Alias "WriteRsklibDataIntoWorkbook" (ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByRef successCode As Short) As Integer
    Private Declare Function WriteRsklibDataIntoWorkbook64 Lib "DTOOLS8_x64.XLL" Alias "WriteRsklibDataIntoWorkbook" (ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByRef successCode As Short) As Integer

#End Region

#End Region

#Region "New methods to replace Dtools4 APIs (added for v3)"

    ''' <summary>
    ''' Returns the engine instance id on success and 0 on any failure, without throwing. When the
    ''' first probe finds no engine (version 0), the method loads and registers the XLL, then probes
    ''' again. If the first probe finds a different version, it gives up at once. Worked example:
    ''' with 3 required and nothing loaded, the probe gives 0, registration runs, and a second probe
    ''' of 3 leads to initialisation. If the second probe still gives 0, the method returns 0.
    ''' </summary>
    Public Shared Function InitializeXLL(p_Context As AddinContext, p_XLLPath As String, p_RequiredDtoolsVersion As Integer, p_CallbackObject As Object, Optional ByVal p_HelpFilePath As String = "", Optional ByVal p_RiskFitFunctionsAllowed As Boolean = True) As Integer
        ' Load Dtools4 using RegisterXLL and initialize variables
        ' Optionally pass the Help File Path
        'Returns Instance Id (32-bit integer)
        Dim dtoolsVersion As Integer = Dtools.LoadedDtoolsVersion(p_Context.ExcelApplication)

        ' Proceeds only when no engine answers or the loaded one matches. Because the fallback
        ' probe in LoadedDtoolsVersion always reports 3, any other required version passes here
        ' only when DtoolsVersion() itself answers.
        If ((dtoolsVersion = 0) Or (dtoolsVersion = p_RequiredDtoolsVersion)) Then
            ' Dtools4 has not yet been loaded
            If dtoolsVersion = 0 Then
                ' Register Dtools4 XLL if Dtools4 is not loaded
                Dim errorOccurred As Boolean = False
                ' Any exception from loading or registering is only recorded. It is checked
                ' together with the version re-probe, so both kinds of failure give the same 0
                ' result.
                Try
                    ' Maps the XLL into the process first, and its return value is ignored. The
                    ' Declare statements bind by bare file name, and Windows reuses an
                    ' already-loaded module with the same name, so the later native calls resolve
                    ' to this copy.
                    LoadLibrary(p_XLLPath)
                    ' Registering through Excel makes the XLL's worksheet functions available,
                    ' which is what the following LoadedDtoolsVersion probe evaluates.
                    p_Context.ExcelApplication.RegisterXLL(p_XLLPath)
                Catch ex As Exception
                    errorOccurred = True
                End Try

                'case RISK-1794, RISK-1802, RISK-1807
                'example of loading Excel 2010 and registering a version 5 XLL (e.g. Excel 2007 version) on PC 
                'case RISK-2233
                '  On Windows Excel 32-bit XLL path registered is translated to the Excel64 XLL path
                '  Complex situations may be OK when using DtoolsVersion and RegisterXLL 
                '  If using the DtoolsVersion is not working, fall back to RiskUniform(0,1) to determine if the C++ entries are working

                If errorOccurred OrElse (Dtools.LoadedDtoolsVersion(p_Context.ExcelApplication) <> p_RequiredDtoolsVersion) Then
                    ' Registration failed or the engine that now answers is not the required
                    ' version, so initialisation is skipped and no instance id is fetched.
                    Return 0
                End If
            End If

            ' Initialize Application information
            Dtools.InitializeXlaInformation(p_Context, p_CallbackObject, p_Context.Product, p_HelpFilePath, p_RiskFitFunctionsAllowed)

            ' Add-in Load
            InitializeXLL = Dtools.GetDtoolsInstanceId()
        Else
            ' A different engine version is already loaded, so nothing is registered or
            ' initialised.
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Counterpart of InitializeXLL at add-in shutdown: removes the product's application
    ''' information from the engine and returns the engine's instance id as it stands then.
    ''' </summary>
    Public Shared Function UnInitializeXLL(p_Product As Product) As Integer
        ' Converts the product to Short with CShort. InitializeXLL passes p_Context.Product as the
        ' application id, so the two must yield the same number for the engine to drop the right
        ' registration.
        UninitializeXlaInformation(CShort(p_Product))
        Return Dtools.GetDtoolsInstanceId()
    End Function

    ''' <summary>
    ''' Registers application information under the optimizer constant. Unlike InitializeXLL it
    ''' neither probes the version nor loads or registers the XLL, so it relies on the engine module
    ''' already being reachable by its file name.
    ''' </summary>
    Public Shared Sub InitializeForRISKOptimizer(p_Context As AddinContext, p_CallbackObject As Object, p_HelpFilePath As String, p_RiskFitFunctionsAllowed As Boolean)
        InitializeXlaInformation(p_Context, p_CallbackObject, RISKOPTIMIZER_DTOOLS_ID, p_HelpFilePath, p_RiskFitFunctionsAllowed)
    End Sub

    ''' <summary>
    ''' Releases the registration made by InitializeForRISKOptimizer, using the same constant id.
    ''' </summary>
    Public Shared Sub UnInitializeForRISKOptimizer()
        UninitializeXlaInformation(RISKOPTIMIZER_DTOOLS_ID)
    End Sub

#End Region

#Region "API wrappers"

#Region "Dtools5 methods"

    ' Added wrapper to prevent errors caused by #REF! error when calling DtoolsVersion():
    'errors caused #REF! error when "DtoolsVersion()" is evaluated and there is no prudeFuncsXLL.xll loaded (VR-299)
    Private Shared Function LoadedDtoolsVersion(p_ExcelApplication As Microsoft.Office.Interop.Excel.Application) As Integer
        ' case RISK-1802, RISK-1807, RISK-1794
        '   If using the DtoolsVersion is not working, fall back to RiskUniform(0,1) to determine if the C++ entries are working

        Dim dtoolsVersion As Integer
        ' Two probes in turn: DtoolsVersion() first, then RiskUniform(0,1) only if the first
        ' yields 0. The result is the version number, 3 from the fallback, or 0 when neither
        ' answers.
        Try
            ' If the function is not registered, Excel returns an error value instead of a number.
            ' CInt either rejects it, which lands in the Catch, or converts it to an Integer that
            ' IsExcelErrorValue then recognises. Both paths end at 0.
            dtoolsVersion = CInt(p_ExcelApplication.Evaluate("=DtoolsVersion()"))
            If XLApplication.IsExcelErrorValue(dtoolsVersion) Then
                dtoolsVersion = 0
            End If
        Catch ex As Exception
            dtoolsVersion = 0
        End Try

        ' The fallback runs only when the version function gave nothing usable.
        If dtoolsVersion = 0 Then
            ' In certain circumstances, as RISK-1750 and RISK-1810
            '  We need to verify if the prudeFuncsXLL.xll is loaded correctly
            Try
                ' The sampled value itself is discarded. A non-error result only shows that the
                ' engine's worksheet functions respond.
                dtoolsVersion = CInt(p_ExcelApplication.Evaluate("=RiskUniform(0,1)"))
                If XLApplication.IsExcelErrorValue(dtoolsVersion) Then
                    dtoolsVersion = 0
                Else
                    ' Fixed value that stands in for the version whenever only the fallback
                    ' responds. This is why InitializeXLL matches only a required version of 3 in
                    ' that situation.
                    dtoolsVersion = 3
                End If
            Catch ex As Exception
                dtoolsVersion = 0
            End Try
        End If
        Return dtoolsVersion
    End Function

    ''' <summary>
    ''' Returns the engine code unchanged rather than throwing, so the caller must inspect both the
    ''' result and Cancelled. The macro strings are ByVal here while the native parameters are
    ''' ByRef, so any text the engine writes back stays in the wrapper's local copies. The names
    ''' array is forwarded as the boxed Object.
    ''' </summary>
    Public Shared Function SetupSim8(p_MultiCoreUsage As Integer, p_MaxCoresToUse As Integer, NumSimulations As Integer, ByRef SimulationNames() As String, NumIterations As Integer, BeforeSimulationMacro As String, BeforeIterationMacro As String, AfterIterationMacro As String, AfterSimulationMacro As String, AfterSimulationPrivateMacro As String, PauseOnErr As Integer, UpdateDisplay As Integer, RandomNumberGenerator As Integer, Seed As Integer, useSameRandomNumberStreamForEachSim As Integer, SamplingType As Integer, SaveSamplesMode As Integer, RealTimeUpdatePeriod As Integer, ConvergenceTestingEnabled As Integer, ConvergenceTestingPeriod As Integer, ConvergenceTestAllOutputs As Integer, ConvergenceTolerance As Double, ConvergenceConfidenceLevel As Double, ConvergenceMeanTest As Integer, ConvergenceStdDeviationTest As Integer, ConvergencePercentileTest As Integer, ConvergencePercentileToTest As Double, IsAdvancedAnalysis As Integer, SmartSensitivityAnalysisEnabled As Integer, UpdateStatisticFunctionsMethod As Integer, MacroRecalcSamplingMode As Integer, ShowProgressOnStatusBar As Integer, CorrelationEnabledState As Integer, ByRef Cancelled As Short) As Integer
        ' SetupSim8 sets the parameters for the SIM values in DTOOLS8

        If Environment.Is64BitProcess Then
            SetupSim8 = SetupSim8x64(p_MultiCoreUsage, p_MaxCoresToUse, NumSimulations, SimulationNames, NumIterations, BeforeSimulationMacro, BeforeIterationMacro, AfterIterationMacro, AfterSimulationMacro, AfterSimulationPrivateMacro, PauseOnErr, UpdateDisplay, RandomNumberGenerator, Seed, useSameRandomNumberStreamForEachSim, SamplingType, SaveSamplesMode, RealTimeUpdatePeriod, ConvergenceTestingEnabled, ConvergenceTestingPeriod, ConvergenceTestAllOutputs, ConvergenceTolerance, ConvergenceConfidenceLevel, ConvergenceMeanTest, ConvergenceStdDeviationTest, ConvergencePercentileTest, ConvergencePercentileToTest, IsAdvancedAnalysis, SmartSensitivityAnalysisEnabled, UpdateStatisticFunctionsMethod, MacroRecalcSamplingMode, ShowProgressOnStatusBar, CorrelationEnabledState, Cancelled)
        Else
            SetupSim8 = SetupSim8x86(p_MultiCoreUsage, p_MaxCoresToUse, NumSimulations, SimulationNames, NumIterations, BeforeSimulationMacro, BeforeIterationMacro, AfterIterationMacro, AfterSimulationMacro, AfterSimulationPrivateMacro, PauseOnErr, UpdateDisplay, RandomNumberGenerator, Seed, useSameRandomNumberStreamForEachSim, SamplingType, SaveSamplesMode, RealTimeUpdatePeriod, ConvergenceTestingEnabled, ConvergenceTestingPeriod, ConvergenceTestAllOutputs, ConvergenceTolerance, ConvergenceConfidenceLevel, ConvergenceMeanTest, ConvergenceStdDeviationTest, ConvergencePercentileTest, ConvergencePercentileToTest, IsAdvancedAnalysis, SmartSensitivityAnalysisEnabled, UpdateStatisticFunctionsMethod, MacroRecalcSamplingMode, ShowProgressOnStatusBar, CorrelationEnabledState, Cancelled)
        End If

    End Function

    ''' <summary>
    ''' Fire-and-forget: there is no status to check.
    ''' </summary>
    Public Shared Sub DeleteSwappedHiddenSheets()
        ' Delete swapped hidden sheets
        If Environment.Is64BitProcess Then
            DeleteSwappedHiddenSheets64()
        Else
            DeleteSwappedHiddenSheets86()
        End If
    End Sub

    ''' <summary>
    ''' No error translation: the engine's returned string, converted from its BSTR, is passed
    ''' straight back.
    ''' </summary>
    Public Shared Function GetInputNameFromCellAddrAndIndex(ByVal p_FullyQualifiedRangeAddress As String, p_FuncIndex As Integer) As String
        If Environment.Is64BitProcess Then
            Return GetInputNameFromCellAddrAndIndex64(p_FullyQualifiedRangeAddress, p_FuncIndex)
        Else
            Return GetInputNameFromCellAddrAndIndex86(p_FullyQualifiedRangeAddress, p_FuncIndex)
        End If
    End Function

    ''' <summary>
    ''' The channel enum goes to native code as its Short value. The data-source string is ByVal
    ''' here, so any rewrite by the engine is not seen by the caller, while data type, index and
    ''' found flag are forwarded ByRef. A nonzero code throws after those outputs may already have
    ''' been written.
    ''' </summary>
    Public Shared Sub IdentifyDataSource(hVars As Integer, p_Channel As Channel, p_DataSourceString As String, p_DataSourceIsCellReference As Short, ByRef p_DataType As Short, ByRef p_DataIndex As Integer, ByRef p_Found As Short)

        Dim dtoolsErr As Short

        'call dtools
        If Environment.Is64BitProcess Then
            dtoolsErr = IdentifyDataSource64(hVars, p_Channel, p_DataSourceString, p_DataSourceIsCellReference, p_DataType, p_DataIndex, p_Found)
        Else
            dtoolsErr = IdentifyDataSource86(hVars, p_Channel, p_DataSourceString, p_DataSourceIsCellReference, p_DataType, p_DataIndex, p_Found)
        End If

        ' A zero code means success, and returning early keeps the throw as the only path for
        ' every nonzero code.
        If (dtoolsErr = 0) Then
            Exit Sub
        End If

        Throw New DtoolsException(dtoolsErr)

    End Sub

    ''' <summary>
    ''' Releases a handle made by MakeDataProxy or MakeDataProxyFromMatrix. Nothing in this class
    ''' frees a proxy on its own, so every handle those calls return needs one call here once reads
    ''' through it are done.
    ''' </summary>
    Public Shared Sub FreeDataProxy(p_DataProxyHandle As IntPtr)
        If Environment.Is64BitProcess Then
            FreeDataProxy64(p_DataProxyHandle)
        Else
            FreeDataProxy86(p_DataProxyHandle)
        End If
    End Sub

    ''' <summary>
    ''' Does no bounds or handle checks and reports no status, so a bad index or a freed handle goes
    ''' straight to the native code.
    ''' </summary>
    Public Shared Function GetDataProxyCorrelationCoefficient(p_DataProxyHandle As IntPtr, p_VariableIndex1 As Integer, p_VariableIndex2 As Integer) As Double
        If Environment.Is64BitProcess Then
            Return GetDataProxyCorrelationCoefficient64(p_DataProxyHandle, p_VariableIndex1, p_VariableIndex2)
        Else
            Return GetDataProxyCorrelationCoefficient86(p_DataProxyHandle, p_VariableIndex1, p_VariableIndex2)
        End If
    End Function

    ''' <summary>
    ''' Returns the snapshot as a 64-bit Long with no error translation.
    ''' </summary>
    Public Shared Function GetDataProxySnapshot(p_DataProxyHandle As IntPtr, p_VariableIndex As Integer) As Long
        If Environment.Is64BitProcess Then
            Return GetDataProxySnapshot64(p_DataProxyHandle, p_VariableIndex)
        Else
            Return GetDataProxySnapshot86(p_DataProxyHandle, p_VariableIndex)
        End If
    End Function

    ''' <summary>
    ''' Reports whether the proxy holds data for the variable index. No status code is involved.
    ''' </summary>
    Public Shared Function GetDataProxyVariableHasData(p_DataProxyHandle As IntPtr, p_VariableIndex As Integer) As Boolean
        If Environment.Is64BitProcess Then
            Return GetDataProxyVariableHasData64(p_DataProxyHandle, p_VariableIndex)
        Else
            Return GetDataProxyVariableHasData86(p_DataProxyHandle, p_VariableIndex)
        End If
    End Function

    ''' <summary>
    ''' Also used by InitializeXLL and UnInitializeXLL as their return value.
    ''' </summary>
    Public Shared Function GetDtoolsInstanceId() As Integer
        ' Testing Function: Returns Instance Id (32-bit integer)
        If Environment.Is64BitProcess Then
            Return GetDtoolsInstanceId64()
        Else
            Return GetDtoolsInstanceId86()
        End If
    End Function

    ''' <summary>
    ''' snapshotHandle starts at 0 and is filled by the engine. A nonzero return code throws before
    ''' the handle is returned, so callers only ever receive a handle from a call that reported
    ''' success.
    ''' </summary>
    Public Shared Function GenerateSnapshotFromRiskCompound(p_CompoundDistNameString As String, p_FrequencyDistNameString As String, p_SeverityDistNameString As String, p_FrequencyValue As Double, p_NumPoints As Integer) As Long
        Dim snapshotHandle As Long
        Dim l_ReturnCode As Integer

        If Environment.Is64BitProcess Then
            l_ReturnCode = GenerateSnapshotFromRiskCompoundW64(p_CompoundDistNameString, p_FrequencyDistNameString, p_SeverityDistNameString, p_FrequencyValue, p_NumPoints, snapshotHandle)
        Else
            l_ReturnCode = GenerateSnapshotFromRiskCompoundW86(p_CompoundDistNameString, p_FrequencyDistNameString, p_SeverityDistNameString, p_FrequencyValue, p_NumPoints, snapshotHandle)
        End If

        If (l_ReturnCode <> 0) Then
            Throw New DtoolsException(l_ReturnCode)
        End If

        Return snapshotHandle

    End Function

    ''' <summary>
    ''' Sends the range as an absolute, external A1 address: Address(True, True, 1, True) sets
    ''' row-absolute, column-absolute, A1 style (1) and external. That gives text like
    ''' [Book1.xlsx]Sheet1!$A$1:$C$10, so the engine can find the range without the Range object.
    ''' The three enums go as their integer values.
    ''' </summary>
    Public Shared Function MakeDataProxy(p_ExcelRange As Microsoft.Office.Interop.Excel.Range, p_VariableLayout As ExcelVariableLayout, p_ExclusionMode As DataExclusionMode, p_CorrelationCalculationMethod As CorrelationCalculationMethod) As IntPtr
        If Environment.Is64BitProcess Then
            MakeDataProxy = MakeDataProxy64(p_ExcelRange.Address(True, True, 1, True, Reflection.Missing.Value), p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
        Else
            MakeDataProxy = MakeDataProxy86(p_ExcelRange.Address(True, True, 1, True, Reflection.Missing.Value), p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
        End If
    End Function

    ''' <summary>
    ''' Unlike MakeDataProxy, this path sends values rather than an address, so the data need not
    ''' sit in a worksheet. The returned handle goes back to the caller unchecked.
    ''' </summary>
    Public Shared Function MakeDataProxyFromMatrix(p_Data(,) As Double, p_VariableLayout As ExcelVariableLayout, p_ExclusionMode As DataExclusionMode, p_CorrelationCalculationMethod As CorrelationCalculationMethod) As IntPtr
        If Environment.Is64BitProcess Then
            MakeDataProxyFromMatrix = MakeDataProxyFromMatrix64(p_Data, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
        Else
            MakeDataProxyFromMatrix = MakeDataProxyFromMatrix86(p_Data, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
        End If
    End Function

    ''' <summary>
    ''' The three strings are ByRef all the way through, so text written by the engine reaches the
    ''' caller even when the nonzero code then raises DtoolsException.
    ''' </summary>
    Public Shared Sub MakeAllInputsIdentifiers(ByRef p_BadCellAddrString As String, ByRef p_BadInput1String As String, ByRef p_BadInput2String As String)

        Dim dtoolsErr As Integer

        If Environment.Is64BitProcess Then
            dtoolsErr = MakeAllInputsIdentifiers64(p_BadCellAddrString, p_BadInput1String, p_BadInput2String)
        Else
            dtoolsErr = MakeAllInputsIdentifiers86(p_BadCellAddrString, p_BadInput1String, p_BadInput2String)
        End If

        If dtoolsErr = 0 Then
            Exit Sub
        End If

        Throw New DtoolsException(dtoolsErr)

    End Sub


    ''' <summary>
    ''' Returns True when the engine hands back no matrix, meaning the source needed no correction.
    ''' Otherwise it returns False with the corrected matrix in p_CorrectedMatrix. Example: a 3×3
    ''' matrix the engine accepts gives Nothing and True, while one it adjusts gives a new 3×3 and
    ''' False. A Nothing source fails at the Rank check with NullReferenceException.
    ''' </summary>
    Public Shared Function RiskCheckCorrelationMatrix(p_SourceMatrix As Double(,), Optional p_AdjustmentWeights As Double(,) = Nothing, Optional ByRef p_CorrectedMatrix As Double(,) = Nothing) As Boolean
        If p_SourceMatrix.Rank <> 2 Then
            Throw New ArgumentException("SourceMatrix")
        End If

        ' Only the upper bounds are compared. With the usual zero-based arrays, a 3×3 (bounds 2,2)
        ' passes and a 3×4 (bounds 2,3) throws ArgumentException.
        If p_SourceMatrix.GetUpperBound(0) <> p_SourceMatrix.GetUpperBound(1) Then
            Throw New ArgumentException("SourceMatrix")
        End If

        ' A Nothing weights argument is marshalled as a null SafeArray.
        If Environment.Is64BitProcess Then
            p_CorrectedMatrix = RiskCheckCorrelationMatrixNet64(p_SourceMatrix, p_AdjustmentWeights)
        Else
            p_CorrectedMatrix = RiskCheckCorrelationMatrixNet86(p_SourceMatrix, p_AdjustmentWeights)
        End If
        ' The result is read from the ByRef output, so callers that omit p_CorrectedMatrix still
        ' get the Boolean.
        Return p_CorrectedMatrix Is Nothing
    End Function

    ''' <summary>
    ''' Passes 0 for both the starting-simulation flag and the input save mode. Cancellation is
    ''' tested before the return code, so a cancelled scan raises OperationCanceledException even
    ''' when it also reported an error.
    ''' </summary>
    Public Shared Sub PerformModelScan(p_BlockMixedDistributionTimeSeriesCorrelations As Boolean)
        ' Model and Data Scan

        Dim l_ReturnCode As Integer
        ' Starts at 0 and is set by the engine. Any nonzero value counts as cancelled.
        Dim l_WasCanceled As Integer

        If Environment.Is64BitProcess Then
            l_ReturnCode = RiskFindInputsAndOutputs64(0, 0, p_BlockMixedDistributionTimeSeriesCorrelations, l_WasCanceled)
        Else
            l_ReturnCode = RiskFindInputsAndOutputs86(0, 0, p_BlockMixedDistributionTimeSeriesCorrelations, l_WasCanceled)
        End If

        ' Check if cancelled
        If l_WasCanceled <> 0 Then
            Throw New OperationCanceledException
        End If

        ' Check for errors
        If (l_ReturnCode = 0) Then
            Exit Sub
        End If

        Throw New DtoolsException(l_ReturnCode)

    End Sub
    ''' <summary>
    ''' The underlying DllImport uses PreserveSig:=False, so a failing native HRESULT surfaces as a
    ''' .NET exception instead of a return code. The TokenTypes value is sent as an Integer.
    ''' </summary>
    Public Shared Function RemoveLeadingAmpersandsFromTokens(p_Formula As String, p_FormulaIsLocal As Boolean, p_TokenTypeToProcess As TokenTypes) As String

        If Environment.Is64BitProcess Then
            RemoveLeadingAmpersandsFromTokens = RemoveLeadingAmpersandsFromTokensNet64(p_Formula, p_FormulaIsLocal, p_TokenTypeToProcess)
        Else
            RemoveLeadingAmpersandsFromTokens = RemoveLeadingAmpersandsFromTokensNet86(p_Formula, p_FormulaIsLocal, p_TokenTypeToProcess)
        End If

    End Function

    ''' <summary>
    ''' The formula is copied into a local because the engine rewrites it in place through a ByRef
    ''' BSTR. That local becomes the result, and the caller's string stays untouched. IIf returns
    ''' Object, so CShort turns the Booleans into the 1/0 Shorts the engine expects. A nonzero code
    ''' throws before any partial text is returned.
    ''' </summary>
    Public Shared Function ResolveFormula(p_Range As Microsoft.Office.Interop.Excel.Range, p_Formula As String, ByVal p_RemovePropertyFunctions As Boolean, ByVal p_FormulaIsInLocalLanguage As Boolean) As String
        Dim l_Formula As String = p_Formula
        Dim dtoolsErr As Integer
        If Environment.Is64BitProcess Then
            dtoolsErr = ResolveFormulaVB64(p_Range, l_Formula, CShort(IIf(p_RemovePropertyFunctions, 1, 0)), CShort(IIf(p_FormulaIsInLocalLanguage, 1, 0)))
        Else
            dtoolsErr = ResolveFormulaVB86(p_Range, l_Formula, CShort(IIf(p_RemovePropertyFunctions, 1, 0)), CShort(IIf(p_FormulaIsInLocalLanguage, 1, 0)))
        End If

        If dtoolsErr <> 0 Then
            Throw New DtoolsException(dtoolsErr)
        End If

        ResolveFormula = l_Formula
    End Function

    ''' <summary>
    ''' Unlike ResolveFormula, the result is the return value. Errors arrive as exceptions through
    ''' PreserveSig:=False rather than as codes.
    ''' </summary>
    Public Shared Function ResolveFormulaNet(p_Cell As Microsoft.Office.Interop.Excel.Range, p_Formula As String, p_FormulaIsInLocalLanguage As Boolean, p_ResolveOnlyRiskFunctionArgs As Boolean, p_ResolveOnlyRiskDistributions As Boolean, p_RemovePropertyFunctions As Boolean, p_ReturnResolvedFormulaInLocalLanguage As Boolean) As String
        If Environment.Is64BitProcess Then
            Return ResolveFormulaNet64(p_Cell, p_Formula, p_FormulaIsInLocalLanguage, p_ResolveOnlyRiskFunctionArgs, p_ResolveOnlyRiskDistributions, p_RemovePropertyFunctions, p_ReturnResolvedFormulaInLocalLanguage)
        Else
            Return ResolveFormulaNet86(p_Cell, p_Formula, p_FormulaIsInLocalLanguage, p_ResolveOnlyRiskFunctionArgs, p_ResolveOnlyRiskDistributions, p_RemovePropertyFunctions, p_ReturnResolvedFormulaInLocalLanguage)
        End If
    End Function

    ''' <summary>
    ''' Forwards the cell's COM reference and returns the engine's 4-byte BOOL as a Boolean.
    ''' </summary>
    Public Shared Function RiskCellIsFormattedAsDate(p_Cell As Microsoft.Office.Interop.Excel.Range) As Boolean

        If Environment.Is64BitProcess Then
            Return RiskCellIsFormattedAsDate64(p_Cell)
        Else
            Return RiskCellIsFormattedAsDate86(p_Cell)
        End If

    End Function

    ''' <summary>
    ''' Hands the engine a new state and passes back whatever Boolean it returns.
    ''' </summary>
    Public Shared Function RiskCellTokenTestingState(newState As Boolean) As Boolean

        If Environment.Is64BitProcess Then
            Return RiskCellTokenTestingState64(newState)
        Else
            Return RiskCellTokenTestingState86(newState)
        End If

    End Function

    ''' <summary>
    ''' CShort(True) is -1 and CShort(False) is 0 in VB, so the engine receives -1 or 0. Any nonzero
    ''' Short it returns reads as True.
    ''' </summary>
    Public Shared Function RiskDoingEvaluate(p_Evaluating As Boolean) As Boolean
        If Environment.Is64BitProcess Then
            Return RiskDoingEvaluate64(CShort(p_Evaluating)) <> 0
        Else
            Return RiskDoingEvaluate86(CShort(p_Evaluating)) <> 0
        End If
    End Function

    ''' <summary>
    ''' Name and address come back ByRef. A nonzero Short code throws after they may have been
    ''' written.
    ''' </summary>
    Public Shared Sub RiskGetInputNameAndAddressFromIndex(p_Index As Integer, ByRef p_Name As String, ByRef p_Address As String)
        Dim dtoolsErr As Short
        If Environment.Is64BitProcess Then
            dtoolsErr = RiskGetInputNameAndAddressFromIndex64(p_Index, p_Name, p_Address)
        Else
            dtoolsErr = RiskGetInputNameAndAddressFromIndex86(p_Index, p_Name, p_Address)
        End If

        If dtoolsErr <> 0 Then
            Throw New DtoolsException(dtoolsErr)
        End If
    End Sub

    ''' <summary>
    ''' Same contract as the input lookup. The Short native code is held in an Integer, which
    ''' changes nothing for the zero test.
    ''' </summary>
    Public Shared Sub RiskGetOutputNameAndAddressFromIndex(p_Index As Integer, ByRef p_Name As String, ByRef p_Address As String)
        Dim dtoolsErr As Integer
        If Environment.Is64BitProcess Then
            dtoolsErr = RiskGetOutputNameAndAddressFromIndex64(p_Index, p_Name, p_Address)
        Else
            dtoolsErr = RiskGetOutputNameAndAddressFromIndex86(p_Index, p_Name, p_Address)
        End If

        If dtoolsErr <> 0 Then
            Throw New DtoolsException(dtoolsErr)
        End If
    End Sub

    ''' <summary>
    ''' Fetches one organism's multi-core results, normalises the value array, then decides the
    ''' outcome. The array is copied before any check, so cellsToGetValueFor is set even when an
    ''' exception follows. NumIters sentinels win over the return code: -2 raises a localised
    ''' displayable error, -3 raises cancellation, and otherwise a nonzero code raises
    ''' DtoolsException.
    ''' </summary>
    Public Shared Function RiskOptMultiCoreGetRunResults(p_Context As AddinContext, organismID As Integer, ByRef haveResultsVB As Boolean, ByRef cellsToGetValueFor() As Double, ByRef NumIters As Integer, ByRef startSimTime As Double, ByRef endSimTime As Double) As Integer
        p_Context.DebugLog.WriteText("About to call RiskOptMultiCoreGetRunResultsVB for organismID=" & organismID, False)

        ' Starts as Nothing so a call that fills no array leaves a Nothing the check below can
        ' detect.
        Dim myCellsToGetValueFor As Array = Nothing 'Array doesn't convert to double array until after we are done synching values
        If Environment.Is64BitProcess Then
            RiskOptMultiCoreGetRunResults = RiskOptMultiCoreGetRunResultsVB64(organismID, haveResultsVB, myCellsToGetValueFor, NumIters, startSimTime, endSimTime)
        Else
            RiskOptMultiCoreGetRunResults = RiskOptMultiCoreGetRunResultsVB86(organismID, haveResultsVB, myCellsToGetValueFor, NumIters, startSimTime, endSimTime)
        End If

        'Whether an error or not, we need check the myCellsToGetValueFor array

        ' Check if myCellsToGetValueFor is nothing (no data)
        If (myCellsToGetValueFor Is Nothing) Then
            cellsToGetValueFor = Nothing
        Else
            ' Check if myCellsToGetValueFor needs translation
            If (myCellsToGetValueFor.GetLowerBound(0) <> 0) Then
                ' A SAFEARRAY can start at an index other than 0, for example 1. Such an array is
                ' passed to ArrayChangeBaseIndex with target base 0 before it is copied.
                ArrayUtil.ArrayChangeBaseIndex(myCellsToGetValueFor, GetType(Double), 0)
            End If

            ' Copy myCellsToGetValueFor into cellsToGetValueFor
            ReDim cellsToGetValueFor(myCellsToGetValueFor.Length - 1)
            ' Copies by position into the freshly sized zero-based Double array. Four values, for
            ' instance, land at indices 0 to 3.
            System.Array.Copy(myCellsToGetValueFor, cellsToGetValueFor, myCellsToGetValueFor.Length)
        End If

        ' The function name here holds the native return code assigned above. It is logged before
        ' any sentinel or error check, so failed calls are logged too.
        p_Context.DebugLog.WriteText("About to call RiskOptMultiCoreGetRunResultsVB returned: " & RiskOptMultiCoreGetRunResults & ", haveResultsVB=" & haveResultsVB, False)

        ' No Dtools error encoding, NumIters is used to determine if the error was treated already
        If NumIters = -2 Then
            ' NumIters is -2, which the code treats as an error already handled on the engine
            ' side, so the user sees a localised message instead of a raw DtoolsException.
            Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Macro, "RISKOptimizer_S5500_MessageText_ErrorRunningMultiCPU"))
        ElseIf NumIters = -3 Then
            ' We are in User Pressed Cancel state. Throw cancellation exception
            Throw New OperationCanceledException
        Else
            If ((RiskOptMultiCoreGetRunResults <> 0)) Then
                Throw New DtoolsException(RiskOptMultiCoreGetRunResults)
            End If
        End If

    End Function

    ''' <summary>
    ''' Has no status to check. Its only addition over a plain forward is the pair of debug log
    ''' entries.
    ''' </summary>
    Public Shared Sub RiskOptNewBestJustFoundVB(p_Context As AddinContext)
        p_Context.DebugLog.WriteText("About to call RiskOptNewBestJustFoundVB", False)
        If Environment.Is64BitProcess Then
            RiskOptNewBestJustFoundVB64()
        Else
            RiskOptNewBestJustFoundVB86()
        End If
        p_Context.DebugLog.WriteText("RiskOptNewBestJustFoundVB returned", False)
    End Sub

    ''' <summary>
    ''' Records the host application's enabled state, disables it for the native call, then restores
    ''' the recorded state. The precedent flags come back as an untyped Array of VT_BOOL values.
    ''' </summary>
    Public Shared Function RiskOptDetectRiskPrecedentsVB(p_Context As AddinContext, cell As Microsoft.Office.Interop.Excel.Range) As System.Array
        ' Dont let any of the RiskOpt code to detect model changes
        ' This was causing issues with a very large model with about 40,000 compound functions (the DataModified method was taking over 1 second).

        Dim needToRestoreAppEnabledState As Boolean
        Dim originalAppEnabledState As AppEnabledState
        ' Fills both locals: the flag says whether a change was made, and the original state is
        ' what the restore step writes back.
        SetAppEnabledStateBeforeDtoolsCall(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)

        If Environment.Is64BitProcess Then
            RiskOptDetectRiskPrecedentsVB = RiskOptDetectRiskPrecedentsVB64(cell)
        Else
            RiskOptDetectRiskPrecedentsVB = RiskOptDetectRiskPrecedentsVB86(cell)
        End If

        ' Runs after the native call returns normally, using the values captured before the call.
        RestoreAppEnabledStateIfNeeded(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)
    End Function

    ''' <summary>
    ''' Uses the same disable, call, restore sequence as the precedent detection, around a call that
    ''' takes no arguments.
    ''' </summary>
    Public Shared Sub RiskOptPreDetectRiskPrecedentsVB(p_Context As AddinContext)
        ' Dont let any of the RiskOpt code to detect model changes
        ' This was causing issues with a very large model with about 40,000 compound functions (the DataModified method was taking over 1 second).

        Dim needToRestoreAppEnabledState As Boolean
        Dim originalAppEnabledState As AppEnabledState
        SetAppEnabledStateBeforeDtoolsCall(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)

        If Environment.Is64BitProcess Then
            RiskOptPreDetectRiskPrecedentsVB64()
        Else
            RiskOptPreDetectRiskPrecedentsVB86()
        End If

        RestoreAppEnabledStateIfNeeded(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)
    End Sub

    ''' <summary>
    ''' Same disable, call, restore wrapping as the pre-detection step.
    ''' </summary>
    Public Shared Sub RiskOptPostDetectRiskPrecedentsVB(p_Context As AddinContext)
        ' Dont let any of the RiskOpt code to detect model changes
        ' This was causing issues with a very large model with about 40,000 compound functions (the DataModified method was taking over 1 second).

        Dim needToRestoreAppEnabledState As Boolean
        Dim originalAppEnabledState As AppEnabledState
        SetAppEnabledStateBeforeDtoolsCall(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)

        If Environment.Is64BitProcess Then
            RiskOptPostDetectRiskPrecedentsVB64()
        Else
            RiskOptPostDetectRiskPrecedentsVB86()
        End If

        RestoreAppEnabledStateIfNeeded(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)
    End Sub

    ''' <summary>
    ''' A plain forward with no logging or status.
    ''' </summary>
    Public Shared Sub RiskOptRestoreBestRiskInfoFunctionValuesVB()
        If Environment.Is64BitProcess Then
            RiskOptRestoreBestRiskInfoFunctionValuesVB64()
        Else
            RiskOptRestoreBestRiskInfoFunctionValuesVB86()
        End If
    End Sub

    ''' <summary>
    ''' A plain forward of the simulation number.
    ''' </summary>
    Public Shared Sub RiskOptRestoreSimulationValuesVB(simNum As Integer)
        If Environment.Is64BitProcess Then
            RiskOptRestoreSimulationValuesVB64(simNum)
        Else
            RiskOptRestoreSimulationValuesVB86(simNum)
        End If
    End Sub

    ''' <summary>
    ''' Throws on any nonzero code, so when it returns normally the value is always 0.
    ''' </summary>
    Public Shared Function RiskOptMultiCoreRestoreSimulationValuesVB(organismID As Integer) As Integer
        If Environment.Is64BitProcess Then
            RiskOptMultiCoreRestoreSimulationValuesVB = RiskOptMultiCoreRestoreSimulationValuesVB64(organismID)
        Else
            RiskOptMultiCoreRestoreSimulationValuesVB = RiskOptMultiCoreRestoreSimulationValuesVB86(organismID)
        End If
        If RiskOptMultiCoreRestoreSimulationValuesVB <> 0 Then
            Throw New DtoolsException(RiskOptMultiCoreRestoreSimulationValuesVB)
        End If
    End Function

    ''' <summary>
    ''' Returns the engine's code as is. Unlike the multi-core restore, it never throws on nonzero.
    ''' </summary>
    Public Shared Function RiskOptRunCleanupVB() As Integer
        If Environment.Is64BitProcess Then
            RiskOptRunCleanupVB = RiskOptRunCleanupVB64()
        Else
            RiskOptRunCleanupVB = RiskOptRunCleanupVB86()
        End If
    End Function

    ''' <summary>
    ''' Also returns its raw code, so checking success is left to the caller.
    ''' </summary>
    Public Shared Function RiskOptMultiCoreRunCleanupVB() As Integer
        If Environment.Is64BitProcess Then
            RiskOptMultiCoreRunCleanupVB = RiskOptMultiCoreRunCleanupVB64()
        Else
            RiskOptMultiCoreRunCleanupVB = RiskOptMultiCoreRunCleanupVB86()
        End If
    End Function

    ''' <summary>
    ''' Throws DtoolsException on a nonzero code, so a normal return always yields 0.
    ''' </summary>
    Public Shared Function RiskOptAddConstraintVB(constraintDeltaCell As Microsoft.Office.Interop.Excel.Range, hardOrSoft As Integer, iterOrSim As Integer) As Integer
        If Environment.Is64BitProcess Then
            RiskOptAddConstraintVB = RiskOptAddConstraintVB64(constraintDeltaCell, hardOrSoft, iterOrSim)
        Else
            RiskOptAddConstraintVB = RiskOptAddConstraintVB86(constraintDeltaCell, hardOrSoft, iterOrSim)
        End If
        If RiskOptAddConstraintVB <> 0 Then
            Throw New DtoolsException(RiskOptAddConstraintVB)
        End If
    End Function

    ''' <summary>
    ''' The core estimate comes back through numCoresToUseVB. A nonzero code throws before the
    ''' caller can read it.
    ''' </summary>
    Public Shared Function RiskOptEstimateNumCores(itersPerSim As Integer, runExtent As Integer, ByRef numCoresToUseVB As Integer) As Integer
        If Environment.Is64BitProcess Then
            RiskOptEstimateNumCores = RiskOptEstimateNumCores2VB64(itersPerSim, runExtent, numCoresToUseVB)
        Else
            RiskOptEstimateNumCores = RiskOptEstimateNumCores2VB86(itersPerSim, runExtent, numCoresToUseVB)
        End If
        If RiskOptEstimateNumCores <> 0 Then
            Throw New DtoolsException(RiskOptEstimateNumCores)
        End If
    End Function

    ''' <summary>
    ''' Disables the host application around the native setup. The restore runs before the return
    ''' code is checked, so the original state is back in place even when DtoolsException follows.
    ''' macroString is ByVal here, so any rewrite by the engine stays local. cancelled is ByRef
    ''' throughout.
    ''' </summary>
    Public Shared Function RiskOptRunSetupVB(p_Context As AddinContext, targetCell As Microsoft.Office.Interop.Excel.Range, constraintSolverMode As Boolean, iterConstraintsDontStopSim As Boolean, stoppingMode As Integer, minMaxClosest As Integer, targetValue As Double, numAdjustableCells As Integer, vbaCallPeriod As Integer, maxIters As Integer, macroTypes As Integer, macroString As String, updateDisplay As Boolean, rngType As Integer, seed As Integer, useSameRandomNumberStreamForEachSim As Boolean, samplingType As Integer, saveInputsMode As Integer, convergenceTestingEnabled As Boolean, convergenceTestingPeriod As Integer, testAllOutputsForConvergence As Boolean, convergenceTolerance As Double, convergenceConfidenceLevel As Double, testMeanForConvergence As Boolean, testStdDevForConvergence As Boolean, testPercentileForConvergence As Boolean, percentileToTestForConvergence As Double, smartSensitivityAnalysis As Boolean, updateStatsFuncsMethod As Integer, macroRecalcSamplingMode As Integer, correlationsEnabledState As Integer, ByRef cancelled As Boolean) As Integer

        ' Dont let any of the RiskOpt code to detect model changes
        ' This was causing issues with a very large model with about 40,000 compound functions (the DataModified method was taking over 1 second).
        Dim needToRestoreAppEnabledState As Boolean
        Dim originalAppEnabledState As AppEnabledState
        SetAppEnabledStateBeforeDtoolsCall(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)

        If Environment.Is64BitProcess Then
            RiskOptRunSetupVB = RiskOptRunSetupVB64(targetCell, constraintSolverMode, iterConstraintsDontStopSim, stoppingMode, minMaxClosest, targetValue, numAdjustableCells, vbaCallPeriod, maxIters, macroTypes, macroString, updateDisplay, rngType, seed, useSameRandomNumberStreamForEachSim, samplingType, saveInputsMode, convergenceTestingEnabled, convergenceTestingPeriod, testAllOutputsForConvergence, convergenceTolerance, convergenceConfidenceLevel, testMeanForConvergence, testStdDevForConvergence, testPercentileForConvergence, percentileToTestForConvergence, smartSensitivityAnalysis, updateStatsFuncsMethod, macroRecalcSamplingMode, correlationsEnabledState, cancelled)
        Else
            RiskOptRunSetupVB = RiskOptRunSetupVB86(targetCell, constraintSolverMode, iterConstraintsDontStopSim, stoppingMode, minMaxClosest, targetValue, numAdjustableCells, vbaCallPeriod, maxIters, macroTypes, macroString, updateDisplay, rngType, seed, useSameRandomNumberStreamForEachSim, samplingType, saveInputsMode, convergenceTestingEnabled, convergenceTestingPeriod, testAllOutputsForConvergence, convergenceTolerance, convergenceConfidenceLevel, testMeanForConvergence, testStdDevForConvergence, testPercentileForConvergence, percentileToTestForConvergence, smartSensitivityAnalysis, updateStatsFuncsMethod, macroRecalcSamplingMode, correlationsEnabledState, cancelled)
        End If

        RestoreAppEnabledStateIfNeeded(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)

        If RiskOptRunSetupVB <> 0 Then
            Throw New DtoolsException(RiskOptRunSetupVB)
        End If
    End Function

    ''' <summary>
    ''' Follows the single-core setup's order: disable, log, call, log the code, restore, then throw
    ''' on nonzero. That order keeps the host state restored for failing calls too. The three Range
    ''' arrays are passed to the engine as SafeArrays.
    ''' </summary>
    Public Shared Function RiskOptMultiCoreRunSetupVB(p_Context As AddinContext, targetCell As Microsoft.Office.Interop.Excel.Range, iterConstraintsDontStopSim As Boolean, stoppingMode As Integer, vbaCallPeriod As Integer, maxIters As Integer, macroTypes As Integer, macroString As String, rngType As Integer, seed As Integer, useSameRandomNumberStreamForEachSim As Boolean, samplingType As Integer, saveInputsMode As Integer, convergenceTestingEnabled As Boolean, convergenceTestingPeriod As Integer, testAllOutputsForConvergence As Boolean, convergenceTolerance As Double, convergenceConfidenceLevel As Double, testMeanForConvergence As Boolean, testStdDevForConvergence As Boolean, testPercentileForConvergence As Boolean, percentileToTestForConvergence As Double, smartSensitivityAnalysis As Boolean, updateStatsFuncsMethod As Integer, macroRecalcSamplingMode As Integer, numCores As Integer, OptEngine As Integer, AdjustableCellRanges() As Microsoft.Office.Interop.Excel.Range, cellsToGetValueFor() As Microsoft.Office.Interop.Excel.Range, rangesToCheckForConvergence() As Microsoft.Office.Interop.Excel.Range, correlationsEnabledState As Integer, ByRef cancelled As Boolean) As Integer

        ' Dont let any of the RiskOpt code to detect model changes
        ' This was causing issues with a very large model with about 40,000 compound functions (the DataModified method was taking over 1 second).
        Dim needToRestoreAppEnabledState As Boolean
        Dim originalAppEnabledState As AppEnabledState
        SetAppEnabledStateBeforeDtoolsCall(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)

        p_Context.DebugLog.WriteText("About to call RiskOptMultiCoreRunSetupVB", False)
        If Environment.Is64BitProcess Then
            RiskOptMultiCoreRunSetupVB = RiskOptMultiCoreRunSetupVB64(targetCell, iterConstraintsDontStopSim, stoppingMode, vbaCallPeriod, maxIters, macroTypes, macroString, rngType, seed, useSameRandomNumberStreamForEachSim, samplingType, saveInputsMode, convergenceTestingEnabled, convergenceTestingPeriod, testAllOutputsForConvergence, convergenceTolerance, convergenceConfidenceLevel, testMeanForConvergence, testStdDevForConvergence, testPercentileForConvergence, percentileToTestForConvergence, smartSensitivityAnalysis, updateStatsFuncsMethod, macroRecalcSamplingMode, numCores, OptEngine, AdjustableCellRanges, cellsToGetValueFor, rangesToCheckForConvergence, correlationsEnabledState, cancelled)
        Else
            RiskOptMultiCoreRunSetupVB = RiskOptMultiCoreRunSetupVB86(targetCell, iterConstraintsDontStopSim, stoppingMode, vbaCallPeriod, maxIters, macroTypes, macroString, rngType, seed, useSameRandomNumberStreamForEachSim, samplingType, saveInputsMode, convergenceTestingEnabled, convergenceTestingPeriod, testAllOutputsForConvergence, convergenceTolerance, convergenceConfidenceLevel, testMeanForConvergence, testStdDevForConvergence, testPercentileForConvergence, percentileToTestForConvergence, smartSensitivityAnalysis, updateStatsFuncsMethod, macroRecalcSamplingMode, numCores, OptEngine, AdjustableCellRanges, cellsToGetValueFor, rangesToCheckForConvergence, correlationsEnabledState, cancelled)
        End If

        p_Context.DebugLog.WriteText("RiskOptMultiCoreRunSetupVB returned: " & RiskOptMultiCoreRunSetupVB, False)

        RestoreAppEnabledStateIfNeeded(p_Context, needToRestoreAppEnabledState, originalAppEnabledState)

        If RiskOptMultiCoreRunSetupVB <> 0 Then
            Throw New DtoolsException(RiskOptMultiCoreRunSetupVB)
        End If
    End Function

    ''' <summary>
    ''' constraintArray, numItersRun and cancelled are ByRef through to the engine, so the caller
    ''' sees what it writes. A nonzero code throws after those values are set.
    ''' </summary>
    Public Shared Function RiskOptRunVB(worstResultInPop As Double, ByRef numItersRun As Integer, ByRef constraintArray() As Double, ByRef cancelled As Boolean) As Integer
        If Environment.Is64BitProcess Then
            RiskOptRunVB = RiskOptRunVB64(worstResultInPop, numItersRun, constraintArray, cancelled)
        Else
            RiskOptRunVB = RiskOptRunVB86(worstResultInPop, numItersRun, constraintArray, cancelled)
        End If
        If RiskOptRunVB <> 0 Then
            Throw New DtoolsException(RiskOptRunVB)
        End If
    End Function

    ''' <summary>
    ''' Logs the call and its return code, then throws DtoolsException for any nonzero code.
    ''' </summary>
    Public Shared Function RiskOptMultiCoreRunVB(p_Context As AddinContext, adjustableCellValuesVB() As Double, organismIdVB As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call RiskOptMultiCoreRunVB", False)
        If Environment.Is64BitProcess Then
            RiskOptMultiCoreRunVB = RiskOptMultiCoreRunVB64(adjustableCellValuesVB, organismIdVB)
        Else
            RiskOptMultiCoreRunVB = RiskOptMultiCoreRunVB86(adjustableCellValuesVB, organismIdVB)
        End If
        p_Context.DebugLog.WriteText("RiskOptMultiCoreRunVB returned: " & RiskOptMultiCoreRunVB, False)
        If RiskOptMultiCoreRunVB <> 0 Then
            Throw New DtoolsException(RiskOptMultiCoreRunVB)
        End If
    End Function

    ''' <summary>
    ''' Logs the organism id and save flag before the call and the code after, then throws on
    ''' nonzero.
    ''' </summary>
    Public Shared Function RiskOptMultiCoreSaveResultsVB(p_Context As AddinContext, organismID As Integer, save As Boolean) As Integer
        p_Context.DebugLog.WriteText("About to call RiskOptMultiCoreSaveResultsVB for organismID: " & organismID & ", save: " & save, False)
        If Environment.Is64BitProcess Then
            RiskOptMultiCoreSaveResultsVB = RiskOptMultiCoreSaveResultsVB64(organismID, save)
        Else
            RiskOptMultiCoreSaveResultsVB = RiskOptMultiCoreSaveResultsVB86(organismID, save)
        End If
        p_Context.DebugLog.WriteText("RiskOptMultiCoreSaveResultsVB returned: " & RiskOptMultiCoreSaveResultsVB, False)
        If RiskOptMultiCoreSaveResultsVB <> 0 Then
            Throw New DtoolsException(RiskOptMultiCoreSaveResultsVB)
        End If
    End Function

    ''' <summary>
    ''' Returns the engine's code unchanged without throwing.
    ''' </summary>
    Public Shared Function RiskSetEffectiveSimNum(p_EffectiveSimNum As Integer) As Integer
        If Environment.Is64BitProcess Then
            RiskSetEffectiveSimNum = RiskSetEffectiveSimNum64(p_EffectiveSimNum)
        Else
            RiskSetEffectiveSimNum = RiskSetEffectiveSimNum86(p_EffectiveSimNum)
        End If
    End Function

    ''' <summary>
    ''' Returns the Short the engine gives back, with no interpretation.
    ''' </summary>
    Public Shared Function SuppressPropertyFunctionReturnArray(p_Suppress As Short) As Short
        If Environment.Is64BitProcess Then
            SuppressPropertyFunctionReturnArray = SuppressPropertyFunctionReturnArray64(p_Suppress)
        Else
            SuppressPropertyFunctionReturnArray = SuppressPropertyFunctionReturnArray86(p_Suppress)
        End If
    End Function

    ''' <summary>
    ''' Checks two levels in order: a nonzero errorCode raises DtoolsException, and only if that is
    ''' 0 does a nonzero successCode raise InvalidOperationException. Example: errorCode 0 with
    ''' successCode 1 ends in InvalidOperationException.
    ''' </summary>
    Public Shared Sub WriteRsklibDataIntoWorkbook(p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

        Dim errorCode As Integer
        Dim successCode As Short

        If Environment.Is64BitProcess Then
            errorCode = WriteRsklibDataIntoWorkbook64(p_Workbook, successCode)
        Else
            errorCode = WriteRsklibDataIntoWorkbook86(p_Workbook, successCode)
        End If

        If errorCode <> 0 Then
            Throw New DtoolsException(errorCode)
        End If

        If successCode <> 0 Then
            Throw New InvalidOperationException("Unable to store RskLib data in workbook.")
        End If

    End Sub

    ''' <summary>
    ''' Same two-level check as the write path, with errorCode tested before successCode.
    ''' </summary>
    Public Shared Sub ReadRsklibDataFromWorkbook(p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

        Dim errorCode As Integer
        Dim successCode As Short

        If Environment.Is64BitProcess Then
            errorCode = ReadRsklibDataFromWorkbook64(p_Workbook, successCode)
        Else
            errorCode = ReadRsklibDataFromWorkbook86(p_Workbook, successCode)
        End If

        If errorCode <> 0 Then
            Throw New DtoolsException(errorCode)
        End If

        If successCode <> 0 Then
            Throw New InvalidOperationException("Unable to read RskLib data from workbook.")
        End If

    End Sub
    ''' <summary>
    ''' Reports no status, so a failed delete is not visible to the caller.
    ''' </summary>
    Public Shared Sub DeleteRskLibDataFromWorkbook(p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        If Environment.Is64BitProcess Then
            DeleteRsklibDataFromWorkbook64(p_Workbook)
        Else
            DeleteRsklibDataFromWorkbook86(p_Workbook)
        End If
    End Sub

    ''' <summary>
    ''' Returns the raw engine code. The results-available and cancelled flags reach the caller
    ''' through the ByRef Shorts.
    ''' </summary>
    Public Shared Function RunSim5(ByRef p_ResultsAvailable As Short, ByRef p_Cancelled As Short) As Integer
        ' Run Simulation through XLL
        If Environment.Is64BitProcess Then
            RunSim5 = RunSim564(p_ResultsAvailable, p_Cancelled)
        Else
            RunSim5 = RunSim586(p_ResultsAvailable, p_Cancelled)
        End If

    End Function

    ''' <summary>
    ''' The enum's Short value is the channel number the engine receives.
    ''' </summary>
    Public Shared Sub RiskUpdateWorkbookGuids(channelNum As Channel)
        If Environment.Is64BitProcess Then
            RiskUpdateWorkbookGuids64(channelNum)
        Else
            RiskUpdateWorkbookGuids86(channelNum)
        End If
    End Sub

    ''' <summary>
    ''' p_Formula is ByVal here, so if the engine rewrites its ByRef BSTR the caller's string is
    ''' unaffected.
    ''' </summary>
    Public Shared Sub SetArrayFormulaEnglish(p_ArrayRange As Microsoft.Office.Interop.Excel.Range, p_Formula As String)
        If Environment.Is64BitProcess Then
            SetArrayFormulaEnglishWVB64(p_ArrayRange, p_Formula)
        Else
            SetArrayFormulaEnglishWVB86(p_ArrayRange, p_Formula)
        End If
    End Sub

    ''' <summary>
    ''' The engine's Integer return is discarded. Only the default name and the two header cells,
    ''' all ByRef, carry results back.
    ''' </summary>
    Public Shared Sub RiskFindLabel(inputCell As Microsoft.Office.Interop.Excel.Range, ByRef defaultNameString As String, ByRef rowHeaderCell As Microsoft.Office.Interop.Excel.Range, ByRef colHeaderCell As Microsoft.Office.Interop.Excel.Range)
        If Environment.Is64BitProcess Then
            Risk4FindLabelWVB64(inputCell, defaultNameString, rowHeaderCell, colHeaderCell)
        Else
            Risk4FindLabelWVB86(inputCell, defaultNameString, rowHeaderCell, colHeaderCell)
        End If
    End Sub

    ''' <summary>
    ''' The sampling-mode enum goes as its Integer value, and completed is set before a nonzero code
    ''' raises DtoolsException.
    ''' </summary>
    Public Shared Sub SwapFunctionsVB(p_IsSwapOut As Integer, p_SamplingMode As RskLib.SamplingTypes, p_HiddenMode As Integer, ByRef completed As Integer)
        Dim dtoolsError As Integer
        If Environment.Is64BitProcess Then
            dtoolsError = SwapFunctionsVB64(p_IsSwapOut, p_SamplingMode, p_HiddenMode, completed)
        Else
            dtoolsError = SwapFunctionsVB86(p_IsSwapOut, p_SamplingMode, p_HiddenMode, completed)
        End If

        If dtoolsError <> 0 Then
            Throw New DtoolsException(dtoolsError)
        End If
    End Sub

    ''' <summary>
    ''' Does not call the XLL. It delegates to RunningExcelSimLibContext with the extra argument
    ''' fixed at True.
    ''' </summary>
    Public Shared Function ResolveCellValueToDisplayText(p_Cell As Microsoft.Office.Interop.Excel.Range) As String
        Return RunningExcelSimLibContext.ResolveCellValueToDisplayText(p_Cell, True)
    End Function

    ''' <summary>
    ''' Also a pure delegation to RunningExcelSimLibContext, adding True as the last argument.
    ''' </summary>
    Public Shared Function ResolveFunctionArgumentToDisplayText(p_ContextCell As Microsoft.Office.Interop.Excel.Range, p_ArgDefinition As String, p_ArgIsLocal As Boolean) As String
        Return RunningExcelSimLibContext.ResolveFunctionArgumentToDisplayText(p_ContextCell, p_ArgDefinition, p_ArgIsLocal, True)
    End Function

    ''' <summary>
    ''' Returns the engine's string, which the DllImport marshals as an AnsiBStr. Errors arrive as
    ''' exceptions through PreserveSig:=False.
    ''' </summary>
    Public Shared Function RiskGetCountEventsString() As String 'only AnsiBStr, WChar are acceptable but BStr is not followed by NET Marshall
        If Environment.Is64BitProcess Then
            Return RiskGetCountEventsStringNet64()
        Else
            Return RiskGetCountEventsStringNet86()
        End If

    End Function

#End Region

#Region "API wrappers to deal with Rskex10"

    ''' <summary>
    ''' Hands the engine Excel, the add-in's callback object and the add-in's identity: its
    ''' workbook, language, version, the licence checked out (handle and system, 0 without one),
    ''' the help file and whether the fitting functions may be registered.
    ''' </summary>
    Private Shared Sub InitializeXlaInformation(p_Context As AddinContext, p_CallbackObject As Object, p_AppId As Short, p_HelpFilePath As String, p_RiskFitFunctionsAllowed As Boolean)
        ' The add-in workbook's full path, so the engine gets a fully qualified file name.
        Dim l_XlaFileName As String = p_Context.AddinWorkbook.FullName
        Dim l_VersionString As String = p_Context.Version.VersionString
        ' Replaces a Nothing help path, so the engine is always passed a string.
        Dim l_HelpFilePath As String = If(p_HelpFilePath, "")
        ' Without a licence, both the handle and the licence system default: 0 and
        ' LicenseSystem.None.
        Dim l_AuthorizationHandle As Integer = If(p_Context.License Is Nothing, 0, p_Context.License.AuthorizationHandle)
        Dim l_LicenseSystem As Short = If(p_Context.License Is Nothing, CShort(LicenseSystem.None), CShort(p_Context.License.System))
        If Environment.Is64BitProcess Then
            ' The language enum is sent as an Integer, and the fit-function permission as 1 or 0.
            InitializeXlaInformation64(p_Context.ExcelApplication, p_CallbackObject, p_AppId, l_XlaFileName, CInt(p_Context.Language), l_VersionString, l_AuthorizationHandle, l_HelpFilePath, If(p_RiskFitFunctionsAllowed, 1, 0), l_LicenseSystem)
        Else
            InitializeXlaInformation86(p_Context.ExcelApplication, p_CallbackObject, p_AppId, l_XlaFileName, CInt(p_Context.Language), l_VersionString, l_AuthorizationHandle, l_HelpFilePath, If(p_RiskFitFunctionsAllowed, 1, 0), l_LicenseSystem)
        End If
    End Sub

    ''' <summary>
    ''' Called with the product id by UnInitializeXLL and with the optimizer constant by
    ''' UnInitializeForRISKOptimizer.
    ''' </summary>
    Private Shared Sub UninitializeXlaInformation(appId As Short)
        If Environment.Is64BitProcess Then
            UninitializeXlaInformation64(appId)
        Else
            UninitializeXlaInformation86(appId)
        End If
    End Sub

#End Region

#Region "Helper functions for wrapper methods"

    ''' <summary>
    ''' Moves both enabled states it handles, FullyEnabled and HostAppDisabledChildWindowsEnabled,
    ''' to FullyDisabled and flags a restore. Any other state, such as one already FullyDisabled, is
    ''' left alone with the flag False. That way nested calls never re-enable an application an
    ''' outer caller had disabled.
    ''' </summary>
    Private Shared Sub SetAppEnabledStateBeforeDtoolsCall(p_Context As AddinContext, ByRef p_NeedToRestoreAppEnabledState As Boolean, ByRef p_OriginalAppEnabledState As AppEnabledState)
        p_NeedToRestoreAppEnabledState = False
        p_OriginalAppEnabledState = p_Context.AppEnabledState
        Select Case p_OriginalAppEnabledState
            Case AppEnabledState.HostAppDisabledChildWindowsEnabled
                p_Context.AppEnabledState = AppEnabledState.FullyDisabled
                p_NeedToRestoreAppEnabledState = True
            Case AppEnabledState.FullyEnabled
                p_Context.AppEnabledState = AppEnabledState.FullyDisabled
                p_NeedToRestoreAppEnabledState = True
        End Select
    End Sub

    ''' <summary>
    ''' Writes back only when the matching disable step changed the state.
    ''' </summary>
    Private Shared Sub RestoreAppEnabledStateIfNeeded(p_Context As AddinContext, p_NeedToRestoreAppEnabledState As Boolean, p_OriginalAppEnabledState As AppEnabledState)
        If p_NeedToRestoreAppEnabledState Then
            p_Context.AppEnabledState = p_OriginalAppEnabledState
        End If
    End Sub
#End Region

#End Region

#Region "Risk 10.0"
#Region "API wrappers"

    ''' <summary>
    ''' Returns the engine's code without translating it.
    ''' </summary>
    Public Shared Function CleanupSim8() As Integer
        If Environment.Is64BitProcess Then
            CleanupSim8 = CleanupSim864()
        Else
            CleanupSim8 = CleanupSim886()
        End If
    End Function

#End Region

#End Region

#Region "API wrappers"

    ''' <summary>
    ''' Has the engine replace the RiskAutoVary functions that feed the given output cells
    ''' (external addresses) for the product. The two integers go to the XLL as its
    ''' replace-constant and function flags. Any nonzero code throws.
    ''' </summary>
    Public Shared Function RiskSubstituteRiskAutoVarys2(p_Product As Product, p_OutputCells As String(), p_ReplaceConstFlag As Integer, p_FuncFlag As Integer) As Integer
        ' The product enum is narrowed to Short for the callerApp parameter, and the output
        ' addresses go as a SAFEARRAY of BSTRs. A nonzero code throws, so a normal return is
        ' always 0.
        Dim l_ReturnCode As Integer
        If Environment.Is64BitProcess Then
            l_ReturnCode = RiskSubstituteRiskAutoVarys264(CShort(p_Product), p_OutputCells, p_ReplaceConstFlag, p_FuncFlag)
        Else
            l_ReturnCode = RiskSubstituteRiskAutoVarys286(CShort(p_Product), p_OutputCells, p_ReplaceConstFlag, p_FuncFlag)
        End If
        If (l_ReturnCode <> 0) Then
            Throw New DtoolsException(l_ReturnCode)
        End If
        Return l_ReturnCode
    End Function

    ''' <summary>
    ''' The channel goes as Short and the flag as Integer. The call throws on any nonzero code, so
    ''' the returned value is 0 whenever it returns.
    ''' </summary>
    Public Shared Function RiskProcessVaryFuncs2(p_ChannelNum As Channel, p_FuncFlag As FunctionFlag) As Integer
        Dim l_ReturnCode As Integer
        If Environment.Is64BitProcess Then
            l_ReturnCode = RiskProcessVaryFuncs264(p_ChannelNum, p_FuncFlag)
        Else
            l_ReturnCode = RiskProcessVaryFuncs286(p_ChannelNum, p_FuncFlag)
        End If
        If (l_ReturnCode <> 0) Then
            Throw New DtoolsException(l_ReturnCode)
        End If
        Return l_ReturnCode
    End Function

    ''' <summary>
    ''' Always passes 1 for the native isTopRank5 argument. Iteration counts come back ByRef, and
    ''' the Short code throws when nonzero.
    ''' </summary>
    Public Shared Function RiskVaryCount(p_ChannelNum As Channel, ByRef p_NumIterations As Integer, ByRef p_NumMultiIterations As Integer) As Short
        Dim l_ReturnCode As Short
        If Environment.Is64BitProcess Then
            l_ReturnCode = RiskVaryCount64(p_ChannelNum, 1, p_NumIterations, p_NumMultiIterations)
        Else
            l_ReturnCode = RiskVaryCount86(p_ChannelNum, 1, p_NumIterations, p_NumMultiIterations)
        End If
        If (l_ReturnCode <> 0) Then
            Throw New DtoolsException(l_ReturnCode)
        End If
        Return l_ReturnCode
    End Function

#End Region

#Region "Internal Dtools Native APIs"

#Region "Risk 10.0"
#Region "Native Dtools APIs"
#Region "CleanupSim"

    ''' <summary>
    ''' Takes no arguments. The managed wrapper is CleanupSim8.
    ''' </summary>
    Private Declare Function CleanupSim864 Lib "DTOOLS8_x64.XLL" Alias "CleanupSim8" () As Integer
    Private Declare Function CleanupSim886 Lib "DTOOLS8_x86.XLL" Alias "CleanupSim8" () As Integer

#End Region

#End Region

#End Region

#Region "Dtools Net Interop functions"
#Region "1. Wrapper methods"

    ''' <summary>
    ''' With PreserveSig:=False, the interop layer treats the native return as an HRESULT, throws on
    ''' failure, and maps the last out parameter to the managed return value. Here that is a BSTR
    ''' String. The Boolean argument uses the default 4-byte BOOL.
    ''' </summary>
    <DllImport("Dtools8_x86.xll", EntryPoint:="RemoveLeadingAmpersandsFromTokensNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function RemoveLeadingAmpersandsFromTokensNet86(<MarshalAs(UnmanagedType.BStr)> ByVal formulaVB As String, ByVal formulaIsInLocalLanguage As Boolean, ByVal tokenTypesToProcess As Integer) As <MarshalAs(UnmanagedType.BStr)> String
    End Function

    ''' <summary>
    ''' The x64 twin; its signature must match the x86 one, since the wrapper forwards the same
    ''' three arguments to both.
    ''' </summary>
    <DllImport("Dtools8_x64.xll", EntryPoint:="RemoveLeadingAmpersandsFromTokensNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function RemoveLeadingAmpersandsFromTokensNet64(<MarshalAs(UnmanagedType.BStr)> ByVal formulaVB As String, ByVal formulaIsInLocalLanguage As Boolean, ByVal tokenTypesToProcess As Integer) As <MarshalAs(UnmanagedType.BStr)> String
    End Function

    ''' <summary>
    ''' Takes the cell as a COM Range and five Boolean options, each a 4-byte BOOL. The resolved
    ''' formula comes back as the HRESULT-mapped BSTR result.
    ''' </summary>
    <DllImport("Dtools8_x86.xll", EntryPoint:="ResolveFormulaNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function ResolveFormulaNet86(ByVal sourceCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.BStr)> ByVal formulaVB As String, ByVal formulaIsInLocalLanguage As Boolean, ByVal resolveOnlyRiskFunctionArgs As Boolean, ByVal resolveOnlyRiskDistributions As Boolean, ByVal removePropertyFunctions As Boolean, ByVal returnResolvedFormulaInLocalLanguage As Boolean) As <MarshalAs(UnmanagedType.BStr)> String 'uses call back
    End Function

    ''' <summary>
    ''' Same signature as the x86 twin, because ResolveFormulaNet forwards identical arguments to
    ''' both.
    ''' </summary>
    <DllImport("Dtools8_x64.xll", EntryPoint:="ResolveFormulaNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function ResolveFormulaNet64(ByVal sourceCell As Microsoft.Office.Interop.Excel.Range, <MarshalAs(UnmanagedType.BStr)> ByVal formulaVB As String, ByVal formulaIsInLocalLanguage As Boolean, ByVal resolveOnlyRiskFunctionArgs As Boolean, ByVal resolveOnlyRiskDistributions As Boolean, ByVal removePropertyFunctions As Boolean, ByVal returnResolvedFormulaInLocalLanguage As Boolean) As <MarshalAs(UnmanagedType.BStr)> String 'uses call back
    End Function

    ''' <summary>
    ''' Returns its string as an AnsiBStr, and failures surface as exceptions through
    ''' PreserveSig:=False.
    ''' </summary>
    <DllImport("Dtools8_x86.xll", EntryPoint:="RiskGetCountEventsStringNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function RiskGetCountEventsStringNet86() As <MarshalAs(UnmanagedType.AnsiBStr)> String
    End Function

    ''' <summary>
    ''' The 64-bit counterpart, with the same AnsiBStr return.
    ''' </summary>
    <DllImport("Dtools8_x64.xll", EntryPoint:="RiskGetCountEventsStringNet", CharSet:=CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function RiskGetCountEventsStringNet64() As <MarshalAs(UnmanagedType.AnsiBStr)> String
    End Function
#End Region


#End Region

#Region "Network Licensing Support"
    ' XLL Dtools function for on-demand vary
    'possible settings for functionFlag taking from XLUtil.DeclareDtools
    '     RiskRemoveAutoVarysTemp = 4
    '     RiskUpdateAutoVarys = 5
    ' SamplingMode: Sim (1) or Mod (0)

    Private Declare Function RiskProcessVaryFuncs264 Lib "DTOOLS8_x64.XLL" Alias "RiskProcessVaryFuncs2" (ByVal channelNum As Short, ByVal funcFlag As Integer) As Integer
    ''' <summary>
    ''' The x86 twin takes the channel as Short. The RiskProcessVaryFuncs2 wrapper passes the
    ''' Channel enum, whose underlying type is Short, without conversion.
    ''' </summary>
    Private Declare Function RiskProcessVaryFuncs286 Lib "DTOOLS8_x86.XLL" Alias "RiskProcessVaryFuncs2" (ByVal channelNum As Short, ByVal funcFlag As Integer) As Integer

    ' XLL Dtools function to Replace RiskAutoVarys by plain values and attach the function in comment, or put in a Constant(Comment)
    Private Declare Function RiskSubstituteRiskAutoVarys264 Lib "DTOOLS8_x64.XLL" Alias "RiskSubstituteRiskAutoVarys2" (ByVal callerApp As Short, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef outputs() As String, ByVal replaceConstFlag As Integer, ByVal funcFlag As Integer) As Integer
    ''' <summary>
    ''' The output addresses cross as a ByRef SAFEARRAY of BSTRs, and callerApp is the Short product
    ''' id.
    ''' </summary>
    Private Declare Function RiskSubstituteRiskAutoVarys286 Lib "DTOOLS8_x86.XLL" Alias "RiskSubstituteRiskAutoVarys2" (ByVal callerApp As Short, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef outputs() As String, ByVal replaceConstFlag As Integer, ByVal funcFlag As Integer) As Integer

    'XLL Dtools function to adjust the number of iteration displayed
    Private Declare Function RiskVaryCount64 Lib "DTOOLS8_x64.XLL" Alias "RiskVaryCount" (ByVal channelNum As Short, ByVal isTopRank5 As Short, ByRef numIters As Integer, ByRef numMultiIters As Integer) As Short
    ''' <summary>
    ''' isTopRank5 is a Short input, and the two counts are ByRef Integers the engine fills.
    ''' </summary>
    Private Declare Function RiskVaryCount86 Lib "DTOOLS8_x86.XLL" Alias "RiskVaryCount" (ByVal channelNum As Short, ByVal isTopRank5 As Short, ByRef numIters As Integer, ByRef numMultiIters As Integer) As Short

#End Region

#End Region

End Class
