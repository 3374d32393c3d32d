/*
 * Declares the COM collection interface for item-to-group entries. Add creates an EDKItemToGroup,
 * and Item fetches one by a VARIANT key. Remove, Clear, Count and Check act on the set held by the
 * COM object, and foreach uses the DispId -4 enumerator.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Reflection;

    [
        ComImport,
        DefaultMember("Item"),
        TypeLibType((short) 0x10d0),
        Guid("3E393D1B-D2D1-4486-B59B-FF529B03679A")
    ]
    public interface _EDKItemsToGroup : IEnumerable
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
        /// Omitting IndexOrName sends the short value 1 in the VARIANT, and DispId 0 makes this the
        /// default member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKItemToGroup Item([In, Optional, DefaultParameterValue((short) 1), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 0x40), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// Both arguments are optional, so Add can be called with neither. OriginalGroupID goes as
        /// a VARIANT and Name as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000e)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKItemToGroup Add([In, Optional, MarshalAs(UnmanagedType.BStr)] string Name, [In, Optional, MarshalAs(UnmanagedType.Struct)] object OriginalGroupID);
    }
}
