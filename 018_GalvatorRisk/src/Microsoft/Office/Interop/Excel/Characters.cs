/*
 * Declares an IDispatch COM interface exposing a read-only Font object and a read-write Text
 * string, each called late-bound through its DispId.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
  [Guid("00020878-0000-0000-C000-000000000046")]
  [TypeIdentifier]
  [ComImport]
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
  public interface Characters
  {
    [DispId(146)]
    Font Font { [DispId(146), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    /// <summary>
    /// Text crosses as a BSTR both ways, and the getter and setter share DispId 138.
    /// </summary>
    [DispId(138)]
    string Text { [DispId(138), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] [DispId(138)] [param: MarshalAs(UnmanagedType.BStr)] set; }
  }
}
