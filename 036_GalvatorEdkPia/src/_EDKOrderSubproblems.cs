/*
 * Declares the COM collection interface for ordering subproblems. Add creates an
 * EDKOrderSubproblem with an optional name, and Item fetches one by a VARIANT key. Remove, Clear,
 * Count and Check act on the whole set, and foreach binds to the DispId -4 enumerator through the
 * custom marshaler.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Reflection;

    [
        ComImport,
        Guid("D743A8F3-133F-4808-9E87-BF623A779B00"),
        DefaultMember("Item"),
        TypeLibType((short) 0x10d0)
    ]
    public interface _EDKOrderSubproblems : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020003)]
        int Count();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)]
        void Clear();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        /// <summary>
        /// When IndexOrName is omitted, the short value 1 goes in the VARIANT, and DispId 0 makes
        /// Item the default member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKOrderSubproblem Item([In, Optional, DefaultParameterValue((short) 1), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 0x40), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// Name is optional and passed as a BSTR, and the new subproblem returns as a COM
        /// interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000c)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKOrderSubproblem Add([In, Optional, MarshalAs(UnmanagedType.BStr)] string Name);
    }
}
