/*
 * Declares the COM interface that managed code uses to edit a list of IDs held by an unmanaged
 * object. Each member is an interop stub with no managed body, so every call goes to the COM
 * object obtained by casting to this interface's GUID. IDs travel as VARIANTs, so the COM side
 * decides which value types it accepts. Item, Count and the enumerator read the list back.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Reflection;

    /// <summary>
    /// DefaultMember names Item as the default member, which matches DispId 0 on Item below.
    /// </summary>
    [
        ComImport,
        TypeLibType((short) 0x10d0),
        DefaultMember("Item"),
        Guid("94F0918B-87A9-4333-866B-BC7CD8A18E35")
    ]
    public interface _EDKIDs : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)]
        void Clear();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)]
        void AddID([In, MarshalAs(UnmanagedType.Struct)] object Id);
        /// <summary>
        /// Both the ID and the index go as VARIANTs here, while Item and RemoveIDFromPosition take
        /// the index as a plain int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)]
        void AddIDBeforeIndex([In, MarshalAs(UnmanagedType.Struct)] object Id, [In, MarshalAs(UnmanagedType.Struct)] object Index);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020008)]
        void AddIDs([In, MarshalAs(UnmanagedType.Struct)] object ArrayOfIDs);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object Item([In] int Index);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020009)]
        int Count();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)]
        void RemoveIDFromPosition([In] int Index);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)]
        bool RemoveID([In, MarshalAs(UnmanagedType.Struct)] object Id);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000c)]
        void ReplaceIDAtPosition([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object NewID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000d)]
        bool ReplaceID([In, MarshalAs(UnmanagedType.Struct)] object Id, [In, MarshalAs(UnmanagedType.Struct)] object NewID);
        /// <summary>
        /// This hides IEnumerable.GetEnumerator, so foreach on this interface binds to the DispId
        /// -4 member, and the custom marshaler wraps the COM enumerator as an IEnumerator.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 0x40), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// ErrorReport is an in/out BSTR: the caller's string goes in, and the COM side may write a
        /// new one back next to the bool result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020012)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
    }
}
