/*
 * Wraps a native context handle made by InitVarsNetH and freed by FreeVarsNetH through a
 * SafeMemoryHandle; the implicit conversion lets a LibContext be passed wherever a
 * SafeMemoryHandle is expected.
 */
using System;
using System.ComponentModel;

namespace Galvator.DT.Native
{
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class LibContext : IDisposable
	{
		public LibContext()
		{
			safeHandle = new SafeMemoryHandle(RSKLIB_Funcs.InitVarsNetH(-1), (handle) => { RSKLIB_Funcs.FreeVarsNetH(handle); });
		}
		public LibContext(int hVars)
		{
			safeHandle = new SafeMemoryHandle(RSKLIB_Funcs.InitVarsNetH(hVars), (handle) => { RSKLIB_Funcs.FreeVarsNetH(handle); });
		}
		public void Dispose()
		{
			safeHandle.Dispose();
		}
        public static implicit operator SafeMemoryHandle(LibContext libContext) { return libContext.safeHandle; }

		public int HVars
		{
			// Passes the raw pointer rather than the SafeHandle, so no reference count is taken
			// for this call.
			get { return RSKLIB_Funcs.GetVarsNetH(safeHandle.DangerousGetHandle()); }
		}

		public string Asciify()
		{
			return safeHandle.Asciify();
		}

		protected SafeMemoryHandle safeHandle;
	}
}
