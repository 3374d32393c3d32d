/*
 * Wraps the COM collection of schedule constraints. New constraints come from one of two Add
 * methods. AddTimeBlockConstraint pairs a named task with a time block id. AddRelationalConstraint
 * pairs two named tasks. Both take an EDKScheduleConstraintType and an optional constraint name,
 * and both return the created EDKScheduleConstraint. Count, Item, Remove, Clear, Check and
 * enumeration work the same way as in the other collection wrappers. Every call is forwarded to
 * the COM object.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Reflection;

namespace Galvator.EdkPia
{
	/// <summary>
	/// ComImport with this Guid means constructing the class creates the COM object, and
	/// DefaultMember lets late-bound callers index it through Item.
	/// </summary>
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("F7E6EA2E-9A5D-4E75-8BBC-2D032533307F")]
	[DefaultMember("Item")]
	public class EDKScheduleConstraintsClass : _EDKScheduleConstraints, EDKScheduleConstraints, IEnumerable
	{
		/// <summary>
		/// TimeBlockID is boxed into a VARIANT, so its runtime type is whatever the caller passes.
		/// NameOfConstraint is the only optional argument.
		/// </summary>
		[DispId(0x60030004)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKScheduleConstraint AddTimeBlockConstraint([MarshalAs(UnmanagedType.BStr), In] string NameOfScheduleTask1, [In] EDKScheduleConstraintType ConstraintType, [MarshalAs(UnmanagedType.Struct), In] object TimeBlockID, [MarshalAs(UnmanagedType.BStr), In, Optional] string NameOfConstraint);
		/// <summary>
		/// ConstraintType relates NameOfScheduleTask1, the first task, to NameOfScheduleTask2, the
		/// second. The two names are BSTRs passed in only.
		/// </summary>
		[DispId(0x60030005)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKScheduleConstraint AddRelationalConstraint([MarshalAs(UnmanagedType.BStr), In] string NameOfScheduleTask1, [In] EDKScheduleConstraintType ConstraintType, [MarshalAs(UnmanagedType.BStr), In] string NameOfScheduleTask2, [MarshalAs(UnmanagedType.BStr), In, Optional] string NameOfConstraint);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030006)]
		public virtual extern int Count();
		/// <summary>
		/// Default member at dispatch id 0. IndexOrName is passed as a VARIANT, and when omitted it
		/// becomes the short value 1.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKScheduleConstraint Item([MarshalAs(UnmanagedType.Struct), In, Optional, DefaultParameterValue((short)1)] object IndexOrName);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030007)]
		public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030008)]
		public virtual extern void Clear();
		/// <summary>
		/// Returns a bool, and can overwrite ErrorReport because the string is marshaled both in
		/// and out.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x6003000B)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
		/// <summary>
		/// The new-enum slot -4, with the custom marshaler, turns the COM IEnumVARIANT into an
		/// IEnumerator for foreach. Flag 64 hides it from browsers.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[DispId(-4)]
		public virtual extern IEnumerator GetEnumerator();
	}

}
