/*
 * Declares a COM interface for one input whose only member, Check, returns a bool and may
 * overwrite the passed ErrorReport string in place.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [
        ComImport,
        TypeLibType((short) 0x10d0),
        Guid("FB63FFA2-A485-4FAA-BD64-A1BC7559C7AF")
    ]
    public interface _EDKInput
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020010)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
    }
}
