/*
 * Declares a COM interface for one ordering subproblem. Check returns a bool along with an in/out
 * error report. Three lookups return the item ID at a given position in the current sequence, the
 * last sequence and the best-result sequence.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [
        ComImport,
        Guid("0C878A60-243C-4ACC-B65F-6153A4928B6F"),
        TypeLibType((short) 0x10d0)
    ]
    public interface _EDKOrderSubproblem
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000e)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        /// <summary>
        /// AtPosition is a plain int, and the ID returns as a VARIANT, so its type is whatever the
        /// COM side stored.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020014)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object ItemIDInCurrentSequence([In] int AtPosition);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020015)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object ItemIDInLastSequence([In] int AtPosition);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020016)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object ItemIDInBestResultSequence([In] int AtPosition);
    }
}
