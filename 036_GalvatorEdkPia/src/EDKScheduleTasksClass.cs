/*
 * Wraps the COM collection of schedule tasks. Add creates a task from a required name and an
 * optional original time block id. Count, Item, Remove, Clear and Check inspect or change the
 * collection, and GetEnumerator lets foreach walk it. Each call is forwarded to the COM object,
 * and returned members come back as EDKScheduleTask interfaces.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Reflection;

namespace Galvator.EdkPia
{
	/// <summary>
	/// ComImport with this Guid means constructing the class creates the COM object. DefaultMember
	/// lets late-bound callers index it through Item.
	/// </summary>
	[Guid("E5126F28-861B-4FFF-919F-9D38F37F79DB")]
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[DefaultMember("Item")]
	public class EDKScheduleTasksClass : _EDKScheduleTasks, EDKScheduleTasks, IEnumerable
	{
		[DispId(0x60030005)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern int Count();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030006)]
		public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
		[DispId(0x60030007)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Clear();
		/// <summary>
		/// ErrorReport is marshaled both ways, so the caller's string can come back replaced along
		/// with the bool result.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030008)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), Out, In] ref string ErrorReport);
		/// <summary>
		/// Default member at dispatch id 0. When IndexOrName is omitted, it is passed as the short
		/// value 1 inside a VARIANT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EDKScheduleTask Item([MarshalAs(UnmanagedType.Struct), In, Optional, DefaultParameterValue((short)1)] object IndexOrName);
		/// <summary>
		/// Slot -4 and the custom marshaler turn the COM IEnumVARIANT into an IEnumerator for
		/// foreach. Flag 64 hides the method.
		/// </summary>
		[TypeLibFunc(64)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern IEnumerator GetEnumerator();
		/// <summary>
		/// Unlike the other Add methods, Name is required here. OriginalTimeBlockID is an optional
		/// VARIANT, so its type is whatever the caller passes.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(0x6003000E)]
		public virtual extern EDKScheduleTask Add([MarshalAs(UnmanagedType.BStr), In] string Name, [MarshalAs(UnmanagedType.Struct), In, Optional] object OriginalTimeBlockID);
	}

}
