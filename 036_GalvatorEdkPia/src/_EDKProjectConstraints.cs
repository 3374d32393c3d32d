/*
 * Declares the COM collection interface for project constraints. Add links earlier tasks to later
 * tasks, and Item and Remove take a VARIANT key. Count, Clear and Check act on the set held by the
 * COM object, and foreach binds to the DispId -4 enumerator through the custom marshaler.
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
        Guid("8C322159-7652-40EB-AF23-F27F7E7C21F7"),
        TypeLibType((short) 0x10d0)
    ]
    public interface _EDKProjectConstraints : IEnumerable
    {
        /// <summary>
        /// Both task arguments are VARIANTs, so their content is whatever the COM side accepts, and
        /// only the constraint name may be left out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKProjectConstraint Add([In, MarshalAs(UnmanagedType.Struct)] object EarlierTaskIDsOrID, [In, MarshalAs(UnmanagedType.Struct)] object LaterTaskIDsOrID, [In, Optional, MarshalAs(UnmanagedType.BStr)] string NameOfConstraint);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)]
        int Count();
        /// <summary>
        /// Omitting IndexOrName sends the short value 1 in the VARIANT, and DispId 0 makes this the
        /// default member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EDKProjectConstraint Item([In, Optional, DefaultParameterValue((short) 1), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)]
        void Clear();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)]
        bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 0x40), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    }
}
