/*
 * Exposes an indexed input slot of a COM object as a get_/set_ method pair that shares one DispId,
 * which is how COM joins a property's read and write into one property. The index is a 16-bit
 * short, so only values up to 32767 can be passed.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKInstance
	/// Guid: 9A5B23CD-6CA7-11D5-92DE-000102610604
	/// </remarks>
	[ComImport, Guid("9A5B23CD-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKInstance
	{
		#region Methods and Properties

		/// <summary>
		/// The input is passed as an interface pointer by reference, together with the same short
		/// index that get_Inputs takes. It is declared ahead of the getter to match the vtable slot
		/// order that binding relies on.
		/// </summary>
		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_Inputs([In, Out] ref short Index, [In, Out, MarshalAs(UnmanagedType.Interface)] ref RDKInput p1);

		[DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		RDKInput get_Inputs([In, Out] ref short Index);

		#endregion
	}
}
