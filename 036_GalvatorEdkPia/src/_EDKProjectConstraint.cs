/*
 * Declares a COM interface for one project constraint whose only member, Check, returns a bool and
 * may rewrite the passed ErrorReport string.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [
        ComImport,
        TypeLibType((short) 0x10d0),
        Guid("AD297439-A34A-42AF-A38F-A7129E34B8E7")
    ]
    public interface _EDKProjectConstraint
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
    }
}
