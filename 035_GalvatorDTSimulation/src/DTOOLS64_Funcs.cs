/*
 * Declares the managed entry points into a native XLL add-in library. They cover data-source
 * lookup, swapping functions in and out, resolving formulas and values to display text,
 * distribution error checks, correlation discovery and workbook data storage. Every import uses
 * Unicode strings and PreserveSig=false, so a failing HRESULT from the native side is raised as a
 * .NET exception, and any declared return value is read from the native function's trailing
 * out-parameter. Byte results arrive as a SAFEARRAY of bytes, and workbook objects such as cells
 * are passed as IDispatch pointers.
 */
namespace Galvator.DT.Simulation
{
    using Galvator.DT.Native;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    /// <summary>
    /// LinkDemand checks only that the immediate caller holds unmanaged-code permission, once when
    /// the call is linked, rather than walking the full stack on every call; runtimes without code
    /// access security ignore it.
    /// </summary>
    [SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode=true)]
    internal static class DTOOLS64_Funcs
    {
        /// <summary>
        /// Matches the literal in every DllImport below. Those attributes repeat the string instead
        /// of referencing this constant, so changing the library name means editing each attribute.
        /// </summary>
        private const string lib = "DTOOLS8_x64.XLL";
        /// <summary>
        /// With PreserveSig=false the native function returns an HRESULT and writes this int
        /// through an out-pointer; a failure code throws instead of returning a value.
        /// </summary>
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="Get_hVarsNet", PreserveSig=false)]
        internal static extern int Get_hVarsNet();
        /// <summary>
        /// The bool marshals as a 4-byte Win32 BOOL by default, so the native side must take a
        /// 32-bit value.
        /// </summary>
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ReregisterFunctionsNet", PreserveSig=false)]
        internal static extern void ReregisterFunctionsNet(GalvatorApp appId, bool CurrentLicenseAllowsRiskFitFuncs);

        /// <summary>
        /// dataType is passed by reference, so the caller's value goes in and may be replaced,
        /// while dataIndex is only written. hVars carries the handle into the native lookup.
        /// </summary>
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="IdentifyDataSourceNetH", PreserveSig=false)]
        internal static extern bool IdentifyDataSourceNetH(SafeMemoryHandle hVars, ChannelType channel, [MarshalAs(UnmanagedType.LPWStr)] string dataSource, bool dataSourceIsCellReference, ref SampleDataType dataType, out int dataIndex);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="CalcCellRefFuncValuesNetH", PreserveSig=false)]
        internal static extern void CalcCellRefFuncValuesNetH(SafeMemoryHandle hVars, ChannelType channel);

        /// <summary>
        /// The callback object is handed over as an IDispatch pointer, and the returned byte
        /// SAFEARRAY becomes a managed byte[].
        /// </summary>
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="SwapFunctionsInNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal static extern byte[] SwapFunctionsInNet([MarshalAs(UnmanagedType.IDispatch)] object fixFuncDialogFuncCallback, [MarshalAs(UnmanagedType.LPWStr)] string fixFuncDialogFuncName, int promptMode);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="SwapFunctionsOutNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal static extern byte[] SwapFunctionsOutNet(SamplingType samplingType);

        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ReregisterFunctionsBasedOnAtRiskSwappedStateNet", PreserveSig=false)]
        internal static extern void ReregisterFunctionsBasedOnAtRiskSwappedStateNet(bool swappedIn);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="DeleteSwappedHiddenSheetsNet", PreserveSig=false)]
        internal static extern void DeleteSwappedHiddenSheetsNet(bool deleteDataSheets);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="RemoveRiskFunctionsNet", PreserveSig=false)]
        internal static extern void RemoveRiskFunctionsNet(int samplingMode);
        /// <summary>
        /// The strings travel both ways as BSTRs, and the five bool flags are positional, so their
        /// order here must match the native signature exactly.
        /// </summary>
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ResolveFormulaNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)] string formula, bool formulaIsInLocalLanguage, bool resolveOnlyRiskFunctionArgs, bool resolveOnlyRiskDistributionsAndTimeSeries, bool removePropertyFunctions, bool returnResolvedFormulaInLocalLanguage);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ResolveCellValueToDisplayTextNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveCellValueToDisplayTextNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, bool returnResolvedTextInLocalLanguage);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ResolveFunctionArgumentToDisplayTextNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveFunctionArgumentToDisplayTextNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)] string argText, bool argTextIsInLocalLanguage, bool returnResolvedArgTextInLocalLanguage);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ResolveDoubleToDisplayTextNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string ResolveDoubleToDisplayTextNet(double value, bool valueIsDate, bool returnResolvedTextInLocalLanguage);
        /// <summary>
        /// Unlike ResolveFormulaNet, the formula goes in as a null-terminated wide string (LPWStr)
        /// while the result still comes back as a BSTR; FullyDequalifyFormulaNet below uses the
        /// same pairing.
        /// </summary>
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="FullyQualifyFormulaNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string FullyQualifyFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, [MarshalAs(UnmanagedType.LPWStr)] string formula, bool formulaIsLocal);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="FullyDequalifyFormulaNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string FullyDequalifyFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, [MarshalAs(UnmanagedType.LPWStr)] string formula, bool formulaIsLocal);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="RiskOptExtractSavedSimulationToReviewFileNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string RiskOptExtractSavedSimulationToReviewFileNet(int organismId);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="WorkbookClosedNet", PreserveSig=false)]
        internal static extern void WorkbookClosedNet();
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ClearModelDataNet", PreserveSig=false)]
        internal static extern void ClearModelDataNet();
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="GetScanDistributionErrorsNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal static extern byte[] GetScanDistributionErrorsNet();
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="CheckDistributionForErrorsNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal static extern byte[] CheckDistributionForErrorsNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)] string formula, bool formulaIsInLocalLanguage);
        /// <summary>
        /// func is a 16-bit short, so the native parameter must be declared as a 16-bit integer.
        /// </summary>
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="ExcelInternalDataStorageNet", PreserveSig=false)]
        internal static extern void ExcelInternalDataStorageNet([MarshalAs(UnmanagedType.IDispatch)] object workbook, [MarshalAs(UnmanagedType.LPWStr)] string fqFileName, [MarshalAs(UnmanagedType.LPWStr)] string dataName, short func);
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="FindCorrelationsNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal static extern byte[] FindCorrelationsNet();
        [DllImport("DTOOLS8_x64.XLL", CharSet=CharSet.Unicode, EntryPoint="GetSraHiddenSheetNamePrefixNet", PreserveSig=false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string GetSraHiddenSheetNamePrefixNet();
    }
}
