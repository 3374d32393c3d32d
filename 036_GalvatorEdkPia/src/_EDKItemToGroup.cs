/*
 * Declares a COM interface for one item-to-group entry whose only member, Check, returns a bool
 * and may rewrite the passed ErrorReport string.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [
        ComImport,
        Guid("DDEFBEA0-8FFE-4ED4-965E-5B6F18C75ECA"),
        TypeLibType((short) 0x10d0)
    ]
    public interface _EDKItemToGroup
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000d)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
    }
}
