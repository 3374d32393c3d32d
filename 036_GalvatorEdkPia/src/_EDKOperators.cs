/*
 * Declares a COM interface over a set of operators. SelectAll and SetSelectionsToDefault change
 * the selection. OperatorUsed, GetEffectiveness and GetNameFromIndex each take an EDKOperator
 * value and report on that operator.
 */
namespace Galvator.EdkPia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [
        ComImport,
        Guid("DB511CE0-AE8E-4909-BC43-D971BCE8A32B"),
        TypeLibType((short) 0x10d0)
    ]
    public interface _EDKOperators
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000f)]
        void SelectAll();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020010)]
        void SetSelectionsToDefault();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020014)]
        bool OperatorUsed([In] EDKOperator Operator);
        /// <summary>
        /// The effectiveness comes back from the COM side as a double.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020016)]
        double GetEffectiveness([In] EDKOperator Operator);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001f)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetNameFromIndex([In] EDKOperator Op);
    }
}
