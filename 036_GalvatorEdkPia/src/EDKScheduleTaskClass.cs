/*
 * Wraps one COM schedule task. It has the hidden _CollectionPlusMember methods (free, index, name,
 * file save and load, identity test) and a visible Check that writes a report into a string. Every
 * call is forwarded to the COM object, which keeps the task's state.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.EdkPia
{
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("D06CB228-3B75-4B58-8957-4D39323DCBDD")]
	public class EDKScheduleTaskClass : _EDKScheduleTask, EDKScheduleTask, _CollectionPlusMember
	{
		/// <summary>
		/// Flag 64 marks this and the other shared member methods as hidden from type browsers.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Free();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern bool Check();
		/// <summary>
		/// There are setters only, and the value goes by reference, so the COM side can overwrite
		/// the caller's variable.
		/// </summary>
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[SpecialName]
		public virtual extern void set_Index([In, Out] ref int p0);
		[TypeLibFunc(64)]
		[SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		/// <summary>
		/// FileNum is a short passed by reference, the same as for LoadFile.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern void SaveFile([In, Out] ref short FileNum);
		[TypeLibFunc(64)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void LoadFile([In, Out] ref short FileNum);
		/// <summary>
		/// p_Member is marshaled as IDispatch, so the object being compared has to expose that
		/// interface.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern bool IsIdentical([MarshalAs(UnmanagedType.IDispatch), Out, In] ref object p_Member);
		/// <summary>
		/// This visible overload has a dispatch id and returns its report through ErrorReport as
		/// well as returning a bool.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(0x6003000D)]
		public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), Out, In] ref string ErrorReport);
	}

}
