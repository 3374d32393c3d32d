/*
 * Declares the P/Invoke entry points into one native library as internal static methods for use
 * inside this assembly. Most imports set PreserveSig = false. For those, the native function
 * returns an HRESULT, a failing HRESULT is raised as a managed exception, and the declared return
 * value comes from a trailing out-parameter. The double classification checks keep the native
 * return value as is. Data crosses the boundary as UTF-16 strings, COM SAFEARRAYs of doubles or
 * bytes, scalars, raw IntPtr handles and SafeMemoryHandle arguments. Apart from the library name
 * constant, the class holds no state, and each method calls straight into native code.
 */
using System;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security.Permissions;

namespace Galvator.DT.Native
{
    /// <summary>
    /// The LinkDemand makes the runtime check, when a caller is linked to a member of this class,
    /// that the immediate caller holds permission to call unmanaged code under code access
    /// security. Because the class is internal, only this assembly can reach these declarations.
    /// </summary>
    [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
    internal static class RSKLIB64_Funcs
    {
        /// <summary>
        /// Every DllImport in the class names this constant, so all entry points must exist in this
        /// one file. An entry point that the DLL does not export fails with
        /// EntryPointNotFoundException only when that method is first called, not when the class
        /// loads.
        /// </summary>
        private const string lib = "RSKLIB8_x64.DLL";

        /// <summary>
        /// Because PreserveSig is false, the int seen by callers is the native function's trailing
        /// out-value, not its HRESULT. A failure code throws before any value is returned.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RsklibInitLibrary2Net();

        /// <summary>
        /// Follows the same HRESULT pattern as RsklibInitLibrary2Net: the int comes from the
        /// out-slot, and a failing code surfaces as an exception.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RsklibFreeLibrary2Net();

        /// <summary>
        /// Takes a plain int and returns an unwrapped IntPtr. FreeVarsNetH and GetVarsNetH accept
        /// the same IntPtr type, while the other handle-taking calls here are declared with
        /// SafeMemoryHandle.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern IntPtr InitVarsNetH(int hVars);

        /// <summary>
        /// A void import with PreserveSig = false has no result other than its HRESULT. Success
        /// returns nothing, and failure throws.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void FreeVarsNetH(IntPtr pVars);

        /// <summary>
        /// Reads an int for the raw pointer through the HRESULT out-slot. A bad pointer is not
        /// checked on the managed side before the call.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int GetVarsNetH(IntPtr pVars);

        /// <summary>
        /// The bool parameter marshals by default as a four-byte Win32 BOOL. Because of
        /// CharSet.Unicode, the string is passed as a null-terminated UTF-16 pointer.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void WriteLogLineNet(
            bool onlyIfDetailed,
            string line);

        /// <summary>
        /// The explicit LPWStr gives the same UTF-16 marshaling that CharSet.Unicode already
        /// implies. The vars argument is declared as SafeMemoryHandle, not as the IntPtr that
        /// InitVarsNetH returns.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void LoadReviewFileNetH(
            SafeMemoryHandle hVars, 
            [MarshalAs(UnmanagedType.LPWStr)] string fileName);

        /// <summary>
        /// The RSK4 checks keep the default PreserveSig = true. The native 16-bit return comes back
        /// directly, and no HRESULT is examined. Each takes one double by value, and nothing here
        /// turns the short into a boolean.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsError(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsFiltered(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsDiv0(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsOverflow(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsUnderflow(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsMissingArg(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsInvalidP(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK4_DoubleIsNaN(double value);

        /// <summary>
        /// The RSK8 checks declare bool but force the return to be read as a single byte (U1).
        /// Without this, the default marshaling would read a four-byte BOOL where the declaration
        /// expects one byte.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode)]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern bool RSK8_DoubleIsUndefined(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern bool RSK8_DoubleIsBooleanFalse(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern bool RSK8_DoubleIsBooleanTrue(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern bool RSK8_DoubleIsExcelNil(double value);

