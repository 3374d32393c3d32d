/*
 * Declares the managed view of a COM distribution object; no member has a managed body, since each
 * is marked InternalCall and the runtime forwards it to the COM object. Each get_/set_ pair shares
 * one DispId and is marked SpecialName, so the two methods form a single COM property. Every
 * parameter is passed by ref with [In][Out], so the COM side may write back into the caller's
 * variables, and callers must pass assignable variables rather than literals.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
    /// <summary>
    /// The interface provides methods and properties for creating and working with probability distributions in @RISK.
    /// </summary>
    [ComImport]
    [Guid("B577755F-CE43-429B-85C7-F15B8E55384E")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FNonExtensible)]
    public interface _RDKDistribution
    {
        /// <summary>
        /// Indexed property: both accessors take the same ArgIndex, and the setter receives the new
        /// value as its second ref parameter.
        /// </summary>
        [SpecialName]
        [DispId(1745027081)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double get_Arg([In][Out] ref short ArgIndex);

        [SpecialName]
        [DispId(1745027081)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_Arg([In][Out] ref short ArgIndex, [In][Out] ref double p1);

        /// <summary>
        /// DistType is exposed as the RDKDistributionType enum, and the setter takes it by ref like
        /// every other argument here.
        /// </summary>
        [SpecialName]
        [DispId(1745027080)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        RDKDistributionType get_DistType();

        [SpecialName]
        [DispId(1745027080)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_DistType([In][Out] ref RDKDistributionType p0);

        [SpecialName]
        [DispId(1745027078)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double get_ShiftFactor();

        [SpecialName]
        [DispId(1745027078)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_ShiftFactor([In][Out] ref double p0);

        [SpecialName]
        [DispId(1745027077)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double get_TruncMin();

        [SpecialName]
        [DispId(1745027077)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_TruncMin([In][Out] ref double p0);

        [SpecialName]
        [DispId(1745027076)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double get_TruncMax();

        [SpecialName]
        [DispId(1745027076)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_TruncMax([In][Out] ref double p0);

        /// <summary>
        /// Returns a VARIANT marshaled as object, so callers must cast or test the result instead
        /// of assuming a bool.
        /// </summary>
        [DispId(1610809363)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object UsesTable([In][Out] ref short xOrP);

        [DispId(1610809364)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetValueTable([In][Out] ref short xOrP, [In][Out] ref double[] valArray);

        /// <summary>
        /// The short return value and the filled array come back separately; valArray is by ref, so
        /// the COM side can replace the array passed in.
        /// </summary>
        [DispId(1610809365)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetValueTable([In][Out] ref short xOrP, [In][Out] ref double[] valArray);

        /// <summary>
        /// PToX, XToP and XToY share a shape: each is a read-only property with one by-ref double
        /// argument and no setter.
        /// </summary>
        [SpecialName]
        [DispId(1745027075)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double get_PToX([In][Out] ref double p);

        [SpecialName]
        [DispId(1745027074)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double get_XToP([In][Out] ref double X);

        [SpecialName]
        [DispId(1745027073)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double get_XToY([In][Out] ref double X);

        /// <summary>
        /// The text crosses the boundary as a BSTR, and the setter below shares its DispId.
        /// </summary>
        [SpecialName]
        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_RiskFunction();

        [SpecialName]
        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_RiskFunction([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// distToCopy is marshaled as IDispatch, so the argument must be a COM-visible dispatch
        /// object; the result is a VARIANT typed as object.
        /// </summary>
        [DispId(1610809366)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object Copy([In][Out][MarshalAs(UnmanagedType.IDispatch)] ref object distToCopy);

        [DispId(1610809367)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Default([In][Out] ref RDKDistributionType DistType);

        [DispId(1610809368)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        double Sample();

        /// <summary>
        /// overlays goes over as a by-ref object array, and the result is an IDispatch pointer
        /// typed as plain object.
        /// </summary>
        [DispId(1610809369)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Graph([In][Out] ref RDKDistributionCurveType CurveType, [In][Out] ref object[] overlays);

        /// <summary>
        /// The setter is declared before the getter here; both share one DispId, so the order makes
        /// no difference to dispatch.
        /// </summary>
        [SpecialName]
        [DispId(1745027099)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_GraphDefaults([In][Out][MarshalAs(UnmanagedType.Interface)] ref RDKGraphDefaults p0);

        [SpecialName]
        [DispId(1745027099)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        RDKGraphDefaults get_GraphDefaults();

        /// <summary>
        /// Another set-before-get pair sharing a DispId, carrying a short value.
        /// </summary>
        [SpecialName]
        [DispId(1745027098)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_ArrayBaseOption([In][Out] ref short p0);

        [SpecialName]
        [DispId(1745027098)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short get_ArrayBaseOption();
    }
}
