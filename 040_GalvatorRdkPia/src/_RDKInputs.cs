/*
 * Declares a dual COM collection interface that managed code uses to add named inputs, clear them
 * and enumerate them. No method has a managed body, so each call crosses the runtime's COM interop
 * layer. Keep the declaration order, because calls bind to vtable slots by position rather than by
 * DispId.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKInputs
	/// Guid: 9A5B23B5-6CA7-11D5-92DE-000102610604
	/// </remarks>
	[ComImport, Guid("9A5B23B5-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKInputs : IEnumerable
	{
		#region Methods and Properties

		/// <summary>
		/// InputName travels as a BSTR by reference. DefaultDistribution is a VARIANT that may be
		/// left out; from C#, leaving it out passes Type.Missing, which COM receives as a
		/// missing-parameter marker.
		/// </summary>
		[DispId(0x60030004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		RDKInput Add([In, Out, MarshalAs(UnmanagedType.BStr)] ref string InputName, [In, Out, MarshalAs(UnmanagedType.Struct)] [Optional] ref object DefaultDistribution);

		[DispId(0x60030005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Clear();

		/// <summary>
		/// DispId -4 is the standard COM new-enum identifier. The custom marshaler wraps the
		/// returned IEnumVARIANT as an IEnumerator, and new hides IEnumerable.GetEnumerator so that
		/// foreach goes through this path.
		/// </summary>
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FHidden)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
		#endregion
	}
}
