/*
 * Declares the COM interface that holds run settings: automatic stopping, simulation and iteration
 * counts, sampling type, seeding, sample collection, progress display and model name. Each setting
 * is a get_/set_ pair sharing one DispId, which COM uses to join a property's read and write, and
 * managed callers call the methods by name. Setters receive their value by reference, matching the
 * type library. The interface is dual and bound through vtable slots, so declaration order must
 * stay as it is.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKSettings
	/// Guid: 9841542C-406F-4AD6-A7A0-2428333F425A
	/// </remarks>
	[ComImport, Guid("9841542C-406F-4AD6-A7A0-2428333F425A"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKSettings
	{
		#region Methods and Properties

		/// <summary>
		/// AutoStopPercentageChange is a double, unlike AutoStopCheckFreq that follows it, which is
		/// an int.
		/// </summary>
		[DispId(0x6803000A), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double get_AutoStopPercentageChange();

		[DispId(0x6803000A), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_AutoStopPercentageChange([In, Out] ref double p0);

		[DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int get_AutoStopCheckFreq();

		[DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_AutoStopCheckFreq([In, Out] ref int p0);

		[DispId(0x68030008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_AutoStop();

		[DispId(0x68030008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_AutoStop([In, Out] ref bool p0);

		/// <summary>
		/// NumSimulations and NumIterations are 32-bit ints, so values above 2,147,483,647 cannot
		/// be passed.
		/// </summary>
		[DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int get_NumSimulations();

		[DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_NumSimulations([In, Out] ref int p0);

		[DispId(0x68030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int get_NumIterations();

		[DispId(0x68030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_NumIterations([In, Out] ref int p0);

		/// <summary>
		/// SamplingType travels as the RDKSamplingType enum, which COM sees as its underlying
		/// integer.
		/// </summary>
		[DispId(0x68030005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		RDKSamplingType get_SamplingType();

		[DispId(0x68030005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_SamplingType([In, Out] ref RDKSamplingType p0);

		[DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_UseDifferentSeedEachSimulation();

		[DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_UseDifferentSeedEachSimulation([In, Out] ref bool p0);

		/// <summary>
		/// Seed is an int property that is kept separate from the bool
		/// UseDifferentSeedEachSimulation.
		/// </summary>
		[DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int get_Seed();

		[DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_Seed([In, Out] ref int p0);

		[DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_CollectDistributionSamples();

		[DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_CollectDistributionSamples([In, Out] ref bool p0);

		[DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_DisplayProgressBar();

		[DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_DisplayProgressBar([In, Out] ref bool p0);

		/// <summary>
		/// The model name is marshalled as a BSTR in both directions: as the getter's return value
		/// and as the setter's ref parameter.
		/// </summary>
		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_ModelName();

		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_ModelName([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);

		#endregion
	}
}
