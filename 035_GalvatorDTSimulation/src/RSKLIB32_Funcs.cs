/*
 * Declares the managed entry points into one native library, which opens and saves review files
 * and reads simulation setup, per-cell input and output metadata, sample data, statistics,
 * correlations and filter settings. Nearly every call takes a SafeMemoryHandle as its first
 * argument, so callers must hold a valid handle before invoking any of them and pass the same
 * handle across a sequence of related calls. Every declaration uses PreserveSig = false, so the
 * native functions return an HRESULT: a failing code is rethrown as a .NET exception, and the
 * final out pointer becomes the managed return value. Strings and arrays cross the boundary as
 * BSTRs and SAFEARRAYs, which the marshaler copies into new managed strings and arrays.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation
{
    /// <summary>
    /// LinkDemand checks only the immediate caller for unmanaged-code permission, once at link time
    /// rather than on every call; runtimes that do not enforce code access security ignore it.
    /// </summary>
    [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
    internal static class RSKLIB32_Funcs
    {
        /// <summary>
        /// The library is resolved on the first call to any method below, not when the class loads,
        /// so a missing DLL surfaces as DllNotFoundException at that first call.
        /// </summary>
        private const string lib = "RSKLIB8_x86.DLL";

        /// <summary>
        /// This is the only entry point that takes no handle. The bool is marshaled as a 4-byte
        /// Win32 BOOL, where any nonzero value means true.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void WriteLogLineNet(bool onlyIfDetailed, string line);

        /// <summary>
        /// The path is passed as a null-terminated UTF-16 string; any failure inside the load comes
        /// back as an exception rather than a return code.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void LoadReviewFileNetH(SafeMemoryHandle hVars, [MarshalAs(UnmanagedType.LPWStr)] string fileName);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void SaveReviewFileNetH(SafeMemoryHandle hVars, [MarshalAs(UnmanagedType.LPWStr)] string fileName);

        /// <summary>
        /// Because of PreserveSig = false, a native signature like HRESULT F(handle, INT64* out)
        /// surfaces here as Int64 F(handle).
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern Int64 EstimateReviewFileSizeNetH(SafeMemoryHandle hVars);

        /// <summary>
        /// The returned BSTR is copied into a managed string and then freed by the marshaler, so
        /// the caller owns no native memory afterwards.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return:MarshalAs(UnmanagedType.BStr)] 
        internal static extern string GetSimulationGuidNetH(SafeMemoryHandle hVars);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern Int32 GetSimResultsAppIdNetH(SafeMemoryHandle hVars);

        /// <summary>
        /// Both per-simulation counts are keyed by simNum, which must name a simulation known to
        /// the handle; an out-of-range value fails as an exception.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern Int32 GetNumItersWithDataForSimNetH(SafeMemoryHandle hVars, int simNum);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern Int32 GetNumLeadingItersForSimNetH(SafeMemoryHandle hVars, int simNum);

        /// <summary>
        /// Five counts come back at once for a single channel, so repeated queries for one channel
        /// need only one native call.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetNumDataNetH(SafeMemoryHandle hVars, ChannelType channel, out Int32 numInputs, out Int32 numInputsWithSavedSamples, out Int32 numOutputs, out Int32 numCellRefFuncs, out Int32 numCellRefFuncTargets);

        /// <summary>
        /// The input is addressed by four nested indices (workbook, sheet, cell, input within
        /// cell). The flags come back as 16-bit shorts rather than bools, and each BSTR out is
        /// copied and freed separately.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetInputInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int workbookIndex, int sheetIndex, int cellIndex, int inputIndex, out Int32 sortedPositionInList, out Int32 startPositionInFormula, out Int32 endPositionInFormula, [MarshalAs(UnmanagedType.BStr)] out string inputName, out short useDefaultName, out Int16 hasRiskCollect, out double riskLock, out short discreteFlag, out short dateFlag, [MarshalAs(UnmanagedType.BStr)] out string category, [MarshalAs(UnmanagedType.BStr)] out string units, [MarshalAs(UnmanagedType.BStr)] out string corrId, [MarshalAs(UnmanagedType.BStr)] out string corrInstance, [MarshalAs(UnmanagedType.BStr)] out string corrColumn, [MarshalAs(UnmanagedType.BStr)] out string otherCorrelation, out int firstInputInTimeSeries, out int numTimePeriods);

        /// <summary>
        /// A single orderedIndex selects the input and the four coordinates are returned as
        /// outputs, so this is the reverse of the call above. It otherwise returns the same fields
        /// in the same order.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetOrderedInputInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int orderedIndex, out Int32 workbookIndex, out Int32 sheetIndex, out Int32 cellIndex, out Int32 inputIndex, out Int32 sortedPositionInList, out Int32 startPositionInFormula, out Int32 endPositionInFormula, [MarshalAs(UnmanagedType.BStr)] out string inputName, out short useDefaultName, out Int16 hasRiskCollect, out double riskLock, out short discreteFlag, out short dateFlag, [MarshalAs(UnmanagedType.BStr)] out string category, [MarshalAs(UnmanagedType.BStr)] out string units, [MarshalAs(UnmanagedType.BStr)] out string corrId, [MarshalAs(UnmanagedType.BStr)] out string corrInstance, [MarshalAs(UnmanagedType.BStr)] out string corrColumn, [MarshalAs(UnmanagedType.BStr)] out string otherCorrelation, out int firstInputInTimeSeries, out int numTimePeriods);

        /// <summary>
        /// SixSigmaParams is copied back by value, so its managed layout must match the native
        /// struct field for field or every field after the first mismatch is misread.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int workbookIndex, int sheetIndex, int cellIndex, int outputIndex, out Int32 sortedPositionInList, out Int32 startPositionInFormula, out Int32 endPositionInFormula, out short isInRange, out short isInMultiWorkbookRange, [MarshalAs(UnmanagedType.BStr)] out string outputName, [MarshalAs(UnmanagedType.BStr)] out string rangeName, out Int32 indexInRange, out short useDefaultName, [MarshalAs(UnmanagedType.BStr)] out string units, out SixSigmaParams sixSigmaParams, out short discreteFlag, out short hasCustomConvergence, out short dateFlag);

        /// <summary>
        /// Unlike GetOutputInfoNetH, this ordered variant has no sortedPositionInList out
        /// parameter. Reordering arguments to match the other call would shift every later out
        /// parameter.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetOrderedOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int orderedIndex, out Int32 workbookIndex, out Int32 sheetIndex, out Int32 cellIndex, out Int32 outputIndex, out Int32 startPositionInFormula, out Int32 endPositionInFormula, out Int16 isInRange, out Int16 isInMultiWorkbookRange, [MarshalAs(UnmanagedType.BStr)] out string outputName, [MarshalAs(UnmanagedType.BStr)] out string rangeName, out Int32 indexInRange, out Int16 useDefaultName, [MarshalAs(UnmanagedType.BStr)] out string units, out SixSigmaParams sixSigmaParams, out short discreteFlag, out short hasCustomConvergence, out short dateFlag);

        /// <summary>
        /// The three target outputs are separate SAFEARRAYs of 2-byte, 4-byte and BSTR elements,
        /// and each is copied into a freshly allocated managed array.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetCellRefFuncInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int workbookIndex, int worksheetIndex, int cellIndex, int cellRefFuncIndex, out Int32 sortedPositionInList, out Int32 startPositionInFormula, out Int32 endPositionInFormula, out Int32 tokenTypes, 
			[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I2)] out short[] targetTypes, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] out Int32[] targetIndices,
			[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] targetNames);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetOrderedCellRefFuncInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int orderedIndex, out int workbookIndex, out int sheetIndex, out int cellIndex, out int cellRefFuncIndex, out int startPositionInFormula, out int endPositionInFormula, out int tokenTypes, 
			[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I2)] out short[] targetTypes, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] out Int32[] targetIndices,
			[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] targetNames);

        /// <summary>
        /// Only the location of the target is returned, with no name or flags.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetOrderedCellRefFuncTargetInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int orderedIndex, out int workbookIndex, out int sheetIndex, out int cellIndex);

        /// <summary>
        /// Together with the next three declarations this forms a drill-down: the workbook count
        /// here, the sheet count per workbook, the cell count per sheet, and finally each cell's
        /// details, with each level taking the indices of the levels above.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int GetNumWorkbooksWithInputOrOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetWorkbookWithInputOrOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int workbookIndex, [MarshalAs(UnmanagedType.BStr)] out string workbookName, [MarshalAs(UnmanagedType.BStr)] out string workbookGuid, out int numSheetsWithInputOrOutput);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetSheetWithInputOrOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int workbookIndex, int sheetIndex, [MarshalAs(UnmanagedType.BStr)] out string sheetName, out int numCellsWithInputOrOutput);

        /// <summary>
        /// The column comes back as a 16-bit short while the row is a 32-bit int, so a column value
        /// above 32767 cannot be represented. The three index arrays identify the inputs, outputs
        /// and cell-ref functions found in that cell.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetCellWithInputOrOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel, int workbookIndex, int sheetIndex, int cellIndex, bool makeDefaultNameViewable, out int row, out short col, [MarshalAs(UnmanagedType.BStr)] out string formulaLocal, [MarshalAs(UnmanagedType.BStr)] out string defaultName, out bool isFormattedAsDate, [MarshalAs(UnmanagedType.BStr)] out string numberFormat, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] out Int32[] inputIndices, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_I4)] out Int32[] outputIndices, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_I4)] out Int32[] cellRefFuncIndices);

		/// <summary>
		/// Several settings come back as plain ints while others are 4-byte BOOLs. simNames,
		/// simSeeds and numItersWithData are returned as three independent SAFEARRAYs.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		internal static extern void GetSimulationParametersNetH(SafeMemoryHandle hVars, out int numSims, out int itersPerSim, out int numStratifications, out int samplingType, out int seed, out int useSameRandomNumberStreamForEachSim, out int rngType, out int saveInputSamplesMode, out bool convergenceTestingEnabled, out bool testAllOutputsForConvergence, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] simNames, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] out int[] simSeeds, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] out int[] numItersWithData, out int correlationsEnabledState, out bool isAdvancedAnalysis);

        /// <summary>
        /// The iteration window is given as firstIter and lastIter, and three bools pick the
        /// post-processing. numErrs and numFiltered report how many values the native side counted
        /// under those headings for the request.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
        internal static extern double[] GetSampleDataNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex, int firstIter, int lastIter, bool filter, bool removeErrs, bool sort, out int numErrs, out int numFiltered);

        /// <summary>
        /// NativeStatistics is filled in place and copied back, so its managed layout must match
        /// the native struct exactly.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetSampleStatisticsNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex, int firstIter, int lastIter, out NativeStatistics stats);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern double GetSampleModeNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex);

        /// <summary>
        /// inputValues is marshaled in as a VT_R8 SAFEARRAY copy; changes the native side might
        /// make to it are not copied back, and the results arrive as a new array.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
        internal static extern double[] GetSampleTargetsNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex, int firstIter, int lastIter, short discreteFlag, short x2pOrp2x, short pToXMethod, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] double[] inputValues);

        /// <summary>
        /// The bool result is read from a 4-byte BOOL out pointer, so any nonzero native value
        /// becomes true.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern bool GetSampleIsDiscreteNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex, IsDiscreteUses purpose);

        /// <summary>
        /// The result arrives as a raw byte array; this declaration imposes no structure on its
        /// contents.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] GetOutputStepwiseRegressionNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, int orderMethod);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int GetResultsSourceNetH(SafeMemoryHandle hVars);

		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
		internal static extern byte[] GetOutputScenariosNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, bool targetsArePercentiles, double targetMin, double targetMax);

		/// <summary>
		/// Like the scenario and regression calls, this one returns an opaque byte array, here
		/// shaped by numBins, whichStatistic, target and maxToReturn.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
		[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
		internal static extern byte[] GetOutputConditionalSensitivitiesNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, int numBins, int whichStatistic, double target, int maxToReturn);

        /// <summary>
        /// dataTypeList is sent as a VT_I2 SAFEARRAY, so each SampleDataType element crosses as a
        /// 2-byte value. dataIndexList is a separate VT_I4 array.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)]
        internal static extern double[] GetSampleCorrelationsNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex, SampleCorrelationType correlationType, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_I2)] SampleDataType[] dataTypeList, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_I4)] int[] dataIndexList);

        /// <summary>
        /// Both outputs are new SAFEARRAYs copied into managed arrays: one of indices and one of
        /// coefficients.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetOutputSpearmanCorrelationsNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)] out int[] dataIndexList, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] out double[] corrCoeffList);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetOutputSixSigmaStatisticsNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, out SixSigmaStatistics sixSigmaStatistics);

        /// <summary>
        /// Both times come back as raw 64-bit integers with no conversion applied here.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void GetUtcSimulationTimesNetH(SafeMemoryHandle hVars, out Int64 runStartTimeUtc, out Int64 runEndTimeUtc);

        /// <summary>
        /// The settings struct is passed by reference, so the native side reads the caller's copy
        /// in place during the call.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void SetNormalExcelRecalcSettingsNetH(SafeMemoryHandle hVars, ref Excel.NormalExcelRecalcSettings normalExcelRecalcSettings);

        /// <summary>
        /// The struct is returned by value through the hidden retval pointer that PreserveSig =
        /// false implies.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern Excel.NormalExcelRecalcSettings GetNormalExcelRecalcSettingsNetH(SafeMemoryHandle hVars);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_UI1)]
        internal static extern byte[] RDK8_GetInputInfoByIndexNetH(SafeMemoryHandle hVars, int inputIndex);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
        internal static extern byte[] RDK8_GetOutputInfoByIndexNetH(SafeMemoryHandle hVars, int otuputIndex);

        /// <summary>
        /// These two counts pair with the two byte-array getters above, which are addressed by an
        /// input or output index.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RDK8_GetNumInputsNetH(SafeMemoryHandle hVars);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RDK8_GetNumOutputsNetH(SafeMemoryHandle hVars);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int GetConvergenceValueNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex);

        /// <summary>
        /// This call takes the channel, unlike the sample-data calls, which take a SampleDataType
        /// instead.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern double GetCellRefFuncValueNetH(SafeMemoryHandle hVars, ChannelType channelNum, int simNum, int cellRefFuncIndex);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern string GetInputTheoFunctionStringForRunNetH(SafeMemoryHandle hVars, int simNum, int inputNum);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern bool GetHasRiskLibraryNetH(SafeMemoryHandle hVars, ChannelType channel);

        /// <summary>
        /// The result is a raw IntPtr rather than a SafeMemoryHandle, so nothing in this
        /// declaration releases it automatically.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern IntPtr RSK8_SimResultsSnapshotCreateNetH(SafeMemoryHandle hVars, short dataType, int dataIndex, int simNum, int firstIter, int numIters);

        /// <summary>
        /// This call takes a SafeMemoryHandle but reports hVars back as a plain int, not a handle
        /// type. The other outputs echo the arguments of the create call above.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RSK8_SimResultsSnapshotGetSourceNetH(SafeMemoryHandle handle, out int hVars, out short dataType, out int dataIndex, out int simNum, out int firstIter, out int numIters);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern int RSK8_GetNumFiltersNetH(SafeMemoryHandle hVars);

        /// <summary>
        /// Filters are read here by position, from 0 up to the RSK8_GetNumFiltersNetH count, while
        /// RSK8_GetFilterDefNetH looks one up by its simulation, data type and index.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RSK8_GetIndexedFilterDefNetH(SafeMemoryHandle hVars, int filterIndex, out int simNum, out short dataType, out int dataIndex, out short filterType, out short valueType, out double minVal, out double maxVal);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RSK8_GetFilterDefNetH(SafeMemoryHandle hVars, int simNum, short dataType, int dataIndex, out short filterType, out short rangeType, out double min, out double max);

        /// <summary>
        /// This mirrors RSK8_GetFilterDefNetH: the same key and the same four settings, passed in
        /// instead of out.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RSK8_SetFilterDefNetH(SafeMemoryHandle hVars, int simNum, short dataType, int dataIndex, short filterType, short rangeType, double min, double max);

        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern void RSK8_ClearFiltersNetH(SafeMemoryHandle hVars, bool disableFilters);

        /// <summary>
        /// Both the argument and the result are 16-bit shorts whose meanings are defined on the
        /// native side.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        internal static extern short RSK8_EnableFiltersNetH(SafeMemoryHandle hVars, short getDisableOrEnable);

        /// <summary>
        /// Unlike the other string returns, which use BStr, this one uses AnsiBStr, so the native
        /// BSTR holds single-byte characters that the marshaler widens while copying.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false)]
        [return:MarshalAs(UnmanagedType.AnsiBStr)]
        internal static extern string RSK8_GetFiltersDigestNetH(SafeMemoryHandle hVars);
    }
}
