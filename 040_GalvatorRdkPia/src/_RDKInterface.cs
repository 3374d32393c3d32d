/*
 * Declares the COM interface with Start and ShutDown calls and with get/set pairs for convergence
 * monitoring, real-time display, update frequency and window behaviour. Each option is a get_/set_
 * method pair that shares a DispId, so C# code calls the methods directly instead of using
 * property syntax. Setters take their value by reference, following the type library signature.
 * Declaration order mirrors the vtable and must not change.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKInterface
	/// Guid: 9A5B23B3-6CA7-11D5-92DE-000102610604
	/// </remarks>
	[ComImport, Guid("9A5B23B3-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKInterface
	{
		#region Methods and Properties

		/// <summary>
		/// Both parameters are optional. When they are left out, C# takes the defaults from the
		/// DefaultParameterValue attributes: an empty string for resultAppPath and
		/// RDKInterfaceBootMode.RDKBootNormal for bootMode.
		/// </summary>
		[DispId(0x60030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Start([In, Out] [Optional, MarshalAs(UnmanagedType.BStr), DefaultParameterValue("")] ref string resultAppPath, [In, Out] [Optional, DefaultParameterValue(RDKInterfaceBootMode.RDKBootNormal)] ref RDKInterfaceBootMode bootMode);

		/// <summary>
		/// If the caller leaves out displaySavePrompt, it defaults to true.
		/// </summary>
		[DispId(0x60030007), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void ShutDown([In, Out] [Optional, DefaultParameterValue(true)] ref bool displaySavePrompt);

		[DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_MonitorConvergence();

		[DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_MonitorConvergence([In, Out] ref bool p0);

		[DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_DisplayRealTimeResults();

		[DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_DisplayRealTimeResults([In, Out] ref bool p0);

		/// <summary>
		/// RealTimeUpdateFreq is a 32-bit int on both the get and the set. Both calls share DispId
		/// 0x68030002, so COM treats them as one property.
		/// </summary>
		[DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int get_RealTimeUpdateFreq();

		[DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_RealTimeUpdateFreq([In, Out] ref int p0);

		[DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_MinimizeAtSimulationStart();

		[DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_MinimizeAtSimulationStart([In, Out] ref bool p0);

		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool get_PopupAtSimulationEnd();

		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_PopupAtSimulationEnd([In, Out] ref bool p0);

		#endregion
	}
}
