/*
 * Declares a COM interface for one project subproblem. Check returns a bool with an in/out error
 * report. Three lookups return the task ID at a position in the current, last and best-result
 * sequences, and a final test reports on the original sequence.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [
        ComImport,
        Guid("24395AB5-C71A-4ADD-8724-8198B1F0D6AD"),
        TypeLibType((short) 0x10d0)
    ]
    public interface _EDKProjectSubproblem
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000f)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        /// <summary>
        /// AtPosition is a plain int, and the task ID comes back as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020015)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object TaskIDInCurrentSequence([In] int AtPosition);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020016)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object TaskIDInLastSequence([In] int AtPosition);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020017)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object TaskIDInBestResultSequence([In] int AtPosition);
        /// <summary>
        /// Takes no arguments and returns only a bool, so any details must come from Check's error
        /// report.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020018)]
        bool OriginalSequenceMeetsProjectConstraints();
    }
}
