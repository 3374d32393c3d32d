/*
 * Declares the managed entry points into one native library, covering library and variable-set
 * lifetime, logging, classification tests on double values, simulation-result snapshots,
 * stochastic path generators and status queries. Most imports set PreserveSig to false, so the
 * interop layer treats each native return as an HRESULT, throws an exception on a failing one, and
 * hands back the declared return type from the trailing out parameter. The double-classification
 * tests omit that setting and return the native result directly. Arrays cross the boundary as COM
 * SAFEARRAYs of doubles or bytes, and strings as UTF-16. Native objects are created and freed
 * through raw IntPtr values, while their query calls take SafeMemoryHandle.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DT.Native
{
    /// <summary>
    /// Under code access security, the LinkDemand makes any code that binds to this class need
    /// permission to call unmanaged code. The check falls on the immediate caller when it is
    /// compiled, not through a full stack walk.
    /// </summary>
    [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
    internal static class RSKLIB32_Funcs
    {
        /// <summary>
        /// Every import below names this constant, so one edit retargets them all. The DLL is
        /// resolved on the first call to any import, and a load failure surfaces as an exception at
        /// that call, not at startup.
        /// </summary>
        const String lib = "RSKLIB8_x86.DLL";

        /// <summary>
        /// The Int32 seen by the caller is the native [out, retval] value. A failing HRESULT raises
        /// an exception instead of returning a code.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		internal extern static Int32 RsklibInitLibrary2Net();

		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		internal extern static Int32 RsklibFreeLibrary2Net();

        /// <summary>
        /// The IntPtr returned here is the same type that FreeVarsNetH and GetVarsNetH accept.
        /// Because it is a plain IntPtr rather than a SafeMemoryHandle, nothing releases it
        /// automatically.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		internal extern static IntPtr InitVarsNetH(Int32 hVars);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static void FreeVarsNetH(IntPtr pVars);

        /// <summary>
        /// Takes the raw IntPtr form and yields an Int32, the same type that InitVarsNetH accepts.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Int32 GetVarsNetH(IntPtr pVars);

        /// <summary>
        /// The Boolean carries no MarshalAs attribute, so it is sent as a four-byte Win32 BOOL. The
        /// line is sent as a UTF-16 pointer because of CharSet.Unicode.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		internal extern static void WriteLogLineNet(Boolean onlyIfDetailed, String line);

		/// <summary>
		/// The explicit LPWStr matches what CharSet.Unicode would already give. A null fileName is
		/// passed as a null pointer.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		internal extern static void LoadReviewFileNetH(SafeMemoryHandle hVars, [MarshalAs(UnmanagedType.LPWStr)] String fileName);

		// ---------------------------------------------------------------------
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsError (Double value);
		
		/// <summary>
		/// Every RSK4 test returns the raw native Int16 rather than a Boolean, so callers interpret
		/// the short themselves. PreserveSig is left at its default, so no HRESULT check or
		/// exception translation happens on these calls.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsFiltered (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsDiv0 (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsOverflow (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsUnderflow (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsMissingArg (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsInvalidP (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK4_DoubleIsNaN (Double value);
		
		/// <summary>
		/// U1 reads only one byte of the native return. The default Boolean marshaling reads four
		/// bytes, and a one-byte native bool could then have stray upper bytes counted as true. The
		/// same attribute guards the other three RSK8 tests.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode)]
		[return: MarshalAs (UnmanagedType.U1)]
		internal extern static Boolean RSK8_DoubleIsUndefined (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		[return: MarshalAs (UnmanagedType.U1)]
		internal extern static Boolean RSK8_DoubleIsBooleanFalse (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		[return: MarshalAs (UnmanagedType.U1)]
		internal extern static Boolean RSK8_DoubleIsBooleanTrue (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		[return: MarshalAs (UnmanagedType.U1)]
		internal extern static Boolean RSK8_DoubleIsExcelNil (Double value);
		
		/// <summary>
		/// The RSK5 tests, one per spreadsheet error kind, also return a raw Int16 with no HRESULT
		/// handling. The Double is passed by value, so the native side cannot change the caller's
		/// number.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErr (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrNull (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrDiv0 (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrValue (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrRef (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrName (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrNum (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrNA (Double value);
		
		/// <summary>
		/// The name is used exactly as the native export spells it. DllImport binds by this method
		/// name, so renaming it breaks the lookup unless an EntryPoint is added.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrGetting_Data (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrSpill (Double value);
		
		/// <summary>
		/// Has the same shape as the specific error tests.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrUnknown (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrField (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrCalc (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrConnect (Double value);
		
		[DllImport(lib, CharSet = CharSet.Unicode)]
		internal extern static Int16 RSK5_DoubleIsExcelErrBlocked (Double value);

        // ---------------------------------------------------------------------

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static IntPtr RSK8_SimResultsSnapshotCreateFromArrayNetH(SafeMemoryHandle hVars, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Double[] data, Int16 discreteFlag, Boolean isFormattedAsDate);

        /// <summary>
        /// The snapshot create call above returns an IntPtr, and this delete call takes one back,
        /// while the query calls take a SafeMemoryHandle. The create call passes its data as ref
        /// Double[], so the native side may replace the SAFEARRAY and the caller's array variable
        /// can point elsewhere afterwards.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static void RSK8_SimResultsSnapshotDeleteNetH(IntPtr handle);

        /// <summary>
        /// NativeStatistics is filled by the native side through an out pointer. Its field order
        /// and sizes therefore have to match the structure the library writes, or values land in
        /// the wrong fields.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static void RSK8_SimResultsSnapshotStatisticsNetH(SafeMemoryHandle handle, out NativeStatistics stats);

        /// <summary>
        /// Returns an Int32 rather than a Boolean, as the formatted-as-date query below also does.
        /// Callers convert the value themselves.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Int32 RSK8_SimResultsSnapshotIsDiscreteNetH(SafeMemoryHandle handle);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Int32 RSK8_SimResultsSnapshotIsFormattedAsDateNetH(SafeMemoryHandle handle);

        /// <summary>
        /// The Double comes back through the [out, retval] slot, so a native failure raises an
        /// exception instead of producing a sentinel value.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Double RSK8_SimResultsSnapshotModeNetH(SafeMemoryHandle handle);

        /// <summary>
        /// xToP_or_pToX is an Int16 selector that chooses the direction of the lookup for
        /// inputValue. Its accepted values are not declared here.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Double RSK8_SimResultsSnapshotTargetNetH(SafeMemoryHandle handle, Int16 xToP_or_pToX, Double inputValue);

        /// <summary>
        /// value is passed by value, and the Int32 count comes back through [out, retval].
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Int32 RSK8_SimResultsSnapshotCountOccurrencesNetH(SafeMemoryHandle handle, Double value);

        /// <summary>
        /// includeLow and includeHigh are Int32 flags, not Booleans. The found value is written to
        /// x, and the Int32 return is a separate result from it.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Int32 RSK8_SimResultsSnapshotHighestOccurrenceInRangeNetH(SafeMemoryHandle handle, Double low, Double high, Int32 includeLow, Int32 includeHigh, out Double x);

        /// <summary>
        /// startingIter and numIters select a slice of the raw iterations. The marshaler builds the
        /// managed Double[] from the returned SAFEARRAY.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)]
        internal extern static Double[] RSK8_SimResultsSnapshotRawDataNetH(SafeMemoryHandle handle, Int32 startingIter, Int32 numIters);

        /// <summary>
        /// Takes no range arguments, unlike the raw-data call above.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)]
        internal extern static Double[] RSK8_SimResultsSnapshotDataNetH(SafeMemoryHandle handle);

        /// <summary>
        /// Takes the source as an Int64 rather than a SafeMemoryHandle or IntPtr, and returns a raw
        /// IntPtr like the create call.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static IntPtr RSK8_SimResultsSnapshotCopyNet(Int64 sourceHandle);

        // ---------------------------------------------------------------------

		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateGBMDataNet(
			Double mu, Double sigma, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Every generator shares the same trailing parameters: numPoints, seed, the dataTransforms
		/// byte array, numPathsToGenerate, calculateStats (sent as a four-byte BOOL), and the
		/// xValues and pValues arrays. Each returns its result as a byte SAFEARRAY whose layout
		/// these declarations do not describe.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateBMMRDataNet(
			Double mu, Double sigma, Double alpha, Double r0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// The leading Doubles are positional with no names checked across the boundary. Swapping
		/// two of them, such as lambda and jumpMu, compiles cleanly but feeds the wrong values to
		/// the native side.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateGBMJDDataNet(
			Double mu, Double sigma, Double lambda, Double jumpMu, Double jumpSigma, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Here r0 comes after the jump parameters, whereas the plain mean-reverting generator
		/// takes r0 right after alpha. Each declaration must follow its own native order.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateBMMRJDDataNet(
			Double mu, Double sigma, Double alpha, Double lambda, Double jumpMu, Double jumpSigma, Double r0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateAR1DataNet(
			Double mu, Double sigma, Double a1, Double r0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Takes two starting values, r0 and rNeg1, where the first-order version takes only r0.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateAR2DataNet(
			Double mu, Double sigma, Double a1, Double a2, Double r0, Double rNeg1, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateMA1DataNet(
			Double mu, Double sigma, Double b1, Double e0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Mirrors the second-order autoregressive shape but with e0 and eNeg1 in place of r0 and
		/// rNeg1.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateMA2DataNet(
			Double mu, Double sigma, Double b1, Double b2, Double e0, Double eNeg1, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateARMA11DataNet(
			Double mu, Double sigma, Double a1, Double b1, Double r0, Double e0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Takes omega in place of sigma.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateARCH1DataNet(
			Double mu, Double omega, Double a, Double r0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Adds b and sigma0 to the shape above, giving six leading Doubles before numPoints.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateGARCH11DataNet(
			Double mu, Double omega, Double a, Double b, Double r0, Double sigma0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Eight leading Doubles precede numPoints, with delta and gamma placed between omega and
		/// a.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateAPARCH11DataNet(
			Double mu, Double omega, Double delta, Double gamma, Double a, Double b, Double r0, Double sigma0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		/// <summary>
		/// Has the same count and layout as the generator above, with theta in the place of delta.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] RSK8_GenerateEGARCH11DataNet(
			Double mu, Double omega, Double theta, Double gamma, Double a, Double b, Double r0, Double sigma0, Int32 numPoints, Int32 seed, [MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)] Byte[] dataTransforms, 
			Int32 numPathsToGenerate, Boolean calculateStats, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] xValues, 
			[MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] Double[] pValues);

		// ---------------------------------------------------------------------

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] GetParallelStatusNetH(SafeMemoryHandle hVars);

		/// <summary>
		/// Like the parallel-status call above, it takes the variable-set handle and returns bytes
		/// the marshaler turns into a managed Byte[].
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs (UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
		internal extern static Byte[] GetUserDisplayProgressDataNetH(SafeMemoryHandle hVars);

        /// <summary>
        /// Needs no handle or arguments, and the Int32 arrives through [out, retval].
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal extern static Int32 RSK8_GetOptQuestUsageCountNet();
	}
}
