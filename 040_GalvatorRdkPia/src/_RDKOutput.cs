/*
 * Declares a COM interface with a single double-valued property that is read through get_Value and
 * written through set_Value. DispId 0 marks it as the default member, so late-bound callers that
 * read or assign the object itself reach this value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKOutput
	/// Guid: 9A5B23D5-6CA7-11D5-92DE-000102610604
	/// </remarks>
	[ComImport, Guid("9A5B23D5-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKOutput
	{
		#region Methods and Properties

		[DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_Value([In, Out] ref double p0);

		[DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		double get_Value();

		#endregion
	}
}
