using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security;
using Galvator.DT.Native;
using Galvator.DT.Simulation.Excel;

namespace Galvator.DT.Simulation;

#region RSKLIB_Funcs

/// <summary>
/// Provides access to the functions of the native simulation library.
/// </summary>
internal static class RSKLIB_Funcs
{
    /// <summary>
    /// Writes to the built-in app log.
    /// </summary>
    internal static _WriteLogLineNet WriteLogLineNet;

	/// <summary>
	/// Runs once, before the first access to any member. All bindings happen eagerly here, so a
	/// single bad name breaks every call rather than just its own.
	/// </summary>
	static RSKLIB_Funcs()
	{
        // Choose the binding class by process bitness, because a process can only load a native
        // library of its own bitness. Both classes must expose the same set of method names, or
        // start-up fails on only one platform.
        var RSKLIB_DLLType = Environment.Is64BitProcess ? typeof(RSKLIB64_Funcs) : typeof(RSKLIB32_Funcs);

		// NonPublic is needed because the fields are internal. The same flags are reused for the
		// lookup so that internal or private methods on the binding classes are found as well.
		var flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static;
		// This picks up every static field in the class, not only the delegates in the regions
		// below, and it includes WriteLogLineNet. Any static field added later, even a constant or
		// a cache, goes through the same binding and must have a matching method, or type
		// initialization fails.
		var fieldInfoList = typeof(RSKLIB_Funcs).GetFields(flags);
		// Field order does not matter, because binding is by name. Add a new native entry point by
		// declaring its delegate type and a field with the exact method name. No other
		// registration is needed.
		foreach (var fi in fieldInfoList)
        {
			// Each field is matched to a static method of exactly the same name on the chosen
			// class, public or not. A missing method makes GetMethod return null, and
			// CreateDelegate then throws. Two overloads with that name make GetMethod throw an
			// ambiguity exception. Either failure aborts this static constructor, so the first
			// touch of any member of this class throws TypeInitializationException, and the class
			// stays unusable for the rest of the process.
			var m = RSKLIB_DLLType.GetMethod(fi.Name, flags);
			// The method's parameters, return type and marshalling attributes must be compatible
			// with the field's delegate type, or CreateDelegate throws here. Changing a delegate
			// signature below therefore means changing both the 32- and 64-bit declarations to
			// match.
			var value = Delegate.CreateDelegate(fi.FieldType, m);
			// The target is null because the fields are static. After this loop every field is
			// non-null, so callers never check them.
			fi.SetValue(null, value);
        }
    }

	#region review files
	/// <summary>
	/// Review-file entry points. The estimate is a long so that sizes beyond the int range can be
	/// reported.
	/// </summary>
	internal static _LoadReviewFileNetH        LoadReviewFileNetH;
	/// <summary>
	/// Writes the results held by the handle, so the handle must already contain results.
	/// </summary>
	internal static _SaveReviewFileNetH        SaveReviewFileNetH;
	/// <summary>
	/// Lets the caller check space before calling SaveReviewFileNetH.
	/// </summary>
	internal static _EstimateReviewFileSizeNetH EstimateReviewFileSizeNetH;
	#endregion

	#region simulation data
	/// <summary>
	/// Queries on one simulation-results handle. Every call takes the handle first.
	/// </summary>
	internal static _GetSimulationGuidNetH             GetSimulationGuidNetH;
	internal static _GetSimResultsAppIdNetH            GetSimResultsAppIdNetH;
	/// <summary>
	/// Feeds per-sim iteration bounds. It is related to, but fetched separately from, the
	/// numItersWithData array of GetSimulationParametersNetH.
	/// </summary>
	internal static _GetNumItersWithDataForSimNetH     GetNumItersWithDataForSimNetH;
	internal static _GetNumLeadingItersForSimNetH	   GetNumLeadingItersForSimNetH;
	/// <summary>
	/// Gives the counts that bound orderedIndex for the ordered info calls below.
	/// </summary>
	internal static _GetNumDataNetH                    GetNumDataNetH;
	internal static _GetInputInfoNetH                  GetInputInfoNetH;
	/// <summary>
	/// Ordered variants take a single orderedIndex and return the workbook, sheet and cell indices.
	/// Unordered variants take those indices as inputs instead.
	/// </summary>
	internal static _GetOrderedInputInfoNetH           GetOrderedInputInfoNetH;
	internal static _GetOutputInfoNetH                 GetOutputInfoNetH;
	internal static _GetOrderedOutputInfoNetH          GetOrderedOutputInfoNetH;
	internal static _GetCellRefFuncInfoNetH            GetCellRefFuncInfoNetH;
	internal static _GetOrderedCellRefFuncInfoNetH     GetOrderedCellRefFuncInfoNetH;
	internal static _GetOrderedCellRefFuncTargetInfoNetH GetOrderedCellRefFuncTargetInfoNetH;
	/// <summary>
	/// These four walk the workbook, then the sheet, then the cell hierarchy. The count returned by
	/// each level bounds the index used at the next level.
	/// </summary>
	internal static _GetNumWorkbooksWithInputOrOutputInfoNetH GetNumWorkbooksWithInputOrOutputInfoNetH;
	internal static _GetWorkbookWithInputOrOutputInfoNetH     GetWorkbookWithInputOrOutputInfoNetH;
	internal static _GetSheetWithInputOrOutputInfoNetH        GetSheetWithInputOrOutputInfoNetH;
	internal static _GetCellWithInputOrOutputInfoNetH         GetCellWithInputOrOutputInfoNetH;

	/// <summary>
	/// The per-sim arrays it returns (names, seeds, iterations with data) are indexed by simulation
	/// number.
	/// </summary>
	internal static _GetSimulationParametersNetH       GetSimulationParametersNetH;

	/// <summary>
	/// Sample queries. firstIter and lastIter of 0 have the special meanings given on the delegates
	/// below.
	/// </summary>
	internal static _GetSampleDataNetH                 GetSampleDataNetH;
	internal static _GetSampleStatisticsNetH           GetSampleStatisticsNetH;
	internal static _GetSampleModeNetH                 GetSampleModeNetH;
	internal static _GetSampleTargetsNetH              GetSampleTargetsNetH;
	internal static _GetSampleIsDiscreteNetH           GetSampleIsDiscreteNetH;

