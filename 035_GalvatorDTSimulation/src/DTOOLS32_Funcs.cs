/*
 * Declares the platform-invoke bindings into one native Excel add-in library, named by lib, that
 * the simulation code uses for channels, data sources, swapping risk functions in and out, formula
 * resolution and workbook data. Every import sets PreserveSig to false. The native function
 * therefore returns an HRESULT, which the runtime turns into an exception on failure, and the
 * declared return value is taken from the native function's final out parameter. Byte arrays come
 * back as SAFEARRAYs of unsigned bytes and strings as BSTRs; the marshaler copies both into
 * managed objects and frees the native ones. The class holds no state of its own.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation
{
    /// <summary>
    /// LinkDemand checks only the immediate caller for unmanaged-code permission, at JIT time, not
    /// the whole call stack, and it only has effect under .NET Framework code access security.
    /// </summary>
    [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
    internal static class DTOOLS32_Funcs // P Invokes
    {
        #region Private Fields

        /// <summary>
        /// Each import loads this file name through the normal DLL search order on its first call.
        /// A missing library or one of the wrong bitness therefore surfaces as DllNotFoundException
        /// or BadImageFormatException at that call, not when the class loads.
        /// </summary>
        private const string lib = "DTOOLS8_x86.XLL";

        #endregion

        #region Public Methods

        /// <summary>
        /// Takes no arguments; the int is the native out value, and failure arrives as an exception
        /// rather than as a sentinel return.
        /// </summary>
        [DllImport(lib, EntryPoint = "Get_hVarsNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int Get_hVarsNet();

        // Rerun this after doing GlobalMemFreePtr because anything allocated by the latter will have
        //  been in the wrong allocation unit if an ExcelInterface.dll did the allocation.
        [DllImport(lib, EntryPoint = "ReregisterFunctionsNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void ReregisterFunctionsNet(GalvatorApp appId, bool CurrentLicenseAllowsRiskFitFuncs);

        /// <summary>
        /// The marshaler keeps the SafeHandle from being released while the native code uses its
        /// raw pointer. The channel crosses as a 16-bit short. dataType is passed in and may be
        /// rewritten, while dataIndex is only written. The bool result marshals as a 4-byte Win32
        /// BOOL.
        /// </summary>
        [DllImport(lib, EntryPoint = "IdentifyDataSourceNetH", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern bool IdentifyDataSourceNetH(SafeMemoryHandle hVars, ChannelType channel, [MarshalAs(UnmanagedType.LPWStr)]string dataSource,
            bool dataSourceIsCellReference, ref SampleDataType dataType, out int dataIndex);

        /// <summary>
        /// Returns nothing; the only feedback is a failing HRESULT thrown as an exception.
        /// </summary>
        [DllImport(lib, EntryPoint = "CalcCellRefFuncValuesNetH", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void CalcCellRefFuncValuesNetH(SafeMemoryHandle hVars, ChannelType channel);

        /// <summary>
        /// The callback object goes across as an IDispatch pointer together with a name string and
        /// an int mode. The returned SAFEARRAY is copied into a new managed byte array.
        /// </summary>
        [DllImport(lib, EntryPoint = "SwapFunctionsInNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] SwapFunctionsInNet([MarshalAs(UnmanagedType.IDispatch)] object fixFuncDialogFuncCallback, [MarshalAs(UnmanagedType.LPWStr)]string fixFuncDialogFuncName, int promptMode);

        /// <summary>
        /// samplingType crosses as its enum's underlying integer. The byte array is a fresh managed
        /// copy, so editing it does not touch native state.
        /// </summary>
        [DllImport(lib, EntryPoint = "SwapFunctionsOutNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] SwapFunctionsOutNet(SamplingType samplingType);

        /// <summary>
        /// The bool marshals as a 4-byte BOOL by default, so the native parameter must be
        /// BOOL-sized; the same holds for the bool arguments below.
        /// </summary>
        [DllImport(lib, EntryPoint = "ReregisterFunctionsBasedOnAtRiskSwappedStateNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void ReregisterFunctionsBasedOnAtRiskSwappedStateNet(bool swappedIn);

        /// <summary>
        /// Returns nothing; its only argument is the deleteDataSheets flag.
        /// </summary>
        [DllImport(lib, EntryPoint = "DeleteSwappedHiddenSheetsNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void DeleteSwappedHiddenSheetsNet(bool deleteDataSheets);

        /// <summary>
        /// Takes the sampling mode as a plain int, unlike SwapFunctionsOutNet, which takes a
        /// SamplingType.
        /// </summary>
        [DllImport(lib, EntryPoint = "RemoveRiskFunctionsNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RemoveRiskFunctionsNet(int samplingMode);

        #region Resolve and FullyQualify/Dequalify functions

        // Returns the resolved version of the given Excel formula.
        // 'formula' is expected to be in English if formulaIsInLocalLanguage is false
        [DllImport(lib, EntryPoint = "ResolveFormulaNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)]string formula, bool formulaIsInLocalLanguage,
            bool resolveOnlyRiskFunctionArgs, bool resolveOnlyRiskDistributionsAndTimeSeries, bool removePropertyFunctions, bool returnResolvedFormulaInLocalLanguage);

        /// <summary>
        /// More resolve'ish functions
        /// </summary>
        [DllImport(lib, EntryPoint = "ResolveCellValueToDisplayTextNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveCellValueToDisplayTextNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, bool returnResolvedTextInLocalLanguage);

        /// <summary>
        /// The two language flags are independent, so argument text given in English can come back
        /// in the local language, or the reverse.
        /// </summary>
        [DllImport(lib, EntryPoint = "ResolveFunctionArgumentToDisplayTextNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveFunctionArgumentToDisplayTextNet([MarshalAs(UnmanagedType.IDispatch)]object contextCell, [MarshalAs(UnmanagedType.BStr)]string argText,
            bool argTextIsInLocalLanguage, bool returnResolvedArgTextInLocalLanguage);

        /// <summary>
        /// The double is passed by value; the BSTR result becomes a managed string, and the
        /// marshaler frees the native copy.
        /// </summary>
        [DllImport(lib, EntryPoint = "ResolveDoubleToDisplayTextNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveDoubleToDisplayTextNet(double value, bool valueIsDate, bool returnResolvedTextInLocalLanguage);


        /// <param name="formula">Excel Formula in LocalLanguage</param>
        /// <param name="formulaIsLocal">true if formula is in local language, false if in English (InvariantCulture language)</param>
        /// <returns>Excel Formula in LocalLanguage</returns>
        [DllImport(lib, EntryPoint = "FullyQualifyFormulaNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string FullyQualifyFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, [MarshalAs(UnmanagedType.LPWStr)] string formula, bool formulaIsLocal);

        /// <param name="formula">Excel Formula in LocalLanguage</param>
        /// <param name="formulaIsLocal">true if formula is in local language, false if in English (InvariantCulture language)</param>
        /// <returns>Excel Formula in LocalLanguage</returns>
        [DllImport(lib, EntryPoint = "FullyDequalifyFormulaNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string FullyDequalifyFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, [MarshalAs(UnmanagedType.LPWStr)] string formula, bool formulaIsLocal);

        #endregion

        #region RiskOptimizer Functions

        /// <returns>The file path</returns>
        [DllImport(lib, EntryPoint = "RiskOptExtractSavedSimulationToReviewFileNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string RiskOptExtractSavedSimulationToReviewFileNet(int organismId);
        #endregion

        /// <summary>
        /// Neither this nor ClearModelDataNet takes arguments or returns a value. Only a failing
        /// HRESULT, thrown as an exception, reports a problem.
        /// </summary>
        [DllImport(lib, EntryPoint = "WorkbookClosedNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void WorkbookClosedNet();

        [DllImport(lib, EntryPoint = "ClearModelDataNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void ClearModelDataNet();

        // Errors assosiated with distributions during a Scanning operation
        [DllImport(lib, EntryPoint = "GetScanDistributionErrorsNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] GetScanDistributionErrorsNet();

        // Errors assosiated with distributions during a Risk Fit operation
        [DllImport(lib, EntryPoint = "CheckDistributionForErrorsNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] CheckDistributionForErrorsNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)]string formula, bool formulaIsInLocalLanguage);

        /// <summary>
        /// workbook goes across as IDispatch and both names as null-terminated UTF-16 pointers.
        /// func is a 16-bit code whose values are defined by the native side.
        /// </summary>
        [DllImport(lib, EntryPoint = "ExcelInternalDataStorageNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void ExcelInternalDataStorageNet([MarshalAs(UnmanagedType.IDispatch)] object workbook, [MarshalAs(UnmanagedType.LPWStr)]string fqFileName, [MarshalAs(UnmanagedType.LPWStr)]string dataName, short func);

        // Finds the correlations of SRA generated simulation data saved to a simulation file
        [DllImport(lib, EntryPoint = "FindCorrelationsNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] FindCorrelationsNet();

        /// <summary>
        /// A null BSTR result comes back as a null managed string, so callers may need to handle
        /// null.
        /// </summary>
        [DllImport(lib, EntryPoint = "GetSraHiddenSheetNamePrefixNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string GetSraHiddenSheetNamePrefixNet();


        #endregion
    }
}
