/*
 * Declares the COM collection interface for inputs held by an unmanaged object. Add creates an
 * EDKInput from an original value and a minimum and maximum, and Item fetches one by a VARIANT
 * key. Remove, Clear, Count and Check act on the set, and enumeration runs through the DispId -4
 * member.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Reflection;

    [
        ComImport,
        TypeLibType((short) 0x10d0),
        DefaultMember("Item"),
        Guid("465A7FE3-0E1B-4CDE-B45A-614DAE987DDC")
    ]
    public interface _EDKInputs : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)]
        int Count();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)]
        void Clear();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020008)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        /// <summary>
        /// If IndexOrName is omitted, the short value 1 is sent in the VARIANT, and DispId 0 makes
        /// Item the member COM clients call by default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKInput Item([In, Optional, DefaultParameterValue((short) 1), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 0x40), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// The three doubles pass as plain values, Name is optional and goes as a BSTR, and the new
        /// input comes back as a COM interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000e)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKInput Add([In] double OriginalValue, [In] double MinValue, [In] double MaxValue, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Name);
    }
}
