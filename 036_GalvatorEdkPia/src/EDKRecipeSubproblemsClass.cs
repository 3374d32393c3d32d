/*
 * Wraps a COM collection of recipe subproblems so that managed code can count, look up, add,
 * remove, clear, check and enumerate its members. Each method is extern, and the runtime forwards
 * every call to the COM object, so the collection's contents live there and not in this class. Add
 * returns the new EDKRecipeSubproblem, and Item returns an existing one, so the caller can set it
 * up further.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Reflection;

namespace Galvator.EdkPia
{
	/// <summary>
	/// ComImport with this Guid means constructing the class asks COM to create the object.
	/// ClassInterfaceType.None exposes only the listed interfaces. DefaultMember makes Item the
	/// indexer for late-bound callers.
	/// </summary>
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("3CB11B75-879C-4E0C-8931-3BBB423D7ADA")]
	[DefaultMember("Item")]
	public class EDKRecipeSubproblemsClass : _EDKRecipeSubproblems, EDKRecipeSubproblems, IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030003)]
		public virtual extern int Count();
		/// <summary>
		/// Dispatch id 0 marks this as the default member. IndexOrName travels as a VARIANT, and if
		/// the caller leaves it out it becomes the short value 1.
		/// </summary>
		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKRecipeSubproblem Item([MarshalAs(UnmanagedType.Struct), In, Optional, DefaultParameterValue((short)1)] object IndexOrName);
		/// <summary>
		/// Dispatch id -4 is the standard new-enum slot. The custom marshaler turns the returned
		/// IEnumVARIANT into an IEnumerator, so foreach works on this class. Flag 64 hides the
		/// member from type browsers.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(-4)]
		[TypeLibFunc(64)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern IEnumerator GetEnumerator();
		[DispId(0x60030004)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
		[DispId(0x60030005)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Clear();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x6003000C)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKRecipeSubproblem Add([MarshalAs(UnmanagedType.BStr), In, Optional] string Name);
		/// <summary>
		/// ErrorReport is marshaled in and out as a BSTR, so the COM side can replace the caller's
		/// string with its report along with the bool result.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030006)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), Out, In] ref string ErrorReport);
	}

}
