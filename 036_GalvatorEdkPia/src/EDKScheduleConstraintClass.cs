/*
 * Wraps one COM schedule constraint. It joins the hidden members shared through
 * _CollectionPlusMember (free, index, name, file save and load, identity test) with a visible
 * Check that reports through a string. Every call is forwarded to the COM object, which holds the
 * state.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.EdkPia
{
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("2AE25EBC-64EF-44BE-8566-4F9B4C409F79")]
	public class EDKScheduleConstraintClass : _EDKScheduleConstraint, EDKScheduleConstraint, _CollectionPlusMember
	{
		/// <summary>
		/// Flag 64 marks this and the other _CollectionPlusMember methods as hidden from type
		/// browsers, though they can still be called.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Free();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern bool Check();
		/// <summary>
		/// The index and name only have setters here, and the value is passed by reference, so the
		/// COM side can read the caller's variable and also write back to it.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[SpecialName]
		public virtual extern void set_Index([In, Out] ref int p0);
		[SpecialName]
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		/// <summary>
		/// FileNum is a short passed by reference, the same shape as LoadFile's argument.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SaveFile([In, Out] ref short FileNum);
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void LoadFile([In, Out] ref short FileNum);
		/// <summary>
		/// p_Member is marshaled as IDispatch, so the object being compared must be reachable
		/// through that interface.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern bool IsIdentical([MarshalAs(UnmanagedType.IDispatch), In, Out] ref object p_Member);
		/// <summary>
		/// This overload has a dispatch id and, unlike the hidden parameterless Check, writes a
		/// report string back through ErrorReport.
		/// </summary>
		[DispId(0x6003000C)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
	}

}
