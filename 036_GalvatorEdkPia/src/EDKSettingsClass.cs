/*
 * Wraps the COM settings object. It can restore defaults, check the settings and report through a
 * string, and get or set the flag for displaying internal error messages. Each call is forwarded
 * to the COM object.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.EdkPia
{
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("C5D8835A-A180-47DC-917A-BF7AAA066294")]
	[ComImport]
	public class EDKSettingsClass : _EDKSettings, EDKSettings
	{
		[DispId(0x6003000B)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void RestoreDefaults();
		[DispId(0x6003000E)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
		/// <summary>
		/// The flag is passed by reference, so the COM side may write back into the caller's bool.
		/// Flag 64 hides the method from browsers.
		/// </summary>
		[TypeLibFunc(64)]
		[DispId(0x6003000F)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetDisplayInternalErrorMessages([In, Out] ref bool p_Val);
		/// <summary>
		/// Reads back the same flag that SetDisplayInternalErrorMessages sets, and is likewise
		/// hidden from browsers.
		/// </summary>
		[TypeLibFunc(64)]
		[DispId(0x60030010)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern bool GetDisplayInternalErrorMessages();
	}

}
