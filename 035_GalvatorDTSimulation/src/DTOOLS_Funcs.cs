/*
 * Gives managed code one callable delegate per native DTOOLS entry point, chosen once for the
 * whole process. The static constructor runs before any field below is first read. It picks the
 * import class, walks every static field of this class by reflection, and fills each field with a
 * delegate over the import method of the same name. Callers then invoke a field such as
 * ResolveFormulaNet like a method. Each delegate type's parameters and return type must match its
 * import method, or binding fails.
 */
namespace Galvator.DT.Simulation
{
    using Galvator.DT.Native;
    using System;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Security;

    /// <summary>
    /// Binds one delegate field per DTOOLS entry point to DTOOLS64_Funcs or DTOOLS32_Funcs by
    /// process bitness, the same way RSKLIB_Funcs binds the RSKLIB imports.
    /// </summary>
    internal static class DTOOLS_Funcs
    {
        /// <summary>
        /// Binding can fail here in three ways: no method has the field's name, so GetMethod
        /// returns null; two overloads share that name, so GetMethod throws
        /// AmbiguousMatchException; or the signature doesn't fit the delegate type. Any of these
        /// surfaces as a TypeInitializationException on first use, and every later use of the class
        /// in the same AppDomain throws it again.
        /// </summary>
        static DTOOLS_Funcs()
        {
            // Each static field needs a method of the same name in both import classes.
            var cls = Environment.Is64BitProcess ? typeof(DTOOLS64_Funcs) : typeof(DTOOLS32_Funcs);
            // NonPublic is needed because the fields here are internal and the import methods need
            // not be public. Static keeps instance members out of both lookups.
            var flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static;
            // Every static field is bound, so any static field added to this class must have a
            // delegate type and a same-named method in both import classes. The lookup uses the
            // field name, not the delegate type name with its leading underscore.
            foreach (var fi in typeof(DTOOLS_Funcs).GetFields(flags))
                fi.SetValue(null, Delegate.CreateDelegate(fi.FieldType, cls.GetMethod(fi.Name, flags)));
        }

        [SuppressUnmanagedCodeSecurity]
        internal delegate int _Get_hVarsNet();
        /// <summary>
        /// Like every field below, this is assigned only by the static constructor and read by
        /// callers as a plain method call.
        /// </summary>
        internal static _Get_hVarsNet Get_hVarsNet;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _ReregisterFunctionsNet(GalvatorApp appId, bool CurrentLicenseAllowsRiskFitFuncs);
        internal static _ReregisterFunctionsNet ReregisterFunctionsNet;

        /// <summary>
        /// dataType is passed by reference in both directions, and dataIndex comes back as an out
        /// value alongside the bool result.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate bool _IdentifyDataSourceNetH(SafeMemoryHandle hVars, ChannelType channel, [MarshalAs(UnmanagedType.LPWStr)] string dataSource, bool dataSourceIsCellReference, ref SampleDataType dataType, out int dataIndex);
        internal static _IdentifyDataSourceNetH IdentifyDataSourceNetH;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _CalcCellRefFuncValuesNetH(SafeMemoryHandle hVars, ChannelType channel);
        internal static _CalcCellRefFuncValuesNetH CalcCellRefFuncValuesNetH;

        /// <summary>
        /// The byte[] results of this and the other SafeArray-returning entry points arrive as
        /// SAFEARRAYs of unsigned bytes (VT_UI1) marshaled to a managed array.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal delegate byte[] _SwapFunctionsInNet([MarshalAs(UnmanagedType.IDispatch)] object fixFuncDialogFuncCallback, [MarshalAs(UnmanagedType.LPWStr)] string fixFuncDialogFuncName, int promptMode);
        /// <summary>
        /// The callback object is marshaled as an IDispatch COM interface, and its name string as a
        /// pointer to a null-terminated UTF-16 string.
        /// </summary>
        internal static _SwapFunctionsInNet SwapFunctionsInNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal delegate byte[] _SwapFunctionsOutNet(SamplingType samplingType);
        internal static _SwapFunctionsOutNet SwapFunctionsOutNet;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _ReregisterFunctionsBasedOnAtRiskSwappedStateNet(bool swappedIn);
        internal static _ReregisterFunctionsBasedOnAtRiskSwappedStateNet ReregisterFunctionsBasedOnAtRiskSwappedStateNet;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _DeleteSwappedHiddenSheetsNet(bool deleteDataSheets);
        internal static _DeleteSwappedHiddenSheetsNet DeleteSwappedHiddenSheetsNet;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _RemoveRiskFunctionsNet(int samplingMode);
        internal static _RemoveRiskFunctionsNet RemoveRiskFunctionsNet;

