/*
 * Routes each native formula-library call to the 32-bit or 64-bit import class at run time, so the
 * rest of the code calls RSKLIB_Funcs without knowing the process bitness. The static constructor
 * fills every static delegate field by reflection before any field is read. Each field's delegate
 * type must match a static method of the same name in both import classes.
 */
using System;
using System.Security;
using System.Runtime.InteropServices;
using System.Reflection;

namespace Galvator.DT.Native
{
    internal static class RSKLIB_Funcs // 8 versions
    {
        static RSKLIB_Funcs()
        {
            // Decided once per process. Bitness cannot change afterwards, so the chosen bindings
            // stay valid for the life of the process.
            Type cls = Environment.Is64BitProcess ? typeof(RSKLIB64_Funcs) : typeof(RSKLIB32_Funcs);
            // Every static field, whatever its visibility, is treated as a delegate to bind. A
            // static field of any other kind, or one with no like-named import, makes GetMethod
            // return null or CreateDelegate throw, and the whole class then fails with a
            // TypeInitializationException.
            foreach (FieldInfo fi in typeof(RSKLIB_Funcs).GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic))
            {
                MethodInfo mi = cls.GetMethod(fi.Name, BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                // Binds the static import directly. The field's delegate signature must agree with
                // the import's, or CreateDelegate throws.
                Delegate d = Delegate.CreateDelegate(fi.FieldType, mi);
                fi.SetValue(null, d);
            }
        }

        // locally defs
        [SuppressUnmanagedCodeSecurity]
        internal delegate IntPtr _RSK8_ParseExcelFormulaNetH(SafeMemoryHandle hVars, bool formulaIsLocal, [MarshalAs(UnmanagedType.LPWStr)] string formulaString);
        internal static _RSK8_ParseExcelFormulaNetH RSK8_ParseExcelFormulaNetH;

        // locally defs
        [SuppressUnmanagedCodeSecurity]
        internal delegate void _RSK8_FreeParsedExcelFormulaNet(IntPtr parsedFormula);
        internal static _RSK8_FreeParsedExcelFormulaNet RSK8_FreeParsedExcelFormulaNet;

        // locally defs
        [SuppressUnmanagedCodeSecurity]
        internal delegate String _RSK8_GetParsedExcelFormulaAsStringNet(SafeMemoryHandle parsedFormula);
        internal static _RSK8_GetParsedExcelFormulaAsStringNet RSK8_GetParsedExcelFormulaAsStringNet;
        
        // locally defs
        [SuppressUnmanagedCodeSecurity]
        internal delegate byte[] _RSK8_GetParsedExcelFormulaTokenPositionsArrayNet(SafeMemoryHandle parsedFormula, int tokenTypesMask, bool getReferenceSubtokens);
        internal static _RSK8_GetParsedExcelFormulaTokenPositionsArrayNet RSK8_GetParsedExcelFormulaTokenPositionsArrayNet;

        // locally defs
        [SuppressUnmanagedCodeSecurity]
        internal delegate byte[] _RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet(SafeMemoryHandle parsedFormula, int functionStartPos, int argTypesMask);
        internal static _RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet;

        // locally defs
        [SuppressUnmanagedCodeSecurity]
        internal delegate String _RSK8_GetRiskPropertyFunctionNameFromIndexNet(int propertyFunctionIndex);
        internal static _RSK8_GetRiskPropertyFunctionNameFromIndexNet RSK8_GetRiskPropertyFunctionNameFromIndexNet;

        // locally defs
        [SuppressUnmanagedCodeSecurity]
        internal delegate String _RemoveNonPdfAffectingPropertyFunctionsNetH(SafeMemoryHandle parsedFormula, [MarshalAs(UnmanagedType.LPWStr)] string cellAddr, [MarshalAs(UnmanagedType.LPWStr)] string formula, bool formulaIsLocal, [MarshalAs(UnmanagedType.BStr)] out String removedPropertyFuncs);
        internal static _RemoveNonPdfAffectingPropertyFunctionsNetH RemoveNonPdfAffectingPropertyFunctionsNetH;
    }
}
