/*
 * Declares the managed entry points into one native simulation-results library, with one extern
 * method per exported function. Every call except the log writer takes a SafeMemoryHandle as its
 * first argument, so a caller needs that handle before it can query anything. Most queries then
 * narrow by ChannelType, simulation number, data index or a workbook/sheet/cell index path. Every
 * declaration uses PreserveSig=false, so each native function returns an HRESULT, a failing
 * HRESULT is thrown as a .NET exception, and any declared return value comes back through a
 * trailing native out pointer. Text crosses as UTF-16 or BSTR, and arrays cross as SAFEARRAYs that
 * the marshaler turns into managed arrays.
 */
using System;
using System.Security;
using System.Runtime.InteropServices;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation
{
    /// <summary>
    /// A LinkDemand for unmanaged-code permission is checked against the immediate caller when the
    /// calling method is JIT-compiled, not on every call, so any code that calls these members
    /// directly must itself hold that permission.
    /// </summary>
    [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
    internal static class RSKLIB64_Funcs
    {
        /// <summary>
        /// Every import below resolves against this one file name through the normal DLL search.
        /// The library is loaded and each entry point is bound on its first call, so a missing DLL
        /// or export fails then, not when the class is first touched.
        /// </summary>
        private const string lib = "RSKLIB8_x64.DLL";
        /// <summary>
        /// This is the only import that takes no handle. The bool crosses as a 4-byte Win32 BOOL
        /// and the line as a UTF-16 string, because CharSet is Unicode.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "WriteLogLineNet")]
        internal static extern void WriteLogLineNet(bool onlyIfDetailed, string line);
        /// <summary>
        /// Loads the named file into the state behind hVars. A native failure code becomes an
        /// exception here, so a bad path or a bad file shows up as a thrown error, not as a return
        /// value.
        /// </summary>
        [DllImport(lib,CharSet = CharSet.Unicode,PreserveSig=false,EntryPoint="LoadReviewFileNetH")]
        internal static extern void LoadReviewFileNetH(SafeMemoryHandle hVars, [MarshalAs(UnmanagedType.LPWStr)] String fileName);
        /// <summary>
        /// This is the write counterpart of the load call above. It takes the same handle and a
        /// UTF-16 file name.
        /// </summary>
        [DllImport(lib,CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint="SaveReviewFileNetH")]
        internal static extern void SaveReviewFileNetH(SafeMemoryHandle hVars, [MarshalAs(UnmanagedType.LPWStr)] String fileName);
        /// <summary>
        /// The estimate comes back as a 64-bit integer through the retval pointer, so sizes beyond
        /// the Int32 range are not truncated.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "EstimateReviewFileSizeNetH")]
        [return: MarshalAs(UnmanagedType.I8)]
        internal static extern Int64 EstimateReviewFileSizeNetH(SafeMemoryHandle hVars);
        /// <summary>
        /// The BSTR the native side allocates is copied into a managed string, and the marshaler
        /// then frees the BSTR, so the caller owns nothing native afterwards.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetSimulationGuidNetH")]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern String GetSimulationGuidNetH(SafeMemoryHandle hVars);
        /// <summary>
        /// The Int32 result arrives through the native retval pointer, not as the function's own
        /// return value, because PreserveSig is false.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetSimResultsAppIdNetH")]
        [return: MarshalAs(UnmanagedType.I4)]
        internal static extern int GetSimResultsAppIdNetH(SafeMemoryHandle hVars);
        /// <summary>
        /// The count is reported for one simulation at a time, selected by simNum.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetNumItersWithDataForSimNetH")]
        [return: MarshalAs(UnmanagedType.I4)]
        internal static extern int GetNumItersWithDataForSimNetH(SafeMemoryHandle hVars, int simNum);
        /// <summary>
        /// This takes the same simNum argument as the per-simulation count above and returns a
        /// separate Int32 count.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetNumLeadingItersForSimNetH")]
        [return: MarshalAs(UnmanagedType.I4)]
        internal static extern int GetNumLeadingItersForSimNetH(SafeMemoryHandle hVars, int simNum);
        /// <summary>
        /// Returns five counts for the given channel in one call, all through out parameters.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetNumDataNetH")]
        internal static extern void GetNumDataNetH(SafeMemoryHandle hVars, ChannelType channel, out int numInputs, out int numInputsWithSavedSamples, out int numOutputs, out int numCellRefFuncs, out int numCellRefFuncTargets);
        /// <summary>
        /// Addresses one input by the full workbook, sheet, cell and per-cell input index path, and
        /// reports its sortedPositionInList. Every string out is a BSTR that the marshaler copies
        /// and then frees, and the shorts carry flag values whose meanings are not decoded here.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetInputInfoNetH")]
        internal static extern void GetInputInfoNetH(SafeMemoryHandle hVars, ChannelType channel,
            int workbookIndex, int sheetIndex, int cellIndex, int inputIndex, out int sortedPositionInList,
            out int startPositionInFormula, out int endPositionInFormula,
            [MarshalAs(UnmanagedType.BStr)]
            out String inputName, out short useDefaultName, out short hasRiskCollect, out Double riskLock, out Int16 discreteFlag,
            out Int16 dateFlag, [MarshalAs(UnmanagedType.BStr)]
            out String category, [MarshalAs(UnmanagedType.BStr)]
            out String units, [MarshalAs(UnmanagedType.BStr)]
            out String corrId, [MarshalAs(UnmanagedType.BStr)]
            out String corrInstance, [MarshalAs(UnmanagedType.BStr)]
            out String corrColumn, [MarshalAs(UnmanagedType.BStr)]
            out String otherCorrelation, 
            out int firstInputInTimeSeries, out
            int numTimePeriods
            );        

        /// <summary>
        /// Returns the same record as the indexed input query, but is addressed by a single
        /// orderedIndex. It returns the workbook, sheet, cell and input indices as outputs, so one
        /// form of address can be turned into the other.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetOrderedInputInfoNetH")]
        internal static extern void GetOrderedInputInfoNetH(
            SafeMemoryHandle hVars,
            ChannelType channel,
            Int32 orderedIndex,
            out int workbookIndex,
            out int sheetIndex,
            out int cellIndex,
            out int inputIndex,
            out int sortedPositionInList,
            out int startPositionInFormula,
            out int endPositionInFormula,
            [MarshalAs(UnmanagedType.BStr)]
            out String inputName,
            out short useDefaultName,
            out short hasRiskCollect,
            out Double riskLock,
            out Int16 discreteFlag,
            out Int16 dateFlag,
            [MarshalAs(UnmanagedType.BStr)]
            out String category,
            [MarshalAs(UnmanagedType.BStr)]
            out String units,
            [MarshalAs(UnmanagedType.BStr)]
            out String corrId,
            [MarshalAs(UnmanagedType.BStr)]
            out String corrInstance,
            [MarshalAs(UnmanagedType.BStr)]
            out String corrColumn,
            [MarshalAs(UnmanagedType.BStr)]
            out String otherCorrelation,
            out int firstInputInTimeSeries,
            out int numTimePeriods
        );
        /// <summary>
        /// This is the output counterpart of the indexed input query. SixSigmaParams is a struct
        /// copied back by value, so its managed layout must match the native one field for field.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetOutputInfoNetH")]
        internal static extern void GetOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel,
            int workbookIndex, int sheetIndex, int cellIndex, int outputIndex, out int sortedPositionInList,
            out int startPositionInFormula, out int endPositionInFormula,
            out short isInRange, out short isInMultiWorkbookRange,
            [MarshalAs(UnmanagedType.BStr)]
            out String outputName,
            [MarshalAs(UnmanagedType.BStr)]
            out String rangeName, out int indexInRange, out short useDefaultName,
            [MarshalAs(UnmanagedType.BStr)]
            out String units, out SixSigmaParams sixSigmaParams,
            out short discreteFlag, out short hasCustomConvergence,
            out short dateFlag);
        /// <summary>
        /// The ordered form of the output query. Unlike the ordered input query, it has no
        /// sortedPositionInList out, so the parameter lists of the two ordered calls are not
        /// interchangeable.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetOrderedOutputInfoNetH")]
        internal static extern void GetOrderedOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel,
            int orderedIndex, out int workbookIndex, out int sheetIndex, out int cellIndex, out int outputIndex, out int startPositionInFormula,
            out int endPositionInFormula, out short isInRange, out short isInMultiWorkbookRange,
            [MarshalAs(UnmanagedType.BStr)]
            out String outputName,
            [MarshalAs(UnmanagedType.BStr)]
            out String rangeName, out int indexInRange, out short useDefaultName,
            [MarshalAs(UnmanagedType.BStr)]
            out String units, out SixSigmaParams sixSigmaParams,
            out short discreteFlag, out short hasCustomConvergence,
            out short dateFlag);
        /// <summary>
        /// The three target arrays come back as separate SAFEARRAYs of VT_I2, VT_I4 and VT_BSTR.
        /// Entries at the same position across them appear to describe one target, so they should
        /// be read together by index.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetCellRefFuncInfoNetH")]
        internal static extern void GetCellRefFuncInfoNetH(SafeMemoryHandle hVars, ChannelType channel,
            int workbookIndex, int worksheetIndex,
            int cellIndex, int cellRefFuncIndex,
            out int sortedPositionInList, out int startPositionInFormula, out int endPositionInFormula,
            out Int32 tokenTypes,
            [MarshalAs(UnmanagedType.SafeArray,SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_I2)] 
            out Int16[] targetTypes,
            [MarshalAs(UnmanagedType.SafeArray,SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_I4)] 
            out Int32[] targetIndices,
            [MarshalAs(UnmanagedType.SafeArray,SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_BSTR)] 
            out String[] targetNames);
        /// <summary>
        /// The ordered form of the cell-reference-function query. It returns the four-part index
        /// path plus the same three target arrays, and has no sortedPositionInList.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetOrderedCellRefFuncInfoNetH")]
        internal static extern void GetOrderedCellRefFuncInfoNetH(SafeMemoryHandle hVars, ChannelType channel,
        int orderedIndex,
        out int workbookIndex, out int sheetIndex, out int cellIndex, out int cellRefFuncIndex,
        out int startPositionInFormula, out int endPositionInFormula,
        out Int32 tokenTypes,
        [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I2)]
        out Int16[] targetTypes,
        [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
        out Int32[] targetIndices,
        [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)]
        out String[] targetNames);


        /// <summary>
        /// Maps an ordered target index to the workbook, sheet and cell where that target sits, and
        /// returns nothing else.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetOrderedCellRefFuncTargetInfoNetH")]
        internal static extern void GetOrderedCellRefFuncTargetInfoNetH(SafeMemoryHandle hVars,
            ChannelType channel,
            int orderedIndex,
            out int workbookIndex, out int sheetIndex, out int cellIndex);  
        /// <summary>
        /// This is the top of the workbook, sheet and cell walk. The count returned here bounds the
        /// workbookIndex passed to the next query.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetNumWorkbooksWithInputOrOutputInfoNetH")]
        [return: MarshalAs(UnmanagedType.I4)]
        internal static extern int GetNumWorkbooksWithInputOrOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel);
        /// <summary>
        /// Besides the workbook's name and guid, this returns numSheetsWithInputOrOutput, which
        /// bounds the sheetIndex accepted by the sheet query for the same workbook.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetWorkbookWithInputOrOutputInfoNetH")]
        internal static extern void GetWorkbookWithInputOrOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel,
            int workbookIndex,
            [MarshalAs(UnmanagedType.BStr)]
            out String workbookName,
            [MarshalAs(UnmanagedType.BStr)]
            out String workbookGuid,
            out int numSheetsWithInputOrOutput
            );
        /// <summary>
        /// Returns numCellsWithInputOrOutput, which bounds the cellIndex accepted by the cell query
        /// for this workbook and sheet.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetSheetWithInputOrOutputInfoNetH")]
        internal static extern void GetSheetWithInputOrOutputInfoNetH(SafeMemoryHandle hVars, ChannelType channel,
            int workbookIndex, int sheetIndex,
            [MarshalAs(UnmanagedType.BStr)]
            out String sheetName,
            out int numCellsWithInputOrOutput
            );

        
        /// <summary>
        /// This is the bottom of the walk. The row is Int32 but the column is Int16, and
        /// isFormattedAsDate is a 4-byte BOOL. The three int arrays list the input, output and
        /// cell-reference-function indices found in that cell, for use with the indexed info
        /// queries.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetCellWithInputOrOutputInfoNetH")]
        internal static extern void GetCellWithInputOrOutputInfoNetH(
            SafeMemoryHandle hVars,
            ChannelType channel,
            int workbookIndex,
            int sheetIndex,
            int cellIndex,
            bool makeDefaultNameViewable,
            out int row,
            out Int16 col,
            [MarshalAs(UnmanagedType.BStr)]
            out String formulaLocal,
            [MarshalAs(UnmanagedType.BStr)]
                out String defaultName,
            out bool isFormattedAsDate,
            [MarshalAs(UnmanagedType.BStr)]
            out String numberFormat,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            out int[] inputIndices,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            out int[] outputIndices,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            out int[] cellRefFuncIndices
            );

      
        /// <summary>
        /// Fills in the run settings in a single call. simNames, simSeeds and numItersWithData come
        /// back as separate SAFEARRAYs, which appear to have one entry per simulation, read by
        /// position.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetSimulationParametersNetH")]
        internal static extern void GetSimulationParametersNetH(SafeMemoryHandle hVars,
            out int numSims, out int itersPerSim, out int numStratifications, out int samplingType,
            out int seed, out int useSameRandomNumberStreamForEachSim, out int rngType,
            out int saveInputSamplesMode, out bool convergenceTestingEnabled, out bool testAllOutputsForConvergence,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)]
            out String[] simNames,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            out int[] simSeeds,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            out int[] numItersWithData,
            out int correlationsEnabledState,
            out bool isAdvancedAnalysis);
      
        
        /// <summary>
        /// Returns one sample series as a SAFEARRAY of doubles, converted to double[]. The filter,
        /// removeErrs and sort flags shape the array. numErrs and numFiltered report counts
        /// alongside it, so the array length alone does not show how many values were dropped.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetSampleDataNetH")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_R8)]
        internal static extern double[] GetSampleDataNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType,
            int dataIndex, int firstIter, int lastIter, bool filter, bool removeErrs, bool sort,
            out Int32 numErrs, out Int32 numFiltered);
        /// <summary>
        /// Statistics come back as a NativeStatistics struct copied by value, over the same
        /// firstIter to lastIter range that the sample-data query takes.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetSampleStatisticsNetH")]
        internal static extern void GetSampleStatisticsNetH(SafeMemoryHandle hVars, int simNum,
            SampleDataType dataType,
            int dataIndex, int firstIter, int lastIter, out Galvator.DT.Native.NativeStatistics stats);

        /// <summary>
        /// Unlike the sample-data and statistics calls, this takes no iteration range or filter
        /// flags, only simNum, dataType and dataIndex.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetSampleModeNetH")]
        internal static extern Double GetSampleModeNetH(
            SafeMemoryHandle hVars,
            int simNum,
            SampleDataType dataType,
            int dataIndex);
        /// <summary>
        /// inputValues is marshaled in as a SAFEARRAY of VT_R8 and a new double[] comes back. The
        /// discreteFlag, x2pOrp2x and pToXMethod shorts are passed through as given.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetSampleTargetsNetH")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_R8)]
        internal static extern double[] GetSampleTargetsNetH(SafeMemoryHandle hVars, int simNum,
            SampleDataType dataType,
            int dataIndex, int firstIter, int lastIter,
            Int16 discreteFlag, Int16 x2pOrp2x, Int16 pToXMethod,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_R8)]
            double[] inputValues);
        /// <summary>
        /// The bool result comes back through the retval pointer. The purpose argument is an
        /// IsDiscreteUses value, so the same sample can give different answers depending on which
        /// purpose is passed.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetSampleIsDiscreteNetH")]
        internal static extern bool GetSampleIsDiscreteNetH(SafeMemoryHandle hVars,
            int simNum,
            SampleDataType dataType,
            int dataIndex,
            IsDiscreteUses purpose);

        /// <summary>
        /// The result is an opaque byte array from a SAFEARRAY of VT_UI1. This declaration does not
        /// give its layout, so callers must decode the bytes themselves.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetOutputStepwiseRegressionNetH")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_UI1)]
        internal static extern Byte[] GetOutputStepwiseRegressionNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, int orderMethod);

        /// <summary>
        /// Returns a plain Int32 through the retval pointer and is not narrowed by channel or
        /// simulation.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetResultsSourceNetH")]
        internal static extern int GetResultsSourceNetH(SafeMemoryHandle hVars);
        /// <summary>
        /// Returns another opaque byte array, bounded by targetMin and targetMax.
        /// targetsArePercentiles changes how those two bounds are read.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetOutputScenariosNetH")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_UI1)]
        internal static extern Byte[] GetOutputScenariosNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, bool targetsArePercentiles, double targetMin, double targetMax);
        /// <summary>
        /// Also returns raw bytes. numBins, whichStatistic, target and maxToReturn are passed
        /// through unchanged to the native side.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetOutputConditionalSensitivitiesNetH")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_UI1)]
        internal static extern Byte[] GetOutputConditionalSensitivitiesNetH(SafeMemoryHandle hVars, int simNum,
            int outputIndex, int numBins, int whichStatistic, double target, int maxToReturn);


        /// <summary>
        /// The comparison set goes in as two parallel SAFEARRAYs: dataTypeList, with elements sent
        /// as VT_I2, and dataIndexList, as VT_I4. The two must line up by position so that each
        /// pair names one series.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, EntryPoint = "GetSampleCorrelationsNetH", PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_R8)]
        internal static extern double[] GetSampleCorrelationsNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex, SampleCorrelationType correlationType, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I2)] SampleDataType[] dataTypeList, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)] int[] dataIndexList);

        /// <summary>
        /// Both arrays are outputs. dataIndexList and corrCoeffList are parallel, so a coefficient
        /// belongs to the index at the same position.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetOutputSpearmanCorrelationsNetH")]
        internal static extern void GetOutputSpearmanCorrelationsNetH(SafeMemoryHandle hVars,
            Int32 simNum,
            Int32 outputIndex,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_I4)]
            out int[] dataIndexList,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_R8)]
            out double[] corrCoeffList);

        /// <summary>
        /// Fills a SixSigmaStatistics struct by value for one output in one simulation. The struct
        /// layout must match the native one.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetOutputSixSigmaStatisticsNetH")]
        internal static extern void GetOutputSixSigmaStatisticsNetH(SafeMemoryHandle hVars, int simNum, int outputIndex, out SixSigmaStatistics sixSigmaStatistics);

        /// <summary>
        /// The two times come back as raw 64-bit integers. This declaration does not say how they
        /// are encoded, so it does not convert them.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "GetUtcSimulationTimesNetH")]
        internal static extern void GetUtcSimulationTimesNetH(SafeMemoryHandle hVars,
            out Int64 runStartTimeUtc,
            out Int64 runEndTimeUtc);

        /// <summary>
        /// The settings struct is passed by ref, so the native side reads it from the caller's own
        /// storage.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "SetNormalExcelRecalcSettingsNetH")]
        internal static extern void SetNormalExcelRecalcSettingsNetH(SafeMemoryHandle hVars, ref Excel.NormalExcelRecalcSettings normalExcelRecalcSettings);
        /// <summary>
        /// With PreserveSig false, the struct is returned through a native out pointer and copied
        /// back by value.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetNormalExcelRecalcSettingsNetH")]
        internal static extern Excel.NormalExcelRecalcSettings GetNormalExcelRecalcSettingsNetH(SafeMemoryHandle hVars);

        /**************** RDK FUNCTIONS ********************/
        //RDK user sheets

        //RDK8_GetInputInfoByIndex
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "RDK8_GetInputInfoByIndexNetH")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_UI1)]
        internal static extern Byte[] RDK8_GetInputInfoByIndexNetH(SafeMemoryHandle hVars, int inputIndex);
        //RDK8_GetOutputInfoByIndex
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "RDK8_GetOutputInfoByIndexNetH")]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_UI1)]
        internal static extern Byte[] RDK8_GetOutputInfoByIndexNetH(SafeMemoryHandle hVars, int otuputIndex);
        //RDK8_GetNumInputs
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "RDK8_GetNumInputsNetH")]
        [return: MarshalAs(UnmanagedType.I4)]
        internal static extern int RDK8_GetNumInputsNetH(SafeMemoryHandle hVars);
        //RDK8_GetNumOutputs
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "RDK8_GetNumOutputsNetH")]
        [return: MarshalAs(UnmanagedType.I4)]
        internal static extern int RDK8_GetNumOutputsNetH(SafeMemoryHandle hVars);

        /// <summary>
        /// Returns an Int32 for one simulation, data type and index.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetConvergenceValueNetH")]
        internal static extern int GetConvergenceValueNetH(SafeMemoryHandle hVars, int simNum, SampleDataType dataType, int dataIndex);
        /// <summary>
        /// The channel argument is named channelNum here but has the same ChannelType type as the
        /// channel argument elsewhere.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetCellRefFuncValueNetH")]
        internal static extern double GetCellRefFuncValueNetH(SafeMemoryHandle hVars, ChannelType channelNum, int simNum, int cellRefFuncIndex);

        /// <summary>
        /// The string arrives as a BSTR that is copied and then freed by the marshaler.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetInputTheoFunctionStringForRunNetH")]
        [return: MarshalAs(UnmanagedType.BStr)]
        internal static extern String GetInputTheoFunctionStringForRunNetH(SafeMemoryHandle hVars, int simNum, int inputNum);

        /// <summary>
        /// The bool crosses as a 4-byte BOOL through the retval pointer.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "GetHasRiskLibraryNetH")]
        internal static extern bool GetHasRiskLibraryNetH(SafeMemoryHandle hVars, ChannelType channel);

        /// <summary>
        /// This is the only import that hands back a raw IntPtr, not a handle type. dataType is a
        /// raw Int16 here, not a SampleDataType.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "RSK8_SimResultsSnapshotCreateNetH")]
        internal static extern IntPtr RSK8_SimResultsSnapshotCreateNetH(SafeMemoryHandle hVars, Int16 dataType, Int32 dataIndex, Int32 simNum, Int32 firstIter, Int32 numIters);

        /// <summary>
        /// Its out parameters have the same names and types as the create call's inputs, except
        /// that hVars comes back as an Int32, not as a handle.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "RSK8_SimResultsSnapshotGetSourceNetH")]
        internal static extern void RSK8_SimResultsSnapshotGetSourceNetH(SafeMemoryHandle handle, out Int32 hVars, out Int16 dataType, out Int32 dataIndex, out Int32 simNum, out Int32 firstIter, out Int32 numIters);

        /// <summary>
        /// This count bounds the filterIndex accepted by the indexed filter query.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode,PreserveSig=false, EntryPoint = "RSK8_GetNumFiltersNetH")]
        internal static extern int RSK8_GetNumFiltersNetH(SafeMemoryHandle hVars);
        /// <summary>
        /// Reads a filter by position and returns its key (simNum, dataType, dataIndex) together
        /// with its definition. The argument named valueType sits where the keyed calls have
        /// rangeType.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "RSK8_GetIndexedFilterDefNetH")]
        internal static extern void RSK8_GetIndexedFilterDefNetH(SafeMemoryHandle hVars, int filterIndex, out Int32 simNum, out Int16 dataType, out Int32 dataIndex, out Int16 filterType, out Int16 valueType, out Double minVal, out Double maxVal);
        /// <summary>
        /// Looks up a filter by its simNum, dataType and dataIndex key, not by position.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "RSK8_GetFilterDefNetH")]
        internal static extern void RSK8_GetFilterDefNetH(SafeMemoryHandle hVars, int simNum, Int16 dataType, Int32 dataIndex, out Int16 filterType, out Int16 rangeType, out Double min, out Double max);
        /// <summary>
        /// Takes the same key and fields that the keyed getter returns, so a definition that was
        /// read out can be written back unchanged.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "RSK8_SetFilterDefNetH")]
        internal static extern void RSK8_SetFilterDefNetH(SafeMemoryHandle hVars, int simNum, Int16 dataType, Int32 dataIndex, Int16 filterType, Int16 rangeType, Double min, Double max);
        /// <summary>
        /// The bool goes across as a 4-byte BOOL, and clearing can also disable filtering,
        /// depending on disableFilters.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "RSK8_ClearFiltersNetH")]
        internal static extern void RSK8_ClearFiltersNetH(SafeMemoryHandle hVars, bool disableFilters);
        /// <summary>
        /// Both the argument and the result are raw Int16 values, passed through without
        /// interpretation here.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "RSK8_EnableFiltersNetH")]
        internal static extern Int16 RSK8_EnableFiltersNetH(SafeMemoryHandle hVars, Int16 getDisableOrEnable);
        /// <summary>
        /// Unlike the other BSTR results, this one is marshaled as AnsiBStr, so its characters are
        /// single-byte ANSI, not UTF-16.
        /// </summary>
        [DllImport(lib, CharSet = CharSet.Unicode, PreserveSig = false, EntryPoint = "RSK8_GetFiltersDigestNetH")]
        [return: MarshalAs(UnmanagedType.AnsiBStr)]
        internal static extern String RSK8_GetFiltersDigestNetH(SafeMemoryHandle hVars);
    }
}
