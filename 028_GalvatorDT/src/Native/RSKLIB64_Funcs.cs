using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;

namespace Galvator.DT.Native
{
    /// <summary>
    /// Every P/Invoke in this class calls unmanaged code, so a LinkDemand for UnmanagedCode is
    /// checked against the immediate caller when the method is JIT-linked rather than by a stack
    /// walk on each call. This only matters under partial trust on .NET Framework; in full trust
    /// the demand always succeeds. The class is internal and static, so the demand is placed once
    /// here instead of on each extern.
    /// </summary>
    [SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
    internal static class RSKLIB64_Funcs
    {
        //create the dll reference
        const string lib = "RSKLIB8_x64.DLL";

        // Refers to manual pg.23:
        /**
         *  DLL Symbol Name
         *  Purpose
         *  RSK7_ParseExcelFormulaNetH
         *  Parses an Excel (or RISKOptimizer) formula into a parse tree. Returns a long ptr to the parse tree. If an error occurs,
         *  returns the appropriate error code (<= -2, i.e. < 0, and != -1). Does NOT return errors through the
         *  Err.H class. NOTE - the long ptr returned is not a pointer to the raw parse tree, but to a managed smart pointer
         *  object, and MUST be freed through RSK_FreeParsedExcelFormulaNetH. 
         *  
         *  Signature
         * RSK7ParsedExcelFormula RSK7_ParseExcelFormulaNetH(hVars As RSK7NetVars, bool formulaIsLocal, string formulaString)
         *  RSK7ParsedExcelFormula: pointer to an internal smart pointer in mem; not thread-safe; needs to be freed afterwards
         */

        [DllImport(lib, PreserveSig = false,
            CharSet = CharSet.Unicode, EntryPoint = "RSK8_ParseExcelFormulaNetH")]
        internal static extern IntPtr RSK8_ParseExcelFormulaNetH(
            [In] SafeMemoryHandle hVars,
            bool formulaIsLocal,
            [MarshalAs(UnmanagedType.LPWStr)] string formulaString);

        //calls the function to Parse an Excel (or RISKOptimizer) formula into a parse tree. 
        //Pass the symbol name as the EntryPoint in the DLLImportAttribute decoration.

        // Refers to manual pg.23:
        /**
         * Frees a parsed excel formula. Does not check whether parsedFormula points to a valid parsed tree.
         * 
         * 
         * Parsed Excel Formula pointer, as created successfully in RSKL_ParseExcelFormulaNetH.
        *   
         * RSK7_FreeParsedExcelFormulaNet(parsedFormula As RSK7ParsedExcelFormula)
         */
        [DllImport(lib, PreserveSig = false,
            CharSet = CharSet.Unicode, EntryPoint = "RSK8_FreeParsedExcelFormulaNet")]
        internal static extern void RSK8_FreeParsedExcelFormulaNet(
            [In] IntPtr parsedFormula);

        //frees a parsed excel formula

        // Refers to manual pg.23:
        /**
         * Returns an Excel formula contained in a parse tree. If the parse tree is not valid, the function
         * returns the string ' ERROR - BAD PARSE TREE '. Freeing the Excel formula string is NOT necessary.
         *  
         * Function: RSK7_GetParsedExcelFormulaAsStringNet(parsedFormula As RSK7ParsedExcelFormula) As String
         */
        [DllImport(lib, PreserveSig = false,
            CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetParsedExcelFormulaAsStringNet")]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string RSK8_GetParsedExcelFormulaAsStringNet(
            [In] SafeMemoryHandle parsedFormula);
        //returns an excel formula contained in a parse tree in a BStr

        // Refers to manual pg.24:
        /**
         * Individual Excel Formula token positions within the parsedFormula, with a
         * sub-token type selector. Returns a SafeArray of bytes that is a serialization of the returned array, in the form:
         * 
         * Starting position for the class for which we want to get information on tokens 0000aaaa
         * 
         * 0000: Padding - may be in the future serve as future class selector / key / id 
         * 
         * 0000: Padding - may be in the future serve as a control sum
         * 
         * aaaa: Amount of tokens returned (32 bit INT)
         * 
         * Subsequent positions:
         * 
         * bbbboooolltypetypetypetypepsposps
         * 
         * bbbb: Padding MUST be 0x0000
         * 
         * oooo: Offset to the beginning of the entire serialization set, used to fast-jump a serialization end and status you might want to set [and to be fail-safe if there is a mistake in the SafeArray-based serialization itself - if ooooaaaa is not = to the length of the serializetion set, skip serializetion processing]
         * 
         * ll: Level of reference for this token (usual / regular token =0x 00, token is a constituent of a reference token is = 0x01+; py constituent of a constituent of a 0x02+ -> this is used to compute borders for ref tokens and function calls Effectively- if ll=0 for a token class different from 0x0006 - it does not mean that we have a function call... We grab any parentheses of a self-contained non-reference token, and need to take them out of th final border)
            
         * type (16 bits): token type. Same token types as returned by ParseTree - but a 16-bit instead of a 32-bit value
         * 
         * psposps: 48bit start position of the token in the parsedFormula string
         *
         * Parameters:
         * 
         * parse tree pointer
         * 
         * token type mask (array will only contain the corresponding token types).
         * 
         * if true, will return cells/areas/refs and all their subtokens (with their current ll levels of constituency) if false, will NOT descend into the reference tokens - will safely skip them, and only return reference tokens
         * 
         * Signature: 
         * RSK7GetParsedExcelFormulaTokenPositionsArrayNet(parsedFormula As RSK7ParsedExcelFormula, tokenTypesMask As Integer, getReferenceSubtokens AS Boolean) AS byte()
         */
        [DllImport(lib, PreserveSig = false,
            CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetParsedExcelFormulaTokenPositionsArrayNet")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GetParsedExcelFormulaTokenPositionsArrayNet(
            [In] SafeMemoryHandle parsedFormula,
            int tokenTypesMask,
            bool getReferenceSubtokens);

        //gets the Excel formula token positions within the parsedFormula, 
        //with a sub-token type selector, in the form of a byte array serialization of the SafeArray

        // Refers to manual pg.26:
        /**
         * Individual Excel Formula function argument positions within the functionStartPos-pointed function, with an
         * argument type selector.
         * 
         * @param parsedFormula Parse tree pointer
         * @param functionStartPos Starting position for the function for which we want to get argument positions
         * @param argTypesMask Argument type mask (array will only contain the corresponding
         *        argument types). May be just = '-1', it means ignore the argTypesMask, returns everything in one go.
         *        Use one of the RSK_GetParsedExcelFormulaTokenPositions_MASK_xxx mask values for selecting a specific subset of
         *        tokens.
         * @retval Returns a SafeArray of unsigned chars in the form:
         * 
         * Array of 32-bit unsigned integers containing the total metadata & arguments array length
         * Depending on requested argument type:
         * Array of 88-bit structs of argument metadata, where:
         * 32-bit - arg type
         * 24-bit - position
         * 32-bit - length
         * or a single 32-bit value for this argument, including both all arg type and position 
         * (this also allows to return RSKErr codes back to user in-band). 
         */
        [DllImport(lib, PreserveSig = false,
            CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GetParsedExcelFormulaFunctionArgumentPositionsArrayNet(
            [In] SafeMemoryHandle parsedFormula,
            int functionStartPos,
            int argTypesMask);

        /**
         * Obtains name for risk / return / shift property function
         * 
         * @param propertyFunctionIndex 0 - name property function, 1 - unit control property function
         * @retval String with the function name
         * 
         * RSK7_GetRiskPropertyFunctionNameFromIndexNet(propertyFunctionIndex As Integer) As String
         */
        [DllImport(lib, PreserveSig = false,
            CharSet = CharSet.Unicode, EntryPoint = "RSK8_GetRiskPropertyFunctionNameFromIndexNet")]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string RSK8_GetRiskPropertyFunctionNameFromIndexNet(int propertyFunctionIndex);

        // Refers to manual pg.30:
        /**
         * Removes the non-PDF-affecting property functions from a parsedFormula. The calling function must then re-parse the Excel formula
         *
         * @param parsedFormula Parse tree pointer, as created by RSK_ParseExcelFormulaNetH
         * @param cellAddr String containing the full cell address (pass Nothing to not use the cell addresses in shrinking)
         * @param formula String containing the formula (required if cellAddr != Nothing)
         *
         *  RSK7_RemoveNonPdfAffectingPropertyFunctionsNetH(parsedFormula As RSK7ParsedExcelFormula, cellAddr As String, formula As String, formulaIsLocal Boolean, ByRef removedPropertyFuncs As Object) As String 
         */
        [DllImport(lib, PreserveSig = false,
            CharSet = CharSet.Unicode, EntryPoint = "RemoveNonPdfAffectingPropertyFunctionsNetH")]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string RemoveNonPdfAffectingPropertyFunctionsNetH(
            [In] SafeMemoryHandle parsedFormula,
            [MarshalAs(UnmanagedType.LPWStr)] string cellAddr,
            [MarshalAs(UnmanagedType.LPWStr)] string formula,
            bool formulaIsLocal,
            [MarshalAs(UnmanagedType.BStr)]out string removedPropertyFuncs);
    }
}
