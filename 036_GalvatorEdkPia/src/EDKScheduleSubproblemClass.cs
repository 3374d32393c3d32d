/*
 * Wraps one COM schedule subproblem. Its visible members are a Check that reports through a string
 * and a parameterless test, OriginalScheduleMeetsScheduleConstraints. It also has the hidden
 * _CollectionPlusMember methods it shares with other collection members. All calls are forwarded
 * to the COM object.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.EdkPia
{
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("6CFD329B-2F49-49AE-B7C5-19777289CB83")]
	public class EDKScheduleSubproblemClass : _EDKScheduleSubproblem, EDKScheduleSubproblem, _CollectionPlusMember
	{
		/// <summary>
		/// ErrorReport is marshaled as a BSTR both ways, so the COM side can write its report into
		/// the caller's variable along with the bool result.
		/// </summary>
		[DispId(0x60030010)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), Out, In] ref string ErrorReport);
		/// <summary>
		/// Takes no arguments, so its bool answer depends only on state the COM object already
		/// holds.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x60030016)]
		public virtual extern bool OriginalScheduleMeetsScheduleConstraints();
		/// <summary>
		/// Flag 64 hides this and the other _CollectionPlusMember methods from type browsers
		/// without making them uncallable.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern void Free();
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern bool Check();
		/// <summary>
		/// The index and name only have setters here, and each passes its value by reference, so
		/// the COM side may write back into the caller's variable.
		/// </summary>
		[SpecialName]
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_Index([In, Out] ref int p0);
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[SpecialName]
		public virtual extern void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		/// <summary>
		/// FileNum is a short passed by reference, matching LoadFile's argument.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SaveFile([In, Out] ref short FileNum);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern void LoadFile([In, Out] ref short FileNum);
		/// <summary>
		/// The member to compare is marshaled as IDispatch and passed by reference.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern bool IsIdentical([MarshalAs(UnmanagedType.IDispatch), Out, In] ref object p_Member);
	}

}
