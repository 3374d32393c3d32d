/*
 * Owns a native pointer and releases it by calling the delegate given at construction, so each
 * wrapper decides which native free function runs.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ConstrainedExecution;

namespace Galvator.DT.Native
{
	public sealed class SafeMemoryHandle : SafeHandle
	{
		// Do not provide a finalizer - SafeHandle's critical finalizer will
		// call ReleaseHandle for you.

		private Action<IntPtr> FreeMethod;

		public SafeMemoryHandle(IntPtr handle, Action<IntPtr> FreeMethod)
			: base (handle, true)
		{
			this.FreeMethod = FreeMethod;
		}

		/// <summary>
		/// Zero counts as invalid, so the runtime skips ReleaseHandle for a null pointer.
		/// </summary>
		public override bool IsInvalid
		{
			[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
			[PrePrepareMethod]
			get { return this.handle == IntPtr.Zero; }
		}

		[ReliabilityContract(Consistency.WillNotCorruptState, Cer.MayFail)]
		[PrePrepareMethod]
		override protected bool ReleaseHandle()
		{
			FreeMethod(handle);
			return true;
		}

		public string Asciify()
		{
			return (handle.ToInt64()).ToString();
		}
	}
}