        /// <summary>
        /// The RSK5 Excel error checks follow the RSK4 pattern: one double in and the raw native
        /// short out, with no HRESULT handling. Callers decide how to read the short.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErr(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrNull(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrDiv0(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrValue(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrRef(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrName(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrNum(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrNA(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrGetting_Data(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrSpill(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrUnknown(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrField(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrCalc(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrConnect(double value);
        [DllImport(lib, CharSet = CharSet.Unicode)]
        internal static extern short RSK5_DoubleIsExcelErrBlocked(double value);

        /// <summary>
        /// The data array is passed by ref as a SAFEARRAY of VT_R8. The marshaler copies it in,
        /// copies it back after the call, and the caller's variable may then refer to a different
        /// array. discreteFlag goes as a 16-bit short, and isFormattedAsDate as a four-byte BOOL.
        /// The new snapshot comes back as a raw IntPtr, which is the type the delete call accepts.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern IntPtr RSK8_SimResultsSnapshotCreateFromArrayNetH(
            SafeMemoryHandle hVars, 
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref double[] data,
            short discreteFlag,
            bool isFormattedAsDate);

        /// <summary>
        /// Takes the snapshot as a raw IntPtr, unlike the query calls below, which take
        /// SafeMemoryHandle.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RSK8_SimResultsSnapshotDeleteNetH(
            IntPtr handle);

        /// <summary>
        /// The callee fills the NativeStatistics out-struct. Its managed field order and sizes must
        /// match the native layout exactly, or values are read into the wrong fields.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RSK8_SimResultsSnapshotStatisticsNetH(
            SafeMemoryHandle handle,
            out NativeStatistics stats);

        /// <summary>
        /// Returns an int flag from the HRESULT out-slot. The code here does not map it to a bool.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RSK8_SimResultsSnapshotIsDiscreteNetH(
            SafeMemoryHandle handle);

        /// <summary>
        /// Uses the same int-flag pattern as the discrete check, read through the HRESULT out-slot.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RSK8_SimResultsSnapshotIsFormattedAsDateNetH(
            SafeMemoryHandle handle);

        /// <summary>
        /// Returns the mode as a double through the HRESULT out-slot.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern double RSK8_SimResultsSnapshotModeNetH(
            SafeMemoryHandle handle);

        /// <summary>
        /// The short selector is passed through unchanged, and the native side decides how
        /// inputValue is read. The double result comes from the out-slot.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern double RSK8_SimResultsSnapshotTargetNetH(
            SafeMemoryHandle handle,
            short xToP_or_pToX,
            double inputValue);

        /// <summary>
        /// Returns an int count for the given double. The value is passed by value, with no
        /// rounding or tolerance applied on the managed side.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RSK8_SimResultsSnapshotCountOccurrencesNetH(
            SafeMemoryHandle handle,
            double value);

        /// <summary>
        /// includeLow and includeHigh are plain ints, not bools, so they marshal as four-byte
        /// integers exactly as given. The callee writes x through the out-parameter, and the
        /// declared int comes back as the retval.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RSK8_SimResultsSnapshotHighestOccurrenceInRangeNetH(
            SafeMemoryHandle handle,
            double low,
            double high,
            int includeLow,
            int includeHigh,
            out double x);

        /// <summary>
        /// Requests numIters values starting at startingIter. The returned SAFEARRAY is converted
        /// into a new managed double[] after the call.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
        internal static extern double[] RSK8_SimResultsSnapshotRawDataNetH(
            SafeMemoryHandle handle, 
            int startingIter,
            int numIters);

        /// <summary>
        /// Returns the snapshot's data as a new managed double[] built from the VT_R8 SAFEARRAY,
        /// with no range arguments.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
        internal static extern double[] RSK8_SimResultsSnapshotDataNetH(
            SafeMemoryHandle handle);

        /// <summary>
        /// Unlike the other snapshot calls, the source is a 64-bit long rather than a
        /// SafeMemoryHandle or IntPtr, so a handle must be converted before it is passed. The copy
        /// comes back as a raw IntPtr.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern IntPtr RSK8_SimResultsSnapshotCopyNet(long sourceHandle);

        /// <summary>
        /// Every generator below shares a trailing block: numPoints, seed, dataTransforms,
        /// numPathsToGenerate, calculateStats, xValues and pValues. The byte and double arrays are
        /// passed by value as SAFEARRAYs, so the call reads them and copies nothing back.
        /// calculateStats marshals as a four-byte BOOL. The result is a new byte[] built from a
        /// VT_UI1 SAFEARRAY, and its contents are not decoded here.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateGBMDataNet(
            double mu,
            double sigma,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Inserts alpha and r0 after mu and sigma. Arguments are matched to the native function
        /// only by position, so their order must follow the native signature.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateBMMRDataNet(
            double mu,
            double sigma,
            double alpha,
            double r0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Adds lambda, jumpMu and jumpSigma between sigma and numPoints, with no starting value
        /// before the shared block.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateGBMJDDataNet(
            double mu,
            double sigma,
            double lambda,
            double jumpMu,
            double jumpSigma,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Here r0 follows the three jump parameters, whereas in the BMMR import it follows alpha
        /// directly. Since every one of these is a double, the compiler cannot catch a swapped
        /// order.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateBMMRJDDataNet(
            double mu,
            double sigma,
            double alpha,
            double lambda,
            double jumpMu,
            double jumpSigma,
            double r0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Has the same shape as the BMMR import, with a1 in alpha's position, followed by r0 and
        /// then the shared block.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateAR1DataNet(
            double mu,
            double sigma,
            double a1,
            double r0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Takes two starting values, r0 and then rNeg1, after the coefficients a1 and a2.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateAR2DataNet(
            double mu,
            double sigma,
            double a1,
            double a2,
            double r0,
            double rNeg1,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Takes the coefficient b1 and one starting value e0 after mu and sigma.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateMA1DataNet(
            double mu,
            double sigma,
            double b1,
            double e0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Mirrors the AR2 layout: b1 and b2, then the starting values e0 and eNeg1, in that order.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateMA2DataNet(
            double mu,
            double sigma,
            double b1,
            double b2,
            double e0,
            double eNeg1,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Orders the arguments as coefficient a1, coefficient b1, then starting values r0 and e0.
        /// It does not pair each coefficient with its own starting value.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateARMA11DataNet(
            double mu,
            double sigma,
            double a1,
            double b1,
            double r0,
            double e0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Uses omega in place of sigma as the second argument, followed by a and r0.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateARCH1DataNet(
            double mu,
            double omega,
            double a,
            double r0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Extends the ARCH1 layout with b and a second starting value, sigma0, after r0.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateGARCH11DataNet(
            double mu,
            double omega,
            double a,
            double b,
            double r0,
            double sigma0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Inserts delta and gamma between omega and a, so ten doubles precede numPoints.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateAPARCH11DataNet(
            double mu,
            double omega,
            double delta,
            double gamma,
            double a,
            double b,
            double r0,
            double sigma0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Has the same argument count as APARCH11, but theta takes delta's position. A call
        /// written for one will still compile against the other.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RSK8_GenerateEGARCH11DataNet(
            double mu,
            double omega,
            double theta,
            double gamma,
            double a,
            double b,
            double r0,
            double sigma0,
            int numPoints,
            int seed,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms,
            int numPathsToGenerate,
            bool calculateStats,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);

        /// <summary>
        /// Returns a byte[] copied from a VT_UI1 SAFEARRAY for the given vars handle. Its layout is
        /// not read in this class.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] GetParallelStatusNetH(
            SafeMemoryHandle hVars);

        /// <summary>
        /// Returns a byte[] from a VT_UI1 SAFEARRAY for the vars handle, following the same pattern
        /// as GetParallelStatusNetH.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] GetUserDisplayProgressDataNetH(
            SafeMemoryHandle hVars);

        /// <summary>
        /// Takes no arguments and returns an int through the HRESULT out-slot. A failing code
        /// throws instead of returning.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RSK8_GetOptQuestUsageCountNet();
    }
}