	/// <summary>
	/// Analyses that return byte[] hand back a packed data block that the caller must decode. The
	/// others return arrays or out structures.
	/// </summary>
	internal static _GetOutputStepwiseRegressionNetH   GetOutputStepwiseRegressionNetH;
	internal static _GetResultsSourceNetH              GetResultsSourceNetH;
	internal static _GetOutputScenariosNetH            GetOutputScenariosNetH;
	internal static _GetOutputConditionalSensitivitiesNetH GetOutputConditionalSensitivitiesNetH;
	internal static _GetSampleCorrelationsNetH         GetSampleCorrelationsNetH;
	internal static _GetOutputSpearmanCorrelationsNetH GetOutputSpearmanCorrelationsNetH;
	internal static _GetOutputSixSigmaStatisticsNetH   GetOutputSixSigmaStatisticsNetH;

	/// <summary>
	/// The start and end times come back as longs. The caller must convert them to date-time values
	/// in UTC.
	/// </summary>
	internal static _GetUtcSimulationTimesNetH         GetUtcSimulationTimesNetH;
	#endregion

	#region Excel
	/// <summary>
	/// Get and set use the same NormalExcelRecalcSettings struct. The setter takes it by ref, so
	/// its layout must stay blittable-compatible with the native side.
	/// </summary>
	internal static _SetNormalExcelRecalcSettingsNetH  SetNormalExcelRecalcSettingsNetH;
	internal static _GetNormalExcelRecalcSettingsNetH  GetNormalExcelRecalcSettingsNetH;
	#endregion

	#region RDK
	/// <summary>
	/// Count-and-index pairs. The byte[] results are packed blocks, as with the analysis calls.
	/// </summary>
	internal static _RDK8_GetInputInfoByIndexNetH      RDK8_GetInputInfoByIndexNetH;
	internal static _RDK8_GetOutputInfoByIndexNetH     RDK8_GetOutputInfoByIndexNetH;
	internal static _RDK8_GetNumInputsNetH             RDK8_GetNumInputsNetH;
	internal static _RDK8_GetNumOutputsNetH            RDK8_GetNumOutputsNetH;

	#endregion

	#region Test interface support
	/// <summary>
	/// Used by the test interface. GetInputTheoFunctionStringForRunNetH can return null when the
	/// input has no theoretical distribution.
	/// </summary>
	internal static _GetConvergenceValueNetH           GetConvergenceValueNetH;
	internal static _GetCellRefFuncValueNetH           GetCellRefFuncValueNetH;
	internal static _GetInputTheoFunctionStringForRunNetH GetInputTheoFunctionStringForRunNetH;
	internal static _GetHasRiskLibraryNetH				 GetHasRiskLibraryNetH;
	#endregion

	#region Snapshots and filters
	/// <summary>
	/// The snapshot creator returns a raw IntPtr rather than a SafeMemoryHandle, so the caller owns
	/// wrapping and releasing it. GetSource takes the snapshot handle, not the results handle.
	/// </summary>
	internal static _RSK8_SimResultsSnapshotCreateNetH				RSK8_SimResultsSnapshotCreateNetH;
	internal static _RSK8_SimResultsSnapshotGetSourceNetH			RSK8_SimResultsSnapshotGetSourceNetH;
	/// <summary>
	/// Filter state is held per results handle. ClearFilters with disableFilters set also changes
	/// how later GetSampleData calls behave, and EnableFilters with -1 only reads the state.
	/// </summary>
	internal static _RSK8_GetNumFiltersNetH							RSK8_GetNumFiltersNetH;
	internal static _RSK8_GetIndexedFilterDefNetH					RSK8_GetIndexedFilterDefNetH;
	internal static _RSK8_GetFilterDefNetH							RSK8_GetFilterDefNetH;
	internal static _RSK8_SetFilterDefNetH							RSK8_SetFilterDefNetH;
	internal static _RSK8_ClearFiltersNetH							RSK8_ClearFiltersNetH;
	internal static _RSK8_EnableFiltersNetH							RSK8_EnableFiltersNetH;
	/// <summary>
	/// Returns a display string built from all current filters.
	/// </summary>
	internal static _RSK8_GetFiltersDigestNetH						RSK8_GetFiltersDigestNetH;
	#endregion

	#region delegates
	/// <summary>
	/// Returns the estimated number of bytes that will be needed to write the review results.
	/// </summary>
	/// <param name="hVars"></param>
	/// <returns>The estimated number of bytes that will be needed to write the review results.</returns>
	[SuppressUnmanagedCodeSecurity]
	internal delegate long _EstimateReviewFileSizeNetH(
		SafeMemoryHandle		hVars);

	/// <summary>
	/// Gets information about the cell reference function and its targets.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="worksheetIndex">The index of the sheet.</param>
	/// <param name="cellIndex">The index of the cell.</param>
	/// <param name="cellRefFuncIndex">The index of the cell reference function.</param>
	/// <param name="sortedPositionInList">Where the cell functions would appear in the cell reference functions list if it were sorted by position.</param>
	/// <param name="startPositionInFormula">The position in the formula at which this cell reference function token begins.</param>
	/// <param name="endPositionInFormula">The position in the formula at which this cell reference function token ends.</param>
	/// <param name="tokenTypes">The token type of each target.</param>
	/// <param name="targetTypes">The type of object (workbook, workbook+sheet, or workbook+sheet+cell) this target is referencing.</param>
	/// <param name="targetIndices">The indices of the objects.</param>
	/// <param name="targetNames">The names of the objects (sans the workbook/sheet/cell prefix).</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetCellRefFuncInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								workbookIndex,
		int								worksheetIndex,
		int								cellIndex,
		int								cellRefFuncIndex,
		out int							sortedPositionInList,
		out int							startPositionInFormula,
		out int							endPositionInFormula,
		out int							tokenTypes,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I2)]	out short[]	targetTypes,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]	out int[]	targetIndices,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]	out string[]	targetNames);

	/// <summary>
	/// Gets the value of a cell reference function for a given run.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channelNum">0 = main sim, 1 = excluded (sensitivities), 2 = base case</param>
	/// <param name="simNum">Which simulation of the main simmulation.</param>
	/// <param name="cellRefFuncIndex">Index among all cell reference functions. If this number is too high, the object ws_range is returned with 0 values (see return types doc).</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate double _GetCellRefFuncValueNetH(
		SafeMemoryHandle			hVars,
		ChannelType					channelNum,
		int							simNum,
		int							cellRefFuncIndex);

	/// <summary>
	/// Probes information about the specified cell on the specified worksheet in the specified workbook.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the worksheet within the workbook.</param>
	/// <param name="cellIndex">The index of the list of inputs and outputs within the worksheet.</param>
	/// <param name="makeDefaultNameViewable">If true, the cell is marked as having its default name viewable so that it will be in the list of viewable results items.</param>
	/// <param name="row">Row of the cell.</param>
	/// <param name="col">Column of the cell.</param>
	/// <param name="formulaLocal">Cell formula, localized.</param>
	/// <param name="defaultName">Default name of this cell.</param>
	/// <param name="isFormattedAsDate">If the cell is formatted as a date.</param>
	/// <param name="numberFormat">The number format string of the cell.</param>
	/// <param name="inputIndices">The indices of the inputs associated with this cell.</param>
	/// <param name="outputIndices">The indices of the outputs associated with this cell.</param>
	/// <param name="cellRefFuncIndices">The indices of the cell reference functions associated with this cell.</param>
	// ReSharper disable once BuiltInTypeReferenceStyle
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetCellWithInputOrOutputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								workbookIndex,
		int								sheetIndex,
		int								cellIndex,
		bool							makeDefaultNameViewable,
		out int							row,
		out short						col,
		[MarshalAs(UnmanagedType.BStr)]		out string		formulaLocal,
		[MarshalAs(UnmanagedType.BStr)]		out string		defaultName,
		out bool						isFormattedAsDate,
		[MarshalAs(UnmanagedType.BStr)]		out string		numberFormat,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]		out int[]		inputIndices,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]		out int[]		outputIndices,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]		out int[]		cellRefFuncIndices);

	/// <summary>
	/// Gets the convergence criterion value for a sample for the running simulation as of the
	/// end of the specified simulation.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">The sim number we are interested in.</param>
	/// <param name="dataType">Input or Output</param>
	/// <param name="dataIndex">The data index.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate int _GetConvergenceValueNetH(
		SafeMemoryHandle			hVars,
		int							simNum,
		SampleDataType				dataType,
		int							dataIndex);

	/// <summary>
	/// Returns the theoretical distribution function string for the input, given parameter input sample
	/// values of the specified sim number.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">The sim number whose parameter input sample values should be evaluated.</param>
	/// <param name="inputNum">The index of the input.</param>
	[SuppressUnmanagedCodeSecurity]