        /// <summary>
        /// Strings in and out are BSTRs here. Entry points such as IdentifyDataSourceNetH and
        /// FullyQualifyFormulaNet take their input strings as LPWStr instead, so keep each
        /// attribute matching its import method.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _ResolveFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)] string formula, bool formulaIsInLocalLanguage, bool resolveOnlyRiskFunctionArgs, bool resolveOnlyRiskDistributionsAndTimeSeries, bool removePropertyFunctions, bool returnResolvedFormulaInLocalLanguage);
        internal static _ResolveFormulaNet ResolveFormulaNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _ResolveCellValueToDisplayTextNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, bool returnResolvedTextInLocalLanguage);
        internal static _ResolveCellValueToDisplayTextNet ResolveCellValueToDisplayTextNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _ResolveFunctionArgumentToDisplayTextNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)] string argText, bool argTextIsInLocalLanguage, bool returnResolvedArgTextInLocalLanguage);
        internal static _ResolveFunctionArgumentToDisplayTextNet ResolveFunctionArgumentToDisplayTextNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _ResolveDoubleToDisplayTextNet(double value, bool valueIsDate, bool returnResolvedTextInLocalLanguage);
        internal static _ResolveDoubleToDisplayTextNet ResolveDoubleToDisplayTextNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _FullyQualifyFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, [MarshalAs(UnmanagedType.LPWStr)] string formula, bool formulaIsLocal);
        internal static _FullyQualifyFormulaNet FullyQualifyFormulaNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _FullyDequalifyFormulaNet([MarshalAs(UnmanagedType.IDispatch)] object sourceCell, [MarshalAs(UnmanagedType.LPWStr)] string formula, bool formulaIsLocal);
        internal static _FullyDequalifyFormulaNet FullyDequalifyFormulaNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _RiskOptExtractSavedSimulationToReviewFileNet(int organismId);
        internal static _RiskOptExtractSavedSimulationToReviewFileNet RiskOptExtractSavedSimulationToReviewFileNet;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _WorkbookClosedNet();
        internal static _WorkbookClosedNet WorkbookClosedNet;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _ClearModelDataNet();
        internal static _ClearModelDataNet ClearModelDataNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal delegate byte[] _GetScanDistributionErrorsNet();
        internal static _GetScanDistributionErrorsNet GetScanDistributionErrorsNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal delegate byte[] _CheckDistributionForErrorsNet([MarshalAs(UnmanagedType.IDispatch)] object contextCell, [MarshalAs(UnmanagedType.BStr)] string formula, bool formulaIsInLocalLanguage);
        internal static _CheckDistributionForErrorsNet CheckDistributionForErrorsNet;

        [SuppressUnmanagedCodeSecurity]
        internal delegate void _ExcelInternalDataStorageNet([MarshalAs(UnmanagedType.IDispatch)] object workbook, [MarshalAs(UnmanagedType.LPWStr)] string fqFileName, [MarshalAs(UnmanagedType.LPWStr)] string dataName, short func);
        internal static _ExcelInternalDataStorageNet ExcelInternalDataStorageNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal delegate byte[] _FindCorrelationsNet();
        internal static _FindCorrelationsNet FindCorrelationsNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal delegate string _GetSraHiddenSheetNamePrefixNet();
        /// <summary>
        /// Returns a BSTR string and, like the other parameterless entry points, needs no handle or
        /// context object.
        /// </summary>
        internal static _GetSraHiddenSheetNamePrefixNet GetSraHiddenSheetNamePrefixNet;
    }
}
