/*
 * Fills every static delegate field of this class with a delegate bound to the same-named static
 * method of either the 64-bit or the 32-bit import class, chosen once by the bitness of the
 * running process. The type initializer does the binding by reflection, so the first access to any
 * field, for instance through Library.Initialize, binds all of them before the call goes through.
 * The fields fall into groups: library start and stop and logging, handles to native variable
 * blocks, tests on special double values, snapshot handles with their statistics and data,
 * time-series path generators, and progress data returned as byte arrays.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security;

namespace Galvator.DT.Native
{
    /// <summary>
    /// Binds one delegate field per native entry point to the 64-bit or 32-bit import class, so
    /// the callers in this assembly use one name whatever the process bitness.
    /// </summary>
    internal static class RSKLIB_Funcs // 8 versions
    {
        /// <summary>
        /// Runs once, before any field is read. If a field has no matching method, GetMethod
        /// returns null and CreateDelegate throws. An exception here surfaces as a
        /// TypeInitializationException, and every later use of the class in that application domain
        /// fails the same way.
        /// </summary>
        static RSKLIB_Funcs()
        {
            // Each static field needs a method of the same name in both import classes.
            Type cls = Environment.Is64BitProcess ? typeof(RSKLIB64_Funcs) : typeof(RSKLIB32_Funcs);
            // Walks all static fields, public and non-public. The nested delegate types are not
            // fields, so only the delegate fields are visited. A static field of any non-delegate
            // type added to this class would also be visited and make the type initializer throw.
            foreach (FieldInfo fi in typeof(RSKLIB_Funcs).GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic))
            {
                // Looks up by field name, not by delegate type name. The leading underscore on
                // each delegate type is only a naming habit, and the lookup never checks it. If
                // the import class has overloads with this name, the lookup throws an
                // ambiguous-match exception.
                MethodInfo mi = cls.GetMethod(fi.Name, BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                // The target is null because both the field and the bound method are static.
                // CreateDelegate throws ArgumentException unless the import method's return and
                // parameter types match the field's delegate type, including ref and out.
                fi.SetValue(null, Delegate.CreateDelegate(fi.FieldType, mi));
            }
        }

        /// <summary>
        /// Returns an int status, which Library.Initialize discards.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate int _RsklibInitLibrary2Net();
        internal static _RsklibInitLibrary2Net RsklibInitLibrary2Net;

        /// <summary>
        /// Also returns an int that Library.Free discards. Library calls this last, after the
        /// library start.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate int _RsklibFreeLibrary2Net();
        internal static _RsklibFreeLibrary2Net RsklibFreeLibrary2Net;

        /// <summary>
        /// The int count is passed unchanged to callers of Library.GetOptQuestUsageCount.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate int _RSK8_GetOptQuestUsageCountNet();
        internal static _RSK8_GetOptQuestUsageCountNet RSK8_GetOptQuestUsageCountNet;

        /// <summary>
        /// Library.WriteLogLine forwards both arguments unchanged. The flag travels to the native
        /// side as given, and this code does not filter anything.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate void _WriteLogLineNet(bool onlyIfDetailed, string line);
        internal static _WriteLogLineNet WriteLogLineNet;

        /// <summary>
        /// Takes an int and returns a raw IntPtr. The snapshot creator below takes a
        /// SafeMemoryHandle rather than an IntPtr for its variables argument.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate IntPtr _InitVarsNetH(int hVars);
        internal static _InitVarsNetH InitVarsNetH;

        /// <summary>
        /// Takes the raw IntPtr form, matching what InitVarsNetH returns.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate void _FreeVarsNetH(IntPtr pVars);
        internal static _FreeVarsNetH FreeVarsNetH;

        [SuppressUnmanagedCodeSecurity]
        internal delegate int _GetVarsNetH(IntPtr pVars);
        internal static _GetVarsNetH GetVarsNetH;

        /// <summary>
        /// The RSK4 and RSK5 tests return a 16-bit short, not a bool. Callers must compare the
        /// result with zero themselves.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsError(double value);
        internal static _RSK4_DoubleIsError RSK4_DoubleIsError;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsFiltered(double value);
        internal static _RSK4_DoubleIsFiltered RSK4_DoubleIsFiltered;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsDiv0(double value);
        internal static _RSK4_DoubleIsDiv0 RSK4_DoubleIsDiv0;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsOverflow(double value);
        internal static _RSK4_DoubleIsOverflow RSK4_DoubleIsOverflow;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsUnderflow(double value);
        internal static _RSK4_DoubleIsUnderflow RSK4_DoubleIsUnderflow;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsMissingArg(double value);
        internal static _RSK4_DoubleIsMissingArg RSK4_DoubleIsMissingArg;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsInvalidP(double value);
        internal static _RSK4_DoubleIsInvalidP RSK4_DoubleIsInvalidP;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK4_DoubleIsNaN(double value);
        internal static _RSK4_DoubleIsNaN RSK4_DoubleIsNaN;

        /// <summary>
        /// The RSK8 value tests declare their return as a one-byte unsigned boolean (U1). They do
        /// not use the default four-byte form.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal delegate bool _RSK8_DoubleIsUndefined(double value);
        internal static _RSK8_DoubleIsUndefined RSK8_DoubleIsUndefined;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal delegate bool _RSK8_DoubleIsBooleanFalse(double value);
        internal static _RSK8_DoubleIsBooleanFalse RSK8_DoubleIsBooleanFalse;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal delegate bool _RSK8_DoubleIsBooleanTrue(double value);
        internal static _RSK8_DoubleIsBooleanTrue RSK8_DoubleIsBooleanTrue;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal delegate bool _RSK8_DoubleIsExcelNil(double value);
        internal static _RSK8_DoubleIsExcelNil RSK8_DoubleIsExcelNil;

        /// <summary>
        /// The next delegate begins a run of RSK5 short-returning tests, one per spreadsheet error
        /// kind plus an unknown case. They share the single double-argument shape.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErr(double value);
        internal static _RSK5_DoubleIsExcelErr RSK5_DoubleIsExcelErr;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrNull(double value);
        internal static _RSK5_DoubleIsExcelErrNull RSK5_DoubleIsExcelErrNull;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrDiv0(double value);
        internal static _RSK5_DoubleIsExcelErrDiv0 RSK5_DoubleIsExcelErrDiv0;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrValue(double value);
        internal static _RSK5_DoubleIsExcelErrValue RSK5_DoubleIsExcelErrValue;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrRef(double value);
        internal static _RSK5_DoubleIsExcelErrRef RSK5_DoubleIsExcelErrRef;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrName(double value);
        internal static _RSK5_DoubleIsExcelErrName RSK5_DoubleIsExcelErrName;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrNum(double value);
        internal static _RSK5_DoubleIsExcelErrNum RSK5_DoubleIsExcelErrNum;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrNA(double value);
        internal static _RSK5_DoubleIsExcelErrNA RSK5_DoubleIsExcelErrNA;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrGetting_Data(double value);
        internal static _RSK5_DoubleIsExcelErrGetting_Data RSK5_DoubleIsExcelErrGetting_Data;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrSpill(double value);
        internal static _RSK5_DoubleIsExcelErrSpill RSK5_DoubleIsExcelErrSpill;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrUnknown(double value);
        internal static _RSK5_DoubleIsExcelErrUnknown RSK5_DoubleIsExcelErrUnknown;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrField(double value);
        internal static _RSK5_DoubleIsExcelErrField RSK5_DoubleIsExcelErrField;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrCalc(double value);
        internal static _RSK5_DoubleIsExcelErrCalc RSK5_DoubleIsExcelErrCalc;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrConnect(double value);
        internal static _RSK5_DoubleIsExcelErrConnect RSK5_DoubleIsExcelErrConnect;

        [SuppressUnmanagedCodeSecurity]
        internal delegate short _RSK5_DoubleIsExcelErrBlocked(double value);
        internal static _RSK5_DoubleIsExcelErrBlocked RSK5_DoubleIsExcelErrBlocked;

        /// <summary>
        /// Sends the values as a SAFEARRAY of VT_R8 by ref, so the native side may replace the
        /// array. Returns a raw IntPtr. The statistics, flag, mode, target, count and data calls
        /// below take a SafeMemoryHandle instead, while the delete call takes the raw IntPtr. The
        /// flag argument is a short, whereas the date argument is a bool.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate IntPtr _RSK8_SimResultsSnapshotCreateFromArrayNetH(SafeMemoryHandle hVars, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref double[] data, short discreteFlag, bool isFormattedAsDate);
        internal static _RSK8_SimResultsSnapshotCreateFromArrayNetH RSK8_SimResultsSnapshotCreateFromArrayNetH;

        /// <summary>
        /// Takes the same raw IntPtr form that the create call returns.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate void _RSK8_SimResultsSnapshotDeleteNetH(IntPtr handle);
        internal static _RSK8_SimResultsSnapshotDeleteNetH RSK8_SimResultsSnapshotDeleteNetH;

        /// <summary>
        /// The NativeStatistics value is filled through the out parameter. The method itself
        /// returns nothing.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate void _RSK8_SimResultsSnapshotStatisticsNetH(SafeMemoryHandle handle, out NativeStatistics stats);
        internal static _RSK8_SimResultsSnapshotStatisticsNetH RSK8_SimResultsSnapshotStatisticsNetH;

        /// <summary>
        /// The discrete and date checks return int rather than short or bool, so callers test them
        /// against zero.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate int _RSK8_SimResultsSnapshotIsDiscreteNetH(SafeMemoryHandle handle);
        internal static _RSK8_SimResultsSnapshotIsDiscreteNetH RSK8_SimResultsSnapshotIsDiscreteNetH;

        [SuppressUnmanagedCodeSecurity]
        internal delegate int _RSK8_SimResultsSnapshotIsFormattedAsDateNetH(SafeMemoryHandle handle);
        internal static _RSK8_SimResultsSnapshotIsFormattedAsDateNetH RSK8_SimResultsSnapshotIsFormattedAsDateNetH;

        [SuppressUnmanagedCodeSecurity]
        internal delegate double _RSK8_SimResultsSnapshotModeNetH(SafeMemoryHandle handle);
        internal static _RSK8_SimResultsSnapshotModeNetH RSK8_SimResultsSnapshotModeNetH;

        /// <summary>
        /// The short selects the direction of the lookup. The double is interpreted according to
        /// that choice, and the double result is returned.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate double _RSK8_SimResultsSnapshotTargetNetH(SafeMemoryHandle handle, short xToP_or_pToX, double inputValue);
        internal static _RSK8_SimResultsSnapshotTargetNetH RSK8_SimResultsSnapshotTargetNetH;

        [SuppressUnmanagedCodeSecurity]
        internal delegate int _RSK8_SimResultsSnapshotCountOccurrencesNetH(SafeMemoryHandle handle, double value);
        internal static _RSK8_SimResultsSnapshotCountOccurrencesNetH RSK8_SimResultsSnapshotCountOccurrencesNetH;

        /// <summary>
        /// The two range-end inclusion flags are ints, not bools. The result comes back both as the
        /// int return and through the out double, so a caller needs both.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate int _RSK8_SimResultsSnapshotHighestOccurrenceInRangeNetH(SafeMemoryHandle handle, double low, double high, int includeLow, int includeHigh, out double x);
        internal static _RSK8_SimResultsSnapshotHighestOccurrenceInRangeNetH RSK8_SimResultsSnapshotHighestOccurrenceInRangeNetH;

        /// <summary>
        /// Returns a slice of the data as a SAFEARRAY of VT_R8, selected by a starting iteration
        /// and a count of iterations. The next delegate returns the data without any range
        /// arguments.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
        internal delegate double[] _RSK8_SimResultsSnapshotRawDataNetH(SafeMemoryHandle handle, int startingIter, int numIters);
        internal static _RSK8_SimResultsSnapshotRawDataNetH RSK8_SimResultsSnapshotRawDataNetH;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
        internal delegate double[] _RSK8_SimResultsSnapshotDataNetH(SafeMemoryHandle handle);
        internal static _RSK8_SimResultsSnapshotDataNetH RSK8_SimResultsSnapshotDataNetH;

        /// <summary>
        /// Takes the source as a long rather than an IntPtr or SafeMemoryHandle, so the argument is
        /// 64 bits wide in both 32-bit and 64-bit processes. It returns a raw IntPtr like the
        /// create call.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        internal delegate IntPtr _RSK8_SimResultsSnapshotCopyNet(long sourceHandle);
        internal static _RSK8_SimResultsSnapshotCopyNet RSK8_SimResultsSnapshotCopyNet;

        /// <summary>
        /// Each generator returns a byte array marshalled from a SAFEARRAY of VT_UI1. All of them
        /// end with the same seven parameters: numPoints, seed, dataTransforms, numPathsToGenerate,
        /// calculateStats, xValues and pValues. Only the leading model parameters differ between
        /// generators. Arguments are matched by position, so the order must equal the import
        /// method's order.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateGBMDataNet(double mu, double sigma, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateGBMDataNet RSK8_GenerateGBMDataNet;

        /// <summary>
        /// Adds alpha and r0 after mu and sigma, so this generator has four leading parameters
        /// instead of GBM's two.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateBMMRDataNet(double mu, double sigma, double alpha, double r0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateBMMRDataNet RSK8_GenerateBMMRDataNet;

        /// <summary>
        /// Puts the three jump parameters (lambda, jumpMu, jumpSigma) after mu and sigma.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateGBMJDDataNet(double mu, double sigma, double lambda, double jumpMu, double jumpSigma, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateGBMJDDataNet RSK8_GenerateGBMJDDataNet;

        /// <summary>
        /// Has seven leading parameters in the order mu, sigma, alpha, lambda, jumpMu, jumpSigma,
        /// r0. Here r0 comes last, after the jump terms, unlike the non-jump version, where it
        /// follows alpha.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateBMMRJDDataNet(double mu, double sigma, double alpha, double lambda, double jumpMu, double jumpSigma, double r0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateBMMRJDDataNet RSK8_GenerateBMMRJDDataNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateAR1DataNet(double mu, double sigma, double a1, double r0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateAR1DataNet RSK8_GenerateAR1DataNet;

        /// <summary>
        /// Takes two coefficients and two starting values, a1 and a2, then r0 and rNeg1, giving six
        /// leading parameters.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateAR2DataNet(double mu, double sigma, double a1, double a2, double r0, double rNeg1, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateAR2DataNet RSK8_GenerateAR2DataNet;

        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateMA1DataNet(double mu, double sigma, double b1, double e0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateMA1DataNet RSK8_GenerateMA1DataNet;

        /// <summary>
        /// Follows the AR2 shape, with b1 and b2, then e0 and eNeg1.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateMA2DataNet(double mu, double sigma, double b1, double b2, double e0, double eNeg1, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateMA2DataNet RSK8_GenerateMA2DataNet;

        /// <summary>
        /// Mixes the two shapes: the coefficients a1 and b1, then the starting values r0 and e0.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateARMA11DataNet(double mu, double sigma, double a1, double b1, double r0, double e0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateARMA11DataNet RSK8_GenerateARMA11DataNet;

        /// <summary>
        /// Starts with mu and omega, then a and r0. Unlike the generators above, it has no sigma
        /// parameter.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateARCH1DataNet(double mu, double omega, double a, double r0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateARCH1DataNet RSK8_GenerateARCH1DataNet;

        /// <summary>
        /// Adds b, and sigma0 after r0, giving six leading parameters.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateGARCH11DataNet(double mu, double omega, double a, double b, double r0, double sigma0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateGARCH11DataNet RSK8_GenerateGARCH11DataNet;

        /// <summary>
        /// Has eight leading parameters: mu, omega, delta, gamma, a, b, r0, sigma0.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateAPARCH11DataNet(double mu, double omega, double delta, double gamma, double a, double b, double r0, double sigma0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateAPARCH11DataNet RSK8_GenerateAPARCH11DataNet;

        /// <summary>
        /// Has the same count as APARCH11, but theta takes delta's position.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _RSK8_GenerateEGARCH11DataNet(double mu, double omega, double theta, double gamma, double a, double b, double r0, double sigma0, int numPoints, int seed, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)] byte[] dataTransforms, int numPathsToGenerate, bool calculateStats, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] xValues, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] pValues);
        internal static _RSK8_GenerateEGARCH11DataNet RSK8_GenerateEGARCH11DataNet;

        /// <summary>
        /// Takes the same SafeMemoryHandle variables argument as the snapshot creator. It returns
        /// the status as raw bytes from a VT_UI1 SAFEARRAY, and this class does not interpret them.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _GetParallelStatusNetH(SafeMemoryHandle hVars);
        internal static _GetParallelStatusNetH GetParallelStatusNetH;

        /// <summary>
        /// Has the same shape as the parallel status call: a variables handle in, and a byte array
        /// out, left for the caller to decode.
        /// </summary>
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal delegate byte[] _GetUserDisplayProgressDataNetH(SafeMemoryHandle hVars);
        internal static _GetUserDisplayProgressDataNetH GetUserDisplayProgressDataNetH;
    }
}