#pragma warning disable CS8632	// using ?
	internal delegate string?	// return value may be null if the input has no theoretical distribution
#pragma warning restore CS8632
		_GetInputTheoFunctionStringForRunNetH(
		SafeMemoryHandle			hVars,
		int							simNum,
		int							inputNum);

	/// <summary>
	/// Returns whether the specified channel has a risk library.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal delegate bool _GetHasRiskLibraryNetH(
		SafeMemoryHandle			hVars,
		ChannelType					channel);

	/// <summary>
	/// Provides information about an input, which is assumed to be calc'ed.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the sheet.</param>
	/// <param name="cellIndex">The index of the cell.</param>
	/// <param name="inputIndex">The index of the input.</param>
	/// <param name="sortedPositionInList">Where the input would appear if the inputs were to be sorted by position.</param>
	/// <param name="startPositionInFormula">The position in the formula at which this input token begins.</param>
	/// <param name="endPositionInFormula">The position in the formula at which this input token ends.</param>
	/// <param name="inputName">The name of the input, or empty string if no name is assigned.</param>
	/// <param name="useDefaultName">If true, use default name of cell.</param>
	/// <param name="hasRiskCollect">If true, the input has a RISKCollect instruction associated with it.</param>
	/// <param name="riskLock">Nonzero if the input has requested that a sample be repeated. Value is the index of an input with a RISKLockOn event.</param>
	/// <param name="discreteFlag">If true, the input is discrete.</param>
	/// <param name="dateFlag">If true, the cell is coded to format its contents as a date.</param>
	/// <param name="category">The category of the input.</param>
	/// <param name="units">The units of the input.</param>
	/// <param name="corrId">The correlation ID of the input.</param>
	/// <param name="corrInstance">The correlation instance name of the input.</param>
	/// <param name="corrColumn">The correlation column name of the input.</param>
	/// <param name="otherCorrelation">The correlation string for an Other Theo Dist input.</param>
	/// <param name="firstInputInTimeSeries">The index of the first input in the time series that this input belongs to, or this specific input, if it belongs to no time series.</param>
	/// <param name="numTimePeriods">The number of time periods in the time series that this input is a part of, or 1 if N/A.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetInputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								workbookIndex,
		int								sheetIndex,
		int								cellIndex,
		int								inputIndex,
		out int							sortedPositionInList,
		out int							startPositionInFormula,
		out int							endPositionInFormula,
		[MarshalAs(UnmanagedType.BStr)]		out string		inputName,
		out short						useDefaultName,
		out short						hasRiskCollect,
		out double						riskLock,
		out short						discreteFlag,
		out short						dateFlag,
		[MarshalAs(UnmanagedType.BStr)]		out string		category,
		[MarshalAs(UnmanagedType.BStr)]		out string		units,
		[MarshalAs(UnmanagedType.BStr)]		out string		corrId,
		[MarshalAs(UnmanagedType.BStr)]		out string		corrInstance,
		[MarshalAs(UnmanagedType.BStr)]		out string		corrColumn,
		[MarshalAs(UnmanagedType.BStr)]		out string		otherCorrelation,
		out int							firstInputInTimeSeries,
		out int							numTimePeriods);

	/// <summary>
	/// Gets NormalExcel recalc settings.
	/// </summary>
	/// <param name="hVars"></param>
	/// <returns>The current NormalExcel recalc settings.</returns>
	[SuppressUnmanagedCodeSecurity]
	internal delegate NormalExcelRecalcSettings		_GetNormalExcelRecalcSettingsNetH(
		SafeMemoryHandle			hVars);

	/// <summary>
	/// Provides information about the available inputs in the specified channel.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="numInputs">The number of input$ items with "calculate as the next recalc cycle progresses" semantics.</param>
	/// <param name="numInputsWithSavedSamples">The number of input$ items with new samples that can be saved (constant and theo dist inputs).</param>
	/// <param name="numOutputs">The number of output items. This number does not include the automatically added +/- range edge functions that Excel may have added to the list of outputs.</param>
	/// <param name="numCellRefFuncs">The number of cell reference functions like INDIRECT that can reference arbitrary range names, cells, or sheets.</param>
	/// <param name="numCellRefFuncTargets">The number of targets collectively referenced by the cell reference functions.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetNumDataNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		out int							numInputs,
		out int							numInputsWithSavedSamples,
		out int							numOutputs,
		out int							numCellRefFuncs,
		out int							numCellRefFuncTargets);

	/// <summary>
	/// Returns the number of iterations which are represented in the simulation results for sim simNum. Stratification
	/// repeats at the iteration preceding this number.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">Which sim we are interested in.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate int _GetNumItersWithDataForSimNetH(
		SafeMemoryHandle			hVars,
		int							simNum);

	/// <summary>
	/// Returns the initial number of iterations in sim simNum for which data has never been accumulated, 0 (0) if
	/// no leading iterations remain, or 0 if simNum is 0.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">Which sim we are interested in.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate int _GetNumLeadingItersForSimNetH(
		SafeMemoryHandle			hVars,
		int							simNum);

	/// <summary>
	/// Returns the number of workbooks with inputs or outputs. 
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	// ReSharper disable once BuiltInTypeReferenceStyle
	[SuppressUnmanagedCodeSecurity]
	internal delegate int _GetNumWorkbooksWithInputOrOutputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel);

	/// <summary>
	/// Provides information about a cell reference function, cycling over orderedNum such that all items are 
	/// visited in an unpredictable (platform-dependent) nonperiodic sequence in the first pass.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="orderedIndex">Number identifying which cell function touple we want information about. Caller is responsible for ensuring that this number range from 0 to one less than the number of cells returned by GetNumData, inclusive.</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the sheet.</param>
	/// <param name="cellIndex">The index of the cell.</param>
	/// <param name="cellRefFuncIndex">The index of the cell reference function.</param>
	/// <param name="startPositionInFormula">The position in the formula at which this cell reference function token begins.</param>
	/// <param name="endPositionInFormula">The position in the formula at which this cell reference function token ends.</param>
	/// <param name="tokenTypes">The token type of each target.</param>
	/// <param name="targetTypes">The type of object (workbook, workbook+sheet, or workbook+sheet+cell) this target is referencing.</param>
	/// <param name="targetIndices">The indices of the objects.</param>
	/// <param name="targetNames">The names of the objects (sans the workbook/sheet/cell prefix).</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetOrderedCellRefFuncInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								orderedIndex,
		out int							workbookIndex,
		out int							sheetIndex,
		out int							cellIndex,
		out int							cellRefFuncIndex,
		out int							startPositionInFormula,
		out int							endPositionInFormula,
		out int							tokenTypes,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I2)]	out short[]	targetTypes,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]	out int[]	targetIndices,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]	out string[]	targetNames);

	/// <summary>
	/// Provides information about a cell reference function target.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="orderedIndex">Number identifying which cell function we want information about. Caller is responsible for ensuring that this number ranges from 0 to one less than the number of cells returned by GetNumData, inclusive across this channel.</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the sheet.</param>
	/// <param name="cellIndex">The index of the cell.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetOrderedCellRefFuncTargetInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								orderedIndex,
		out int							workbookIndex,
		out int							sheetIndex,
		out int							cellIndex);

	/// <summary>
	/// Provides information about an input, cycling over orderedNum such that all items are 
	/// visited in an unpredictable (platform-dependent) nonperiodic sequence in the first pass.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="orderedIndex">Number identifying which input we want information about. Caller is responsible for ensuring that this number ranges from 0 to one less than the number of inputs returned by GetNumData, inclusive across this channel.</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the sheet.</param>
	/// <param name="cellIndex">The index of the cell.</param>
	/// <param name="inputIndex">The index of the input.</param>
	/// <param name="sortedPositionInList">Where the input would appear if the inputs were to be sorted by position.</param>
	/// <param name="startPositionInFormula">The position in the formula at which this input token begins.</param>
	/// <param name="endPositionInFormula">The position in the formula at which this input token ends.</param>
	/// <param name="inputName">The name of the input, or empty string if no name is assigned.</param>
	/// <param name="useDefaultName">If true, use default name of cell.</param>
	/// <param name="hasRiskCollect">If true, the input has a RISKCollect instruction associated with it.</param>
	/// <param name="riskLock">Nonzero if the input has requested that a sample be repeated. Value is the index of an input with a RISKLockOn event.</param>
	/// <param name="discreteFlag">If true, the input is discrete.</param>
	/// <param name="dateFlag">If true, the cell is coded to format its contents as a date.</param>
	/// <param name="category">The category of the input.</param>
	/// <param name="units">The units of the input.</param>
	/// <param name="corrId">The correlation ID of the input.</param>
	/// <param name="corrInstance">The correlation instance name of the input.</param>
	/// <param name="corrColumn">The correlation column name of the input.</param>
	/// <param name="otherCorrelation">The correlation string for an Other Theo Dist input.</param>
	/// <param name="firstInputInTimeSeries">The index of the first input in the time series that this input belongs to, or this specific input, if it belongs to no time series.</param>
	/// <param name="numTimePeriods">The number of time periods in the time series that this input is a part of, or 1 if N/A.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetOrderedInputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								orderedIndex,
		out int							workbookIndex,
		out int							sheetIndex,
		out int							cellIndex,
		out int							inputIndex,
		out int							sortedPositionInList,
		out int							startPositionInFormula,
		out int							endPositionInFormula,
		[MarshalAs(UnmanagedType.BStr)]		out string		inputName,
		out short						useDefaultName,
		out short						hasRiskCollect,
		out double						riskLock,
		out short						discreteFlag,
		out short						dateFlag,
		[MarshalAs(UnmanagedType.BStr)]		out string		category,
		[MarshalAs(UnmanagedType.BStr)]		out string		units,
		[MarshalAs(UnmanagedType.BStr)]		out string		corrId,
		[MarshalAs(UnmanagedType.BStr)]		out string		corrInstance,
		[MarshalAs(UnmanagedType.BStr)]		out string		corrColumn,
		[MarshalAs(UnmanagedType.BStr)]		out string		otherCorrelation,
		out int							firstInputInTimeSeries,
		out int							numTimePeriods);

	/// <summary>
	/// Provides information about an output, cycling over orderedNum such that all items are 
	/// visited in an unpredictable (platform-dependent) nonperiodic sequence in the first pass.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="orderedIndex">Number identifying which output we want information about. Caller is responsible for ensuring that this number ranges from 0 to one less than the number of outputs returned by GetNumData, inclusive across this channel.</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the sheet.</param>
	/// <param name="cellIndex">The index of the cell.</param>
	/// <param name="outputIndex">The index of the output.</param>
	/// <param name="startPositionInFormula">The position in the formula at which this output token begins.</param>
	/// <param name="endPositionInFormula">The position in the formula at which this output token ends.</param>
	/// <param name="isInRange">If true, the output is a member of a range.</param>
	/// <param name="isInMultiWorkbookRange">If true, the output is a member of a range that spans more than one workbook.</param>
	/// <param name="outputName">The name of the function, or empty string if no name is assigned by RISK<em>x</em>.</param>
	/// <param name="rangeName">If IsInRange is true, returns the name of the range.</param>
	/// <param name="indexInRange">If IsInRange is true, this is the index at which this cell resides in the range. Note that because the iteration direction can be set on the range, the actual index may be the reverse of the usual 1 to n.</param>
	/// <param name="useDefaultName">If true, use default name of cell.</param>
	/// <param name="units">The units associated with this item.</param>
	/// <param name="sixSigmaParams">Six sigma targets and use flags.</param>
	/// <param name="discreteFlag">If true, the output is discrete.</param>
	/// <param name="hasCustomConvergence">If true, this output has its own convergence criterion.</param>
	/// <param name="dateFlag">If true, the cell is coded to format its contents as a date.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetOrderedOutputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								orderedIndex,
		out int							workbookIndex,
		out int							sheetIndex,
		out int							cellIndex,
		out int							outputIndex,
		out int							startPositionInFormula,
		out int							endPositionInFormula,
		out short						isInRange,
		out short						isInMultiWorkbookRange,
		[MarshalAs(UnmanagedType.BStr)]		out string		outputName,
		[MarshalAs(UnmanagedType.BStr)]		out string		rangeName,
		out int							indexInRange,
		out short						useDefaultName,
		[MarshalAs(UnmanagedType.BStr)]	out string				units,
		out SixSigmaParams				sixSigmaParams,
		out short						discreteFlag,
		out short						hasCustomConvergence,
		out short						dateFlag);

	/// <summary>
	/// Provides information about an output.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the sheet.</param>
	/// <param name="cellIndex">The index of the cell.</param>
	/// <param name="outputIndex">The index of the input.</param>
	/// <param name="sortedPositionInList">Where the output would appear if the inputs were to be sorted by position.</param>
	/// <param name="startPositionInFormula">The position in the formula at which this output token begins.</param>
	/// <param name="endPositionInFormula">The position in the formula at which this output token ends.</param>
	/// <param name="isInRange">If true, the output is a member of a range.</param>
	/// <param name="isInMultiWorkbookRange">If true, the output is a member of a range that spans more than one workbook.</param>
	/// <param name="outputName">The name of the function, or empty string if no name is assigned by RISK<em>x</em>.</param>
	/// <param name="rangeName">If IsInRange is true, returns the name of the range.</param>
	/// <param name="indexInRange">If IsInRange is true, this is the index at which this cell resides in the range. Note that because the iteration direction can be set on the range, the actual index may be the reverse of the usual 1 to n.</param>
	/// <param name="useDefaultName">If true, use default name of cell.</param>
	/// <param name="units">The units associated with this item.</param>
	/// <param name="sixSigmaParams">Six sigma targets and use flags.</param>
	/// <param name="discreteFlag">If true, the output is discrete.</param>
	/// <param name="hasCustomConvergence">If true, this output has its own convergence criterion.</param>
	/// <param name="dateFlag">If true, the cell is coded to format its contents as a date.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetOutputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								workbookIndex,
		int								sheetIndex,
		int								cellIndex,
		int								outputIndex,
		out int							sortedPositionInList,
		out int							startPositionInFormula,
		out int							endPositionInFormula,
		out short						isInRange,
		out short						isInMultiWorkbookRange,
		[MarshalAs(UnmanagedType.BStr)]		out string		outputName,
		[MarshalAs(UnmanagedType.BStr)]		out string		rangeName,
		out int							indexInRange,
		out short						useDefaultName,
		[MarshalAs(UnmanagedType.BStr)]	out string				units,
		out SixSigmaParams				sixSigmaParams,
		out short						discreteFlag,
		out short						hasCustomConvergence,
		out short						dateFlag);

	/// <summary>
	/// Gets output conditional sensitivities and their p-values for the called output, on either the
	/// main simulation run (simNum &gt;= 0) or the statistics channel of the sims (simNum &lt; 0).
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">Which of the main simulation runs to get scenarios for. If &lt; 0, gets data for twos channel.</param>
	/// <param name="outputIndex">Which output to get scenarios for.</param>
	/// <param name="numBins">How many bins to use for output value segmentation. If fewer than 2, will use a sensible default value. Use 50 for half of bins above the target and half below.</param>
	/// <param name="whichStatistic">Which statistic to evaluate.</param>
	/// <param name="target">The specific target (percentile or value) for which to compute conditional sensitivities.</param>
	/// <param name="maxToReturn">Maximum number of sensitivities to return.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate byte[]					_GetOutputConditionalSensitivitiesNetH(
		SafeMemoryHandle				hVars,
		int								simNum,
		int								outputIndex,
		int								numBins,
		int								whichStatistic,
		double							target,
		int								maxToReturn);
	
	/// <summary>
	/// Gets samples that put the specified output in certain scenarios such as probability bands around
	/// target values.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">Which of the main simulation runs to get scenarios for.</param>
	/// <param name="outputIndex">Which output to get scenarios for.</param>
	/// <param name="targetsArePercentiles">If true, targetMin and targetMax are interpreted as percentile</param>
	/// <param name="targetMin">The lower bound on the value or percentile for which to find a scenario sample.</param>
	/// <param name="targetMax">The upper bound on the value or percentile for which to find a scenario sample.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate byte[]	_GetOutputScenariosNetH(
		SafeMemoryHandle		hVars,
		int						simNum,
		int						outputIndex,
		bool					targetsArePercentiles,
		double					targetMin,
		double					targetMax);

	/// <summary>
	/// Provides information about Six Sigma statistics for an output.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">Simulation of interest.</param>
	/// <param name="outputIndex">Index of the output of interest.</param>
	/// <param name="sixSigmaStatistics">The computed Six Sigma statistics.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetOutputSixSigmaStatisticsNetH(
		SafeMemoryHandle				hVars,
		int								simNum,
		int								outputIndex,
		out SixSigmaStatistics			sixSigmaStatistics);
	
	/// <summary>
	/// Returns the Spearman correlation coefficients for this output in this simulation.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">Which simulation to use.</param>
	/// <param name="outputIndex">The index of the output.</param>
	/// <param name="dataIndexList">Array of output indices whose correlation coefficients are being queried.</param>
	/// <param name="corrCoeffList">Array of correlation coefficients for the specified outputs.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void					_GetOutputSpearmanCorrelationsNetH(
		SafeMemoryHandle				hVars,
		int								simNum,
		int								outputIndex,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]			out int[]	dataIndexList,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)]			out double[]	corrCoeffList);
	
	/// <summary>
	/// Returns the stepwise regression sensitivities of an output, sorted in descending order using a method
	/// calculated from multiple runs.<br/>
	/// The returned byte array is a {sim file data block in NET format}.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">If &gt;= 0, which sim to get stepwise regression for.</param>
	/// <param name="outputIndex">The index of the output of interest.</param>
	/// <param name="orderMethod">Index into SortMethodEnum, specifying the method with which to order the resulting sensitivities, dataIndexList, and significance.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate byte[]					_GetOutputStepwiseRegressionNetH(
		SafeMemoryHandle				hVars,
		int								simNum,
		int								outputIndex,
		int								orderMethod);

	/// <summary>
	/// Provides information about what data is currently stored in the simulation results.
	/// </summary>
	/// <param name="hVars"></param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate int		_GetResultsSourceNetH(
		SafeMemoryHandle		hVars);
	
	/// <summary>
	/// Get correlations for an input or output.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="simNum">Which sim we are interested in.</param>
	/// <param name="dataType">Input or output sample?</param>
	/// <param name="dataIndex">The data index of the data item to check (data type always refers to an input or output)</param>
	/// <param name="correlationType">Linear=0, 1=Spearman, 2 = formula (prelinks)</param>
	/// <param name="dataTypeList">Specifies the input/output type. Required for correlationTypes 0 and 1 (linear and Spearman).</param>
	/// <param name="dataIndexList">Specifies the indices of the inputs/outputs. Required for correlationTypes 0 and 1 (linear and Spearman).</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate double[]	_GetSampleCorrelationsNetH(
		SafeMemoryHandle		hVars,
		int						simNum,
		SampleDataType	dataType,
		int						dataIndex,
		SampleCorrelationType	correlationType,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I2)]				SampleDataType[]	dataTypeList,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]				int[]	dataIndexList);

    /// <summary>
    /// Returns simulation data for the sim simNum.
    /// </summary>
    /// <param name="hVars">The handle of the simulation file to retrieve data from</param>
    /// <param name="simNum">Which sim we are interested in.</param>
    /// <param name="dataType">Input or Output</param>
    /// <param name="dataIndex">The data index.</param>
    /// <param name="firstIter">The first iteration slot to look at. 0 means just look at the first one.</param>
    /// <param name="lastIter">The last iteration slot to look at. 0 means all iterations as of when lastSimToWaitFor completed.</param>
    /// <param name="filter"><c>true</c> to use the report filters as set in the global settings.</param>
    /// <param name="removeErrs"><c>true</c> to exclude errors from the return values, <c>false</c> to include them.</param>
    /// <param name="sort"><c>true</c> to return data sorted into increasing order, <c>false</c> to return the data as samples.</param>
    /// <param name="numErrs">Number of iterations which did not contain valid simulation data.</param>
    /// <param name="numFiltered">Number of iterations which were filtered out.</param>
    [SuppressUnmanagedCodeSecurity]
    internal delegate double[] _GetSampleDataNetH(
       SafeMemoryHandle hVars,
       int              simNum,
       SampleDataType   dataType,
       int              dataIndex,
       int              firstIter,
       int              lastIter,
       bool             filter,
       bool             removeErrs,
       bool             sort,
       out int          numErrs,
       out int          numFiltered);

    /// <summary>
    /// Provides summary information derived from the function data of the sim simNum.
    /// </summary>
    /// <param name="hVars">The handle of the simulation file to retrieve data from</param>
    /// <param name="simNum">Which sim we are interested in.</param>
    /// <param name="dataType">Input or Output</param>
    /// <param name="dataIndex">The data index.</param>
    /// <param name="firstIter">The first iteration slot to look at. 0 means just look at the first one.</param>
    /// <param name="lastIter">The last iteration slot to look at. 0 means all iterations as of when lastSimToWaitFor completed.</param>
    /// <param name="stats">Records to hold the calculated statistics.</param>
    [SuppressUnmanagedCodeSecurity]
    internal delegate void _GetSampleStatisticsNetH(
       SafeMemoryHandle hVars,
       int              simNum,
       SampleDataType   dataType,
       int              dataIndex,
       int              firstIter,
       int              lastIter,
       out NativeStatistics stats);

    /// <summary>
    /// Computes the mode of data for the sim simNum.
    /// </summary>
    /// <param name="hVars">The handle of the simulation file to retrieve data from</param>
    /// <param name="simNum">Which sim we are interested in.</param>
    /// <param name="dataType">Input or Output</param>
    /// <param name="dataIndex">The data index.</param>
    [SuppressUnmanagedCodeSecurity]
    internal delegate double _GetSampleModeNetH(
       SafeMemoryHandle hVars,
       int              simNum,
       SampleDataType   dataType,
       int              dataIndex);

    /// <summary>
    /// Computes target statistics for the sim simNum.
    /// </summary>
    /// <param name="hVars">The handle of the simulation file to retrieve data from</param>
    /// <param name="simNum">Which sim we are interested in.</param>
    /// <param name="dataType">Input or Output</param>
    /// <param name="dataIndex">The data index.</param>
    /// <param name="firstIter">The first iteration slot to look at. 0 means just look at the first one.</param>
    /// <param name="lastIter">The last iteration slot to look at. 0 means all iterations as of when lastSimToWaitFor completed.</param>
    /// <param name="discreteFlag">true means compute probabilities for discrete data, false means continuous data.</param>
    /// <param name="x2pOrp2x">0 to compute x values from probabilities, 1 to compute probabilities from x values.</param>
    /// <param name="pToXMethod">Specifies how to compute x values from probabilities, when x2pOrp2x is 0.</param>
    /// <param name="inputValues">When x2pOrp2x is 1, the result is the probability P(x) that x &lt;= inputValue.</param>
    [SuppressUnmanagedCodeSecurity]
    internal delegate double[]		_GetSampleTargetsNetH(
		SafeMemoryHandle		hVars,
		int						simNum,
		SampleDataType	dataType,
		int						dataIndex,
		int						firstIter,
		int						lastIter,
		short					discreteFlag,
		short					x2pOrp2x,
		short					pToXMethod,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)]						double[]	inputValues);

	/// <summary>
	/// Returns whether the input or output is discrete or continuous, based on user specifications and
	/// network analysis at simulation time.
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <param name="simNum">The sim of interest.</param>
	/// <param name="dataType">The kind of data of interest (Input or Output).</param>
	/// <param name="dataIndex">The index of the data item.</param>
	/// <param name="purpose">The purpose for which the discrete property is being inspected (GRAPH or CDF).</param>
	[SuppressUnmanagedCodeSecurity]
		internal delegate bool	_GetSampleIsDiscreteNetH(
		SafeMemoryHandle		hVars,
		int						simNum,
		SampleDataType	dataType,
		int						dataIndex,
		IsDiscreteUses				purpose);

	/// <summary>
	/// Provides information about a worksheet.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="sheetIndex">The index of the worksheet within the workbook.</param>
	/// <param name="sheetName">The name of the worksheet.</param>
	/// <param name="numCellsWithInputOrOutput">The number of cells on this worksheet that have a RISK<em>x</em> statistical or output function in them.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetSheetWithInputOrOutputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								workbookIndex,
		int								sheetIndex,
		[MarshalAs(UnmanagedType.BStr)]		out string		sheetName,
		out int							numCellsWithInputOrOutput);

	/// <summary>
	/// Retrieves the App Id that was active when the simulation was started.
	/// </summary>
	/// <param name="hVars"></param>
	// ReSharper disable once BuiltInTypeReferenceStyle
	[SuppressUnmanagedCodeSecurity]
	internal delegate int _GetSimResultsAppIdNetH(
		SafeMemoryHandle				hVars);
	
	/// <summary>
	/// Gets the sim's GUID. If Guid is zero length, that indicates no GUID was
	/// present in simulation.
	/// </summary>
	/// <param name="hVars"></param>
	[SuppressUnmanagedCodeSecurity]
	// ReSharper disable once BuiltInTypeReferenceStyle
	internal delegate string _GetSimulationGuidNetH(
		SafeMemoryHandle				hVars);

	/// <summary>
	/// Provides summary run information and per-simulation run information. Use
	/// GetMostRecentSimulationResults() to determine whether run summary information is
	/// available, GetResultsStatisticsSummaryInfo() to determine the number of
	/// sims possible, GetResultsSourceInfo() to determine whether per-sim
	/// information is available, and GetSimulationParameters() to determine the number
	/// of sims completed.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="numSims">The number of simulations in the simulation.</param>
	/// <param name="itersPerSim">The number of iterations used in each simulation.</param>
	/// <param name="numStratifications">The number of stratifications used in each simulation.</param>
	/// <param name="samplingType">The type of sampling that was used (random, Latin Hypercube).</param>
	/// <param name="seed">
	/// The random number generator seed (nonzero). Use 0 to let the simulation computer the
	/// seed, or use the seed returned by the user dialog.
	/// </param>
	/// <param name="useSameRandomNumberStreamForEachSim">
	/// If true, we reinitialize the random number sequence (using the user-specified seed) for
	/// each simulation. If false, each simulation will have a unique seed that is derived from the
	/// user-specified seed.
	/// </param>
	/// <param name="rngType">Which of the supported types of random number generator is selected.</param>
	/// <param name="saveInputSamplesMode">The input save mode.</param>
	/// <param name="convergenceTestingEnabled">If true, convergence testing is on.</param>
	/// <param name="testAllOutputsForConvergence">
	/// If true, convergence testing is to be done for all outputs, except those that have a
	/// desired convergence criterion set to 0. If false, convergence criteria are tested only for
	/// specified outputs.
	/// </param>
	/// <param name="simNames">The name of each simulation.</param>
	/// <param name="simSeeds">Seed used for each individual sim (if present);.</param>
	/// <param name="numItersWithData">Lists the number of iterations stored for each simulation. Stratification is applied from this number.</param>
	/// <param name="correlationsEnabledState">Whether correlations should be used and recalculated.</param>
	/// <param name="isAdvancedAnalysis">If true, advanced analysis is turned on (see SetEnableAdvancedanalysis)</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetSimulationParametersNetH(
		SafeMemoryHandle				hVars,
		out int							numSims,
		out int							itersPerSim,
		out int							numStratifications,
		out int							samplingType,
		out int							seed,
		out int							useSameRandomNumberStreamForEachSim,
		out int							rngType,
		out int							saveInputSamplesMode,
		out bool						convergenceTestingEnabled,
		out bool						testAllOutputsForConvergence,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]			out string[] simNames,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]			out int[]	simSeeds,
		[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_I4)]			out int[]	numItersWithData,
		out int							correlationsEnabledState,
		out bool						isAdvancedAnalysis);

	/// <summary>
	/// Gets the starting and ending utc times for the simulation.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="runStartTimeUtc">The simulation start time.</param>
	/// <param name="runEndTimeUtc">The simulation end time (complete or canceled).</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void		_GetUtcSimulationTimesNetH(
		SafeMemoryHandle		hVars,
		out long				runStartTimeUtc,
		out long				runEndTimeUtc);

	/// <summary>
	/// Provides information about a workbook.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="channel">Current or base case</param>
	/// <param name="workbookIndex">The index of the workbook.</param>
	/// <param name="workbookName">The name of the workbook.</param>
	/// <param name="workbookGuid">The GUID of the workbook.</param>
	/// <param name="numSheetsWithInputOrOutput">The number of sheets on this workbook that have a RISK<em>x</em> statistical or output function in them.</param>
	// ReSharper disable once BuiltInTypeReferenceStyle
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _GetWorkbookWithInputOrOutputInfoNetH(
		SafeMemoryHandle				hVars,
		ChannelType						channel,
		int								workbookIndex,
		[MarshalAs(UnmanagedType.BStr)]		out string		workbookName,
		[MarshalAs(UnmanagedType.BStr)]		out string		workbookGuid,
		out int							numSheetsWithInputOrOutput);

	/// <summary>
	/// Loads a review file into the specified handle.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="fileName">The name of the file.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _LoadReviewFileNetH(
		SafeMemoryHandle				hVars,
		string	fileName);

	/// <summary>
	/// Returns a packed byte block describing the input at the given index. The index counts
	/// against RDK8_GetNumInputsNetH.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal delegate byte[]					_RDK8_GetInputInfoByIndexNetH(
		SafeMemoryHandle				hVars,
		int								inputIndex);
	/// <summary>
	/// Count of inputs that can be passed to RDK8_GetInputInfoByIndexNetH.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal delegate int						_RDK8_GetNumInputsNetH(
		SafeMemoryHandle				hVars);
	/// <summary>
	/// Count of outputs that can be passed to RDK8_GetOutputInfoByIndexNetH.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal delegate int						_RDK8_GetNumOutputsNetH(
		SafeMemoryHandle				hVars);
	/// <summary>
	/// Returns a packed byte block describing the output at the given index. The parameter name is
	/// used as it stands, and only the position matters to marshalling.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal delegate byte[]					_RDK8_GetOutputInfoByIndexNetH(
		SafeMemoryHandle				hVars,
		int								otuputIndex);

	/// <summary>
	/// Clears all filters.
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <param name="disableFilters">If <c>true</c> also sets a global flag to make all future GetSampleData calls act as if they were told not to apply filters</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _RSK8_ClearFiltersNetH(
		SafeMemoryHandle				hVars,
		bool							disableFilters);

	/// <summary>
	/// Enable/disables the report filters as set in the global settings
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <param name="getDisableOrEnable"><c>-1</c> to get the state, <c>0</c> to disable filters, <c>1</c> to enable filters</param>
	/// <returns>The previous state of the filter enable/disable (0/1 for disable/enabled, -1 for bad tag)</returns>
	[SuppressUnmanagedCodeSecurity]
	internal delegate short _RSK8_EnableFiltersNetH(
		SafeMemoryHandle				hVars,
		short							getDisableOrEnable);

	/// <summary>
	/// Retrieve the definition of a filter
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <param name="simNum">Which sim we are interested in.</param>
	/// <param name="dataType">Input or Output</param>
	/// <param name="dataIndex">The data index.</param>
	/// <param name="filterType">One of the filter types (RISKFILTER_NONE, RISKFILTER_INCLUDE, or RISKFILTER_EXCLUDE), or less than zero if the specified filter was not found.</param>
	/// <param name="rangeType"> The range type, if there is a current filter (one of RISKFILTER_LESSTHAN, RISKFILTER_LESSTHANOREQUALTO, RISKFILTER_EQUALTO, RISKFILTER_GREATERTHAN, RISKFILTER_GREATERTHANOREQUALTO, RISKFILTER_BETWEEN, RISKFILTER_EXTERNAL)</param>
	/// <param name="min">The min value, if there is a current filter.</param>
	/// <param name="max">A second value, if the range is external or between.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _RSK8_GetFilterDefNetH(
		SafeMemoryHandle				hVars,
		int								simNum,
		short							dataType,
		int								dataIndex,
		out short						filterType,
		out short						rangeType,
		out double						min,
		out double						max);

	/// <summary>
	/// Turn all filters into a string for display.
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate string _RSK8_GetFiltersDigestNetH(
		SafeMemoryHandle				hVars);

	/// <summary>
	/// Get the definition of a filter by its index in the filter list
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <param name="filterIndex">The index of the filter to query (0 to GetNumFilters - 1)</param>
	/// <param name="simNum">Which sim we are interested in.</param>
	/// <param name="dataType">Input or Output</param>
	/// <param name="dataIndex">The data index.</param>
	/// <param name="filterType">One of the filter types (RISKFILTER_NONE, RISKFILTER_INCLUDE, or RISKFILTER_EXCLUDE), or less than zero if the specified filter was not found.</param>
	/// <param name="valueType">The range type, if there is a current filter (one of RISKFILTER_LESSTHAN, RISKFILTER_LESSTHANOREQUALTO, RISKFILTER_EQUALTO, RISKFILTER_GREATERTHAN, RISKFILTER_GREATERTHANOREQUALTO, RISKFILTER_BETWEEN, RISKFILTER_EXTERNAL).</param>
	/// <param name="minVal">The min value, if there is a current filter.</param>
	/// <param name="maxVal">A second value, if the range is external or between.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _RSK8_GetIndexedFilterDefNetH(
		SafeMemoryHandle				hVars,
		int								filterIndex,
		out int							simNum,
		out short						dataType,
		out int							dataIndex,
		out short						filterType,
		out short						valueType,
		out double						minVal,
		out double						maxVal);

	/// <summary>
	/// Queries the number of filters defined.
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <returns>The number of defined filters.</returns>
	[SuppressUnmanagedCodeSecurity]
	internal delegate int _RSK8_GetNumFiltersNetH(
		SafeMemoryHandle				hVars);

	/// <summary>
	/// Create a filter definition
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <param name="simNum">Which sim we are interested in.</param>
	/// <param name="dataType">Input or Output</param>
	/// <param name="dataIndex">The data index.</param>
	/// <param name="filterType">One of the filter types (RISKFILTER_NONE, RISKFILTER_INCLUDE, or RISKFILTER_EXCLUDE), or RISKFILTER_NONE to delete the filter.</param>
	/// <param name="rangeType">The range type (one of RISKFILTER_LESSTHAN, RISKFILTER_LESSTHANOREQUALTO, RISKFILTER_EQUALTO, RISKFILTER_GREATERTHAN, RISKFILTER_GREATERTHANOREQUALTO, RISKFILTER_BETWEEN, RISKFILTER_EXTERNAL), or RISKFILTER_NONE to delete the filter.</param>
	/// <param name="min">The min value.</param>
	/// <param name="max">A second value, if the range is external or between.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _RSK8_SetFilterDefNetH(
		SafeMemoryHandle				hVars,
		int								simNum,
		short							dataType,
		int								dataIndex,
		short							filterType,
		short							rangeType,
		double							min,
		double							max);

	/// <summary>
	/// Create a Results snapshot object
	/// </summary>
	/// <param name="hVars">The handle of the simulation file to retrieve data from</param>
	/// <param name="dataType">The data type</param>
	/// <param name="dataIndex">The data index.</param>
	/// <param name="simNum">The simulation index.</param>
	/// <param name="firstIter">The first simulation iteration to include</param>
	/// <param name="numIters">The number of iterations to include in the snapshot</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate IntPtr _RSK8_SimResultsSnapshotCreateNetH(
		SafeMemoryHandle hVars,
		short			dataType,
		int				dataIndex,
		int				simNum,
		int				firstIter,
		int				numIters);

	/// <summary>
	/// Get the snapshot source
	/// </summary>
	/// <param name="handle">The native handle to the snapshot itself</param>
	/// <param name="hVars">The native handle to the simulation results</param>
	/// <param name="dataType">The data type</param>
	/// <param name="dataIndex">The data index</param>
	/// <param name="simNum">The simulation index</param>
	/// <param name="firstIter">The first simulation iteration to include</param>
	/// <param name="numIters">The count of iterations to include</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _RSK8_SimResultsSnapshotGetSourceNetH(
		SafeMemoryHandle	handle,
		out int				hVars,
		out short			dataType,
		out int				dataIndex,
		out int				simNum,
		out int				firstIter,
		out int				numIters);

	/// <summary>
	/// Saves the results held by the specified handle to a review file.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="fileName">The name of the file.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _SaveReviewFileNetH(
		SafeMemoryHandle				hVars,
		string	fileName);

	/// <summary>
	/// Sets NormalExcel recalc settings.
	/// </summary>
	/// <param name="hVars"></param>
	/// <param name="normalExcelRecalcSettings">The NormalExcel recalc settings to apply.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _SetNormalExcelRecalcSettingsNetH(
		SafeMemoryHandle				hVars,
		ref NormalExcelRecalcSettings	normalExcelRecalcSettings);

	/// <summary>
	/// Writes to the built-in app log.
	/// </summary>
	/// <param name="onlyIfDetailed">If true, writes only if log set to detailed level. If false, always writes.</param>
	/// <param name="line">The line to write.</param>
	[SuppressUnmanagedCodeSecurity]
	internal delegate void _WriteLogLineNet(
		bool							onlyIfDetailed,
		string							line);
	#endregion
}

#endregion //RSKLIB_Funcs
