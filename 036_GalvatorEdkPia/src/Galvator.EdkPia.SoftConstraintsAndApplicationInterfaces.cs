/*
 * Declares the managed side of a COM type library so .NET code can create and drive the COM
 * objects behind it, with no managed method bodies. Each extern method carries InternalCall with
 * Runtime code type, so the runtime forwards every call to the COM object and marshals arguments
 * as the MarshalAs, In and Out attributes say. The classes are coclass wrappers whose Guid is the
 * CLSID used when one is created with new. The interfaces fix the COM contract: declaration order
 * gives the vtable slot, and DispId gives the late-bound member ID. The collection interfaces
 * share one shape: Count, Add, Remove, Clear, an Item default member keyed by index or name, a
 * DISPID -4 enumerator for foreach, and Check filling an error report.
 */
namespace Galvator.EdkPia
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Creating this class with new starts the COM object registered under this CLSID;
    /// ClassInterfaceType.None means no extra class interface is generated, so callers reach the
    /// object only through the interfaces listed.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("29173D40-9446-496F-823F-306AFF7021AF")]
    public class EDKSoftConstraintClass : _EDKSoftConstraint, EDKSoftConstraint, _CollectionPlusMember
    {
        /// <summary>
        /// Deviation, C1 and C2 cross as plain doubles and FunctionType as the enum's integer
        /// value; all are input only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6004000c)]
        public virtual extern void ApplyPenaltyFunction([In] double Deviation, [In] EDKPenaltyFunction FunctionType, [In] double C1, [In] double C2);
        /// <summary>
        /// Setter of a hidden property (TypeLibFunc 0x40 is the hidden flag) taking its value by
        /// ref with In and Out, so the COM side may write a new value back into the caller's
        /// variable.
        /// </summary>
        [SpecialName, TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Index([In, Out] ref int p0);
        [TypeLibFunc(0x40), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        /// <summary>
        /// FileNum is a 16-bit short passed by ref in both directions, so the caller's variable can
        /// hold a different number after SaveFile or LoadFile returns.
        /// </summary>
        [TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SaveFile([In, Out] ref short FileNum);
        [TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void LoadFile([In, Out] ref short FileNum);
        /// <summary>
        /// p_Member crosses as an IDispatch pointer and, because it is ref with In and Out, the
        /// object reference in the caller's variable may be replaced on return.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        public virtual extern bool IsIdentical([Out, MarshalAs(UnmanagedType.IDispatch), In] ref object p_Member);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        public virtual extern bool Check();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        public virtual extern void Free();
    }

    /// <summary>
    /// DefaultMember("Item") makes Item the default member, so late-bound and VB-style callers can
    /// index the collection directly; the IEnumerable implementation is backed by the DISPID -4
    /// GetEnumerator below.
    /// </summary>
    [DefaultMember("Item"), ComImport, ClassInterface(ClassInterfaceType.None), Guid("9E965ED2-54E0-4DD3-8357-5CA14A8C55ED")]
    public class EDKSoftConstraintsClass : _EDKSoftConstraints, EDKSoftConstraints, IEnumerable
    {
        /// <summary>
        /// Count is exposed as a method, not a property, so callers write Count() with parentheses.
        /// </summary>
        [DispId(0x60040003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int Count();
        /// <summary>
        /// DISPID -4 is the standard new-enum member; the custom marshaler wraps the IEnumVARIANT
        /// the COM object returns as an IEnumerator, so foreach works, but each element comes back
        /// as object and must be cast to EDKSoftConstraint.
        /// </summary>
        [TypeLibFunc(0x40), DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        /// <summary>
        /// IndexOrName is marshaled as a VARIANT (UnmanagedType.Struct), so it accepts either a
        /// number or a string name; calling Item() with no argument sends a boxed short 1.
        /// </summary>
        [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKSoftConstraint Item([Optional, MarshalAs(UnmanagedType.Struct), In, DefaultParameterValue((short)1)] object IndexOrName);
        /// <summary>
        /// Takes the same VARIANT key as Item, so an element can be removed by number or by name.
        /// </summary>
        [DispId(0x60040004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040005)]
        public virtual extern void Clear();
        /// <summary>
        /// Returns the newly added element as an interface pointer; Name is optional and crosses as
        /// a BSTR.
        /// </summary>
        [DispId(0x60040002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKSoftConstraint Add([MarshalAs(UnmanagedType.BStr), Optional, In] string Name);
    }

    /// <summary>
    /// Coclass wrapper for the stop-condition settings, reached only through its interfaces because
    /// no class interface is generated.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("AA946CAA-E94F-42AC-9C2B-7DAB73DE7EFD")]
    public class EDKStopConditionsClass : _EDKStopConditions, EDKStopConditions
    {
        /// <summary>
        /// Returns the check result as a bool and writes an error description back into ErrorReport
        /// through the ref BSTR, so pass a string variable and read it after the call.
        /// </summary>
        [DispId(0x60040010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
        [DispId(0x6004001b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Clear();
    }

    /// <summary>
    /// The Guid attribute ties this enum to its type library definition; values travel as integers,
    /// so each member's number must stay as shown.
    /// </summary>
    [Guid("F2A1312C-1E83-4BC0-B2F8-8BA5811FF29D")]
    public enum RODKStopOnConvergenceMode
    {
        RODKStopOnConvergenceActual = 1,
        /// <summary>
        /// Off has value 0, so it is the default of any uninitialized field of this enum type,
        /// whatever the declaration order.
        /// </summary>
        RODKStopOnConvergenceOff = 0,
        RODKStopOnConvergenceProjected = 2
    }

    /// <summary>
    /// TypeLibType 0x10d0 combines the hidden, dual, nonextensible and dispatchable flags; because
    /// the interface is imported, its member order defines vtable slots, so reordering members
    /// sends calls to the wrong COM method.
    /// </summary>
    [ComImport, Guid("3F21F6B6-A4A1-4D91-A52B-5F441F14E36B"), TypeLibType(0x10d0)]
    public interface _CollectionPlusMember
    {
        [DispId(0x60040002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        void Free();
        [DispId(0x60040003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        bool Check();
        /// <summary>
        /// set_Index and set_Name are hidden property setters with their own DispIds; SpecialName
        /// marks them as accessors, not ordinary methods.
        /// </summary>
        [TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030001), SpecialName]
        void set_Index([In, Out] ref int p0);
        [SpecialName, TypeLibFunc(0x40), DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_Name([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [DispId(0x60040004), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SaveFile([In, Out] ref short FileNum);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40), DispId(0x60040005)]
        void LoadFile([In, Out] ref short FileNum);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40), DispId(0x60040006)]
        bool IsIdentical([Out, In, MarshalAs(UnmanagedType.IDispatch)] ref object p_Member);
    }

    /// <summary>
    /// The interface that drives optimization on the application object; like the others, its
    /// member order must match the COM vtable.
    /// </summary>
    [Guid("92DD3C34-9950-434C-8B23-F8148E5F132A"), TypeLibType(0x10d0), ComImport]
    public interface _EDKApplication
    {
        [DispId(0x60040025), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Initialize();
        [DispId(0x60040026), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Free();
        /// <summary>
        /// C# callers that omit arguments get MeetHardConstraints false and
        /// UseAllOperatorsInSpecialMode true; these defaults are compiled into each call site, so
        /// changing them here only affects callers rebuilt afterwards.
        /// </summary>
        [DispId(0x60040029), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Optimize([In] bool MeetHardConstraints = false, [In] bool UseAllOperatorsInSpecialMode = true);
        /// <summary>
        /// Same flags and defaults as Optimize, plus another application object passed as a plain
        /// IDispatch pointer for late-bound access.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6004002b)]
        bool RODKOptimize([MarshalAs(UnmanagedType.IDispatch), In] object RDKApplicationObject, [In] bool MeetHardConstraints = false, [In] bool UseAllOperatorsInSpecialMode = true);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6004004a)]
        void ClearModel();
        [DispId(0x6004004b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SaveFile([MarshalAs(UnmanagedType.BStr), In] string FileName);
        [DispId(0x6004004c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void LoadFile([MarshalAs(UnmanagedType.BStr), In] string FileName);
        /// <summary>
        /// The argument crosses as an interface pointer of this library's application type, unlike
        /// the member-level IsIdentical, which takes a ref IDispatch.
        /// </summary>
        [TypeLibFunc(0x40), DispId(0x6004004d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool IsIdentical([MarshalAs(UnmanagedType.Interface), In] Galvator.EdkPia.EDKApplication EDKApplicationObject);
        /// <summary>
        /// On return, ErrorReport holds the text the COM side wrote through the ref BSTR, alongside
        /// the bool result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040058)]
        bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
        /// <summary>
        /// This member and the two below are hidden (flag 0x40), so type library browsers do not
        /// list them, but they can still be called.
        /// </summary>
        [TypeLibFunc(0x40), DispId(0x6004005e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool ROUpdateIterConstraintValsAndCheckIfSimulationShouldStop();
        [DispId(0x6004005f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        bool ROCheckIfConvergenceStopsSimulation();
        [TypeLibFunc(0x40), DispId(0x60040061), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void RORaiseErrorIfThereIsABooleanHardConstraint();
        /// <summary>
        /// Maps one integer error code to another; both travel as 32-bit ints.
        /// </summary>
        [DispId(0x60040064), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int ConvertErrorCode([In] int ErrorCodeToConvert);
        [DispId(0x60040065), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetOriginalSolutionToBestOne();
        /// <summary>
        /// The enum argument picks which limit is returned as an int.
        /// </summary>
        [DispId(0x60040068), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int SizeLimit([In] Galvator.EdkPia.EDKSizeLimitType SizeLimitType);
        /// <summary>
        /// Returns a VARIANT, so the result arrives as object of whatever type the COM side places
        /// in it; debugFlags is a 16-bit short.
        /// </summary>
        [TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040069)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object SetDebugFlags([In] short debugFlags);
    }

    /// <summary>
    /// Interface for a single budget subproblem; only Check is bound by name here.
    /// </summary>
    [ComImport, TypeLibType(0x10d0), Guid("ADC62035-11E8-432B-9D95-CD5A6C30175C")]
    public interface _EDKBudgetSubproblem
    {
        /// <summary>
        /// The runtime does not bind a method with this special name to a callable member; it
        /// treats it as filling vtable slots so that Check lands where the COM object exposes it,
        /// and deleting or renaming it would shift Check onto a different slot.
        /// </summary>
        [SpecialName]
        void _VtblGap7_3();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6004000e)]
        bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
    }

    /// <summary>
    /// Inheriting IEnumerable lets the DISPID -4 GetEnumerator below serve both foreach and the
    /// managed IEnumerable contract.
    /// </summary>
    [Guid("8A25883A-4538-414E-85F4-CC4BC9E91A88"), ComImport, DefaultMember("Item"), TypeLibType(0x10d0)]
    public interface _EDKBudgetSubproblems : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040003)]
        int Count();
        [DispId(0x60040004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040005)]
        void Clear();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040006)]
        bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
        /// <summary>
        /// Keyed by a VARIANT number or name; an omitted argument sends a boxed short 1, the same
        /// as the other collections.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)][return: MarshalAs(UnmanagedType.Interface)]
        Galvator.EdkPia.EDKBudgetSubproblem Item([MarshalAs(UnmanagedType.Struct), In, DefaultParameterValue((short)1), Optional] object IndexOrName);
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6004000c)][return: MarshalAs(UnmanagedType.Interface)]
        Galvator.EdkPia.EDKBudgetSubproblem Add([MarshalAs(UnmanagedType.BStr), In, Optional] string Name);
    }

    /// <summary>
    /// Grouping subproblem interface; the gap method keeps Check and the property accessors on
    /// their vtable slots.
    /// </summary>
    [Guid("09C583A9-2C05-4748-8D69-8A6CF786D7A6"), ComImport, TypeLibType(0x10d0)]
    public interface _EDKGroupingSubproblem
    {
        [SpecialName]
        void _VtblGap7_3();
        [DispId(0x60040010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
        /// <summary>
        /// The setter and getter share DispId 0x68030000, as a COM property's put and get do; the
        /// setter passes the bool by ref with In and Out, so the caller's variable may be
        /// rewritten.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030000)]
        void set_AllGroupsMustBePresentInEachSolution([In, Out] ref bool p0);
        [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        bool get_AllGroupsMustBePresentInEachSolution();
    }

    /// <summary>
    /// Same collection shape as the budget subproblems, with the element type changed to
    /// EDKGroupingSubproblem.
    /// </summary>
    [DefaultMember("Item"), Guid("B5BBC13F-BE59-4D30-8EC5-B1F7461F107D"), ComImport, TypeLibType(0x10d0)]
    public interface _EDKGroupingSubproblems : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040003)]
        int Count();
        [DispId(0x60040004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
        [DispId(0x60040005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Clear();
        [DispId(0x60040006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
        [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
        Galvator.EdkPia.EDKGroupingSubproblem Item([Optional, DefaultParameterValue((short)1), MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
        [DispId(-4), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6004000c)][return: MarshalAs(UnmanagedType.Interface)]
        Galvator.EdkPia.EDKGroupingSubproblem Add([Optional, MarshalAs(UnmanagedType.BStr), In] string Name);
    }

    /// <summary>
    /// Hard constraint interface; the gap method keeps SetReward on its vtable slot.
    /// </summary>
    [ComImport, Guid("18F18ECD-D829-4DD2-B646-D875FDEDD828"), TypeLibType(0x10d0)]
    public interface _EDKHardConstraint
    {
        [SpecialName]
        void _VtblGap7_3();
        /// <summary>
        /// Reward is passed by value as a double, input only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040017)]
        void SetReward([In] double Reward);
    }

    /// <summary>
    /// Hard constraint collection; besides the usual Add, Item, Remove and Clear, it has two checks
    /// that return whether the constraints are met.
    /// </summary>
    [TypeLibType(0x10d0), DefaultMember("Item"), ComImport, Guid("97E4A440-61DB-40FB-8CD3-DCF93092A189")]
    public interface _EDKHardConstraints : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040002)][return: MarshalAs(UnmanagedType.Interface)]
        Galvator.EdkPia.EDKHardConstraint Add([MarshalAs(UnmanagedType.BStr), In, Optional] string Name);
        [DispId(0x60040003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int Count();
        [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
        Galvator.EdkPia.EDKHardConstraint Item([Optional, DefaultParameterValue((short)1), MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
        [DispId(0x60040004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040005)]
        void Clear();
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        /// <summary>
        /// AreMet and RODKIterConstraintsAreMet return bools with no out parameters, so no error
        /// report comes back from them.
        /// </summary>
        [DispId(0x60040010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool AreMet();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040011)]
        bool RODKIterConstraintsAreMet();
    }
}
