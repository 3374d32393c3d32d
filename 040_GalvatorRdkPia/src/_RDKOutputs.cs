/*
 * Declares the COM collection interface for outputs. Single named outputs are added with Add and
 * groups with AddRange; the collection is emptied with Clear and walked with foreach. All calls go
 * through COM interop and bind by vtable position, so the member order must be kept.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
	/// <remarks>
	/// Interface: _RDKOutputs
	/// Guid: 9A5B23D7-6CA7-11D5-92DE-000102610604
	/// </remarks>
	[ComImport, Guid("9A5B23D7-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _RDKOutputs : IEnumerable
	{
		#region Methods and Properties

		/// <summary>
		/// OutputName is marshalled as a BSTR passed in and out by reference, and the call returns
		/// an RDKOutput interface.
		/// </summary>
		[DispId(0x60030005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		RDKOutput Add([In, Out, MarshalAs(UnmanagedType.BStr)] ref string OutputName);

		/// <summary>
		/// OutputNames is marshalled as a SAFEARRAY of BSTRs passed by reference. The result is an
		/// untyped VARIANT, which arrives as object and must be cast by the caller.
		/// </summary>
		[DispId(0x60030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object AddRange([In, Out, MarshalAs(UnmanagedType.BStr)] ref string RangeName, [In, Out] ref string[] OutputNames);

		[DispId(0x60030007), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void Clear();

		/// <summary>
		/// DispId -4 is the COM new-enum slot, and the marshaler adapts the returned IEnumVARIANT
		/// to IEnumerator.
		/// </summary>
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FHidden)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		#endregion
	}
}
