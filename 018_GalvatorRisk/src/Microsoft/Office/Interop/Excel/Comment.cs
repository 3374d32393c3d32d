/*
 * Declares an IDispatch COM interface, matched to the Excel type by its GUID, exposing a read-only
 * Shape object and a Delete method, each invoked late-bound through its DispId.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
  [Guid("00024427-0000-0000-C000-000000000046")]
  [TypeIdentifier]
  [ComImport]
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
  public interface Comment
  {
    [DispId(1582)]
    Shape Shape { [DispId(1582), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
    [DispId(117)]
    void Delete();
  }
}
