/*
 * Declares the 32-bit native entry points for parsing a formula into a native object, freeing it,
 * rendering it as text, reading serialized token and argument positions, naming property functions
 * by index, and stripping property functions from formula text. RSKLIB_Funcs binds same-named
 * delegates to these methods in a 32-bit process, so names and signatures here must stay in step
 * with its fields. With PreserveSig false, each native function returns an HRESULT that is thrown
 * as an exception on failure, and the managed return value is the native out-value. BSTR results
 * are copied into strings and freed by the marshaler, and SAFEARRAY results arrive as byte arrays.
 */
using System;
using System.Security;
using System.Security.Permissions;
using System.Runtime.InteropServices;

namespace Galvator.DT.Native
{
    /// <summary>
    /// Link demand: code that links to these methods must hold unmanaged-code permission under code
    /// access security. The delegates in RSKLIB_Funcs are marked SuppressUnmanagedCodeSecurity for
    /// calls made through them.
    /// </summary>
    [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
    internal static class RSKLIB32_Funcs // 8 versions
    {
        /// <summary>
        /// Every import resolves against this single x86 DLL name, so this class only works in a
        /// 32-bit process. RSKLIB_Funcs picks it only when Environment.Is64BitProcess is false.
        /// </summary>
        const string lib = "RSKLIB8_x86.DLL";

        // comstarts: iRSKLIBAPI RSK8_ParseExcelFormulaNetH
        [DllImport(lib, CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "RSK8_ParseExcelFormulaNetH", PreserveSig = false)]
        internal static extern IntPtr RSK8_ParseExcelFormulaNetH(SafeMemoryHandle hVars, bool formulaIsLocal, [MarshalAs(UnmanagedType.LPWStr)] String formulaString);
        // comstops: RSK8_ParseExcelFormulaNetH 

        // comstarts: iRSKLIBAPI RSK8_FreeParsedExcelFormulaNet
        [DllImport(lib, CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "RSK8_FreeParsedExcelFormulaNet", PreserveSig = false)]
        internal static extern void RSK8_FreeParsedExcelFormulaNet(IntPtr parsedFormula);
        // comstops: RSK8_FreeParsedExcelFormulaNet 

        // comstarts: BSTR RSK8_GetParsedExcelFormulaAsStringNet
        [DllImport(lib, CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetParsedExcelFormulaAsStringNet", PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern String RSK8_GetParsedExcelFormulaAsStringNet(SafeMemoryHandle parsedFormula);
        // comstops: RSK8_GetParsedExcelFormulaAsStringNet 

        // comstarts: iByteArray RSK8_GetParsedExcelFormulaTokenPositionsArrayNet
        [DllImport(lib, CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetParsedExcelFormulaTokenPositionsArrayNet", PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GetParsedExcelFormulaTokenPositionsArrayNet(SafeMemoryHandle parsedFormula, int tokenTypesMask, bool getReferenceSubtokens);
        // comstops: RSK8_GetParsedExcelFormulaTokenPositionsArrayNet

        // comstarts: iByteArray RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet
        [DllImport(lib, CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet", PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet(SafeMemoryHandle parsedFormula, int functionStartPos, int argTypesMask);
        // comstops: RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet

        // comstarts: BSTR RSK8_GetRiskPropertyFunctionNameFromIndexNet
        [DllImport(lib, CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetRiskPropertyFunctionNameFromIndexNet", PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern String RSK8_GetRiskPropertyFunctionNameFromIndexNet(int propertyFunctionIndex);
        // comstops: RSK8_GetRiskPropertyFunctionNameFromIndexNet

        // comstarts: BSTR RemoveNonPdfAffectingPropertyFunctionsNetH
        [DllImport(lib, CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "RemoveNonPdfAffectingPropertyFunctionsNetH", PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern String RemoveNonPdfAffectingPropertyFunctionsNetH(SafeMemoryHandle parsedFormula, [MarshalAs(UnmanagedType.LPWStr)] String cellAddr, [MarshalAs(UnmanagedType.LPWStr)] String formula, bool formulaIsLocal, [MarshalAs(UnmanagedType.BStr)] out String removedPropertyFuncs);
        // comstops: RemoveNonPdfAffectingPropertyFunctionsNetH
    }
}
