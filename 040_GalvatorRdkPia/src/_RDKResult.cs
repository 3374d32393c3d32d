/*
 * Declares the COM interface for working with one result's data. It covers fetching values,
 * mapping between X and P, correlation and regression figures, histogram and cumulative points,
 * scenarios, a filter, and graphs. Array parameters are SAFEARRAYs passed by reference, which lets
 * the callee hand back different arrays. The filter settings pair set_ and get_ methods on shared
 * DispIds. Graph calls return late-bound IDispatch objects, and the declaration order follows the
 * vtable and must be preserved.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKResult
	/// Guid: 9A5B23C9-6CA7-11D5-92DE-000102610604
	/// </remarks>
	[ComImport, Guid("9A5B23C9-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKResult
	{
		#region Methods and Properties

		/// <summary>
		/// If removeFilteredAndErrorValues is left out, it defaults to true. The returned SAFEARRAY
		/// of doubles arrives as a managed double[].
		/// </summary>
		[DispId(0x60030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double[] GetData([In, Out] [Optional, DefaultParameterValue(true)] ref bool removeFilteredAndErrorValues);

		[DispId(0x6003000A), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double XToP([In, Out] ref double X);

		[DispId(0x6003000B), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double PToX([In, Out] ref double p);

		/// <summary>
		/// whichInput is a VARIANT, so callers can pass any value that COM can marshal.
		/// </summary>
		[DispId(0x6003000C), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double Correlation([In, Out, MarshalAs(UnmanagedType.Struct)] ref object whichInput);

		/// <summary>
		/// NumBins is a 16-bit short, and barBoundaries and barHeights are in/out arrays. Min and
		/// Max are optional VARIANTs; if left out, they reach COM as missing parameters.
		/// </summary>
		[DispId(0x6003000D), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetHistogramBars([In, Out] ref short NumBins, [In, Out] ref double[] barBoundaries, [In, Out] ref double[] barHeights, [In, Out, MarshalAs(UnmanagedType.Struct)] [Optional] ref object Min, [In, Out, MarshalAs(UnmanagedType.Struct)] [Optional] ref object Max);

		/// <summary>
		/// Has the same shape as GetHistogramBars, but takes NumPoints in place of NumBins and adds
		/// a DescendingCumulative flag that defaults to false.
		/// </summary>
		[DispId(0x6003000E), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetCumulativePoints([In, Out] ref short NumPoints, [In, Out] ref double[] xValues, [In, Out] ref double[] pValues, [In, Out, MarshalAs(UnmanagedType.Struct)] [Optional] ref object Min, [In, Out, MarshalAs(UnmanagedType.Struct)] [Optional] ref object Max, [In, Out] [Optional, DefaultParameterValue(false)] ref bool DescendingCumulative);

		/// <summary>
		/// regData is an array of RDKRegressionData structures passed by reference. inputList is an
		/// optional VARIANT, and the call returns a double.
		/// </summary>
		[DispId(0x6003000F), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double Regression([In, Out] ref RDKRegressionData[] regData, [In, Out, MarshalAs(UnmanagedType.Struct)] [Optional] ref object inputList);

		/// <summary>
		/// ScenarioData is an array of RDKScenarioData passed by reference. If the percentile
		/// bounds are left out, targetMinPercentile is 0.0 and targetMaxPercentile is 1.0.
		/// </summary>
		[DispId(0x60030010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Scenario([In, Out] ref RDKScenarioData[] ScenarioData, [In, Out] [Optional, DefaultParameterValue(0.0)] ref double targetMinPercentile, [In, Out] [Optional, DefaultParameterValue(1.0)] ref double targetMaxPercentile);

		[DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_FilterMin([In, Out] ref double p0);

		[DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double get_FilterMin();

		[DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_FilterMax([In, Out] ref double p0);

		[DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double get_FilterMax();

		/// <summary>
		/// FilterType travels as the RDKFilterType enum. It shares DispId 0x68030000 with its
		/// getter, alongside FilterMin and FilterMax on their own DispIds.
		/// </summary>
		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_FilterType([In, Out] ref RDKFilterType p0);

		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		RDKFilterType get_FilterType();

		/// <summary>
		/// The result is marshalled as IDispatch, so callers use it late-bound, for example through
		/// dynamic. overlay is passed as a SAFEARRAY of VARIANTs.
		/// </summary>
		[DispId(0x60030012), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object Graph([In, Out] ref RDKResultCurveType CurveType, [In, Out] ref object[] overlay);

		[DispId(0x60030013), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object GraphSummary();

		/// <summary>
		/// GraphType is an RDKTornadoGraphType enum, and the result is returned as IDispatch just
		/// like the other graph calls.
		/// </summary>
		[DispId(0x60030014), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object GraphTornado([In, Out] ref RDKTornadoGraphType GraphType);

		#endregion
	}
}
