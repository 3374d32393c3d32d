/*
 * Wraps the COM collection of schedule subproblems for counting, adding, looking up, removing,
 * clearing, checking and enumerating. Add takes an optional name and returns the new
 * EDKScheduleSubproblem, which the caller then fills in. Item fetches an existing member the same
 * way. Every call goes through to the COM object, so no state is kept on the managed side.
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
	/// DefaultMember makes Item the indexer for late-bound callers.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("FF20D496-6EF8-4320-B95A-D47997390F37")]
	[ComImport]
	[DefaultMember("Item")]
	public class EDKScheduleSubproblemsClass : _EDKScheduleSubproblems, EDKScheduleSubproblems, IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030003)]
		public virtual extern int Count();
		[DispId(0x60030004)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
		[DispId(0x60030005)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Clear();
		/// <summary>
		/// Returns a bool, and ErrorReport is marshaled in and out so that a report can come back
		/// in the same variable.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030006)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), Out, In] ref string ErrorReport);
		/// <summary>
		/// Dispatch id 0 makes this the default member. When IndexOrName is omitted, it is passed
		/// as the short value 1 inside a VARIANT.
		/// </summary>
		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKScheduleSubproblem Item([MarshalAs(UnmanagedType.Struct), In, Optional, DefaultParameterValue((short)1)] object IndexOrName);
		/// <summary>
		/// Slot -4 is the standard new-enum id. The custom marshaler converts the IEnumVARIANT into
		/// an IEnumerator for foreach. Flag 64 hides the method from browsers.
		/// </summary>
		[DispId(-4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern IEnumerator GetEnumerator();
		/// <summary>
		/// Name is optional and passed as a BSTR. The returned member is marshaled as an interface
		/// pointer.
		/// </summary>
		[DispId(0x6003000C)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKScheduleSubproblem Add([MarshalAs(UnmanagedType.BStr), In, Optional] string Name);
	}

}
