/*
 * Declares the COM collection interface for adding, enumerating and clearing instances, with every
 * call dispatched through the runtime's COM interop layer. Unlike the input collection, Add takes
 * no arguments and simply returns an RDKInstance interface. The vtable order places GetEnumerator
 * between Add and Clear, and it must stay that way for calls to reach the right slots.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKInstances
	/// Guid: 9A5B23CF-6CA7-11D5-92DE-000102610604
	/// </remarks>
	[ComImport, Guid("9A5B23CF-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKInstances : IEnumerable
	{
		#region Methods and Properties

		[DispId(0x60030004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		RDKInstance Add();

		/// <summary>
		/// Enumerates through the standard new-enum DispId -4, and the marshaler wraps the
		/// IEnumVARIANT result as a managed IEnumerator.
		/// </summary>
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FHidden)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		[DispId(0x60030005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Clear();

		#endregion
	}
}
