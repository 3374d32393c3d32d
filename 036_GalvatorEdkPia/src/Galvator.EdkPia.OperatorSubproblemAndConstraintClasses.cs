/*
 * Declares managed wrappers for COM classes covering operator selection, order and project
 * subproblems, project constraints and recipe subproblems, plus two enums passed as settings.
 * Every method is extern with InternalCall, so no managed code runs: each call is forwarded to the
 * underlying COM object. The collection classes expose Count, Item, Add, Remove, Clear, Check and
 * an enumerator. Their Item and Add return the member interfaces that the single-item classes
 * implement. The single-item classes pair a public Check, which fills a report string, with a
 * group of hidden members.
 */
namespace Galvator.EdkPia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using System.Reflection;
    using System.Collections;
    
    
    /// <summary>
    ///Class layout for EDKOperators
    ///</summary>
    [ComImport]
    [Guid("33321647-DFAB-40A4-8887-5BC51D746D14")]
    [ClassInterface(ClassInterfaceType.None)]
    public class EDKOperatorsClass : _EDKOperators, EDKOperators
    {
        
        /// <summary>
        /// Has no managed body; the runtime routes the call to the COM object. The DispId is the
        /// identifier late-bound callers dispatch on, so changing it would break those callers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        public virtual extern void SelectAll();
        
        /// <summary>
        /// The signature carries no HRESULT, so a failing HRESULT from the COM side reaches the
        /// caller as an exception rather than a return code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809360)]
        public virtual extern void SetSelectionsToDefault();
        
        /// <summary>
        /// The operator is passed in only, and nothing is copied back. The bool result is converted
        /// from the COM boolean type by the default interface marshaling.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809364)]
        public virtual extern bool OperatorUsed([In()] EDKOperator Operator);
        
        /// <summary>
        /// Returns the double straight from the COM call, with no managed post-processing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809366)]
        public virtual extern double GetEffectiveness([In()] EDKOperator Operator);
        
        /// <summary>
        /// The returned BSTR is converted by the runtime into a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809375)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetNameFromIndex([In()] EDKOperator Op);
    }

    /// <summary>
    ///Enum definition for EDKOptimizationGoal
    ///</summary>
    [Guid("0E595019-776F-4187-AF5E-8D0D2A16BFA6")]
    public enum EDKOptimizationGoal
    {
        /// <summary>
        /// These numbers cross the COM boundary as plain integers, so renumbering any member would
        /// make managed callers and the COM side disagree on its meaning.
        /// </summary>
        EDKOptimizationGoalMinimize = 0,
        EDKOptimizationGoalMaximize = 1,
        EDKOptimizationGoalFindClosestValueTo = 2,
    }

    /// <summary>
    ///Class layout for EDKOrderSubproblem
    ///</summary>
    [ComImport]
    [Guid("2B198A96-C99D-4FD4-BCCD-EB67169C7451")]
    [ClassInterface(ClassInterfaceType.None)]
    public class EDKOrderSubproblemClass : _EDKOrderSubproblem, EDKOrderSubproblem, _CollectionPlusMember
    {
        
        /// <summary>
        /// ErrorReport is In/Out, so the caller's string goes in and the callee may overwrite it.
        /// Read it after the call together with the bool result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809358)]
        public virtual extern bool Check([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        
        /// <summary>
        /// Struct marshaling makes the result a VARIANT. The caller receives a boxed object whose
        /// runtime type is chosen by the COM side, so cast it accordingly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809364)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object ItemIDInCurrentSequence([In()] int AtPosition);
        
        /// <summary>
        /// Same VARIANT return pattern as the current-sequence lookup, indexed by the same int
        /// position argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809365)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object ItemIDInLastSequence([In()] int AtPosition);
        
        /// <summary>
        /// Follows the same VARIANT-returning pattern as the other two sequence lookups.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809366)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object ItemIDInBestResultSequence([In()] int AtPosition);
        
        /// <summary>
        /// FHidden only hides the member from type library browsers. It stays callable from managed
        /// code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void Free();
        
        /// <summary>
        /// C# overload resolution picks this parameterless Check when no argument is passed. It
        /// yields only the bool and no report text.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool Check();
        
        /// <summary>
        /// Although named like a property setter, this is declared as a method taking int by
        /// reference. The value goes in and may be written back into the caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Index([In(), Out()] ref int p0);
        
        /// <summary>
        /// Same by-reference pattern as set_Index, but the value is a BSTR string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Name([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string p0);
        
        /// <summary>
        /// FileNum is a 16-bit short passed by reference, so an int variable must be cast, and the
        /// callee may change its value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void SaveFile([In(), Out()] ref short FileNum);
        
        /// <summary>
        /// Uses the same short-by-reference convention as SaveFile.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void LoadFile([In(), Out()] ref short FileNum);
        
        /// <summary>
        /// The argument is marshaled as IDispatch, so it must be a COM object or a COM-visible
        /// managed object. Because it is passed by ref, the caller's variable may be replaced on
        /// return.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool IsIdentical([In(), Out(), MarshalAs(UnmanagedType.IDispatch)] ref object p_Member);
    }

    /// <summary>
    ///Class layout for EDKOrderSubproblems
    ///</summary>
    [ComImport]
    [DefaultMember("Item")]
    [Guid("A212675C-1F03-47B5-BEC2-33FDD1D687B7")]
    [ClassInterface(ClassInterfaceType.None)]
    public class EDKOrderSubproblemsClass : _EDKOrderSubproblems, EDKOrderSubproblems, IEnumerable
    {
        
        /// <summary>
        /// Declared as a method rather than a property, so it must be called with parentheses.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809347)]
        public virtual extern int Count();
        
        /// <summary>
        /// IndexOrName is a VARIANT, so a boxed int or a string can both be passed without
        /// overloads.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        public virtual extern void Remove([In(), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        public virtual extern void Clear();
        
        /// <summary>
        /// Validates the collection as a whole. It uses the same In/Out report convention as the
        /// member-level Check.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        public virtual extern bool Check([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        
        /// <summary>
        /// DispId 0 is the standard default-member identifier and matches DefaultMember("Item"), so
        /// late-bound callers can index the collection directly. If the argument is omitted, a
        /// short 1 is supplied, so Item() behaves like Item((short)1).
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKOrderSubproblem Item([In(), Optional(), DefaultParameterValue((short)1), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        
        /// <summary>
        /// DispId -4 is the standard new-enumerator identifier. The custom marshaler wraps the COM
        /// enumerator as an IEnumerator, so foreach works, and each element arrives as object and
        /// needs a cast.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        
        /// <summary>
        /// Name is optional. The new member is returned through its interface rather than the class
        /// type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809356)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKOrderSubproblem Add([In(), Optional(), MarshalAs(UnmanagedType.BStr)] string Name);
    }

    /// <summary>
    ///Enum definition for EDKPenaltyFunction
    ///</summary>
    [Guid("460E4ACF-4332-43EF-84E2-78B09A067AC3")]
    public enum EDKPenaltyFunction
    {
        /// <summary>
        /// Like the optimization goal values, these integers cross the COM boundary unchanged, so
        /// their numbers must stay fixed.
        /// </summary>
        EDKPenaltyFunctionExponential = 0,
        EDKPenaltyFunctionLogarithmic = 1,
        EDKPenaltyFunctionQuadratic = 2,
    }

    /// <summary>
    ///Class layout for EDKProjectConstraint
    ///</summary>
    [ComImport]
    [Guid("D1898DF0-B64D-415F-BC88-16B17A14B92D")]
    [ClassInterface(ClassInterfaceType.None)]
    public class EDKProjectConstraintClass : _EDKProjectConstraint, EDKProjectConstraint, _CollectionPlusMember
    {
        
        /// <summary>
        /// The constraint's own validation uses the In/Out report convention: check both the bool
        /// and the rewritten ErrorReport.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809354)]
        public virtual extern bool Check([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        
        /// <summary>
        /// Hidden but callable. It is distinct from the collection's Remove and Clear, which act on
        /// the container.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void Free();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool Check();
        
        /// <summary>
        /// Index is passed by reference as int, so a value the callee writes back lands in the
        /// caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Index([In(), Out()] ref int p0);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Name([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string p0);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void SaveFile([In(), Out()] ref short FileNum);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void LoadFile([In(), Out()] ref short FileNum);
        
        /// <summary>
        /// Same IDispatch-by-ref comparison as on the subproblem classes; the passed variable may
        /// be replaced.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool IsIdentical([In(), Out(), MarshalAs(UnmanagedType.IDispatch)] ref object p_Member);
    }

    /// <summary>
    ///Class layout for EDKProjectConstraints
    ///</summary>
    [ComImport]
    [DefaultMember("Item")]
    [Guid("9A8DA041-5004-4140-BE2A-355CB22A1ED1")]
    [ClassInterface(ClassInterfaceType.None)]
    public class EDKProjectConstraintsClass : _EDKProjectConstraints, EDKProjectConstraints, IEnumerable
    {
        
        /// <summary>
        /// Both task arguments are VARIANTs, so each can carry one boxed value or a managed array,
        /// which the marshaler sends as a SAFEARRAY. The constraint name may be omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKProjectConstraint Add([In(), MarshalAs(UnmanagedType.Struct)] object EarlierTaskIDsOrID, [In(), MarshalAs(UnmanagedType.Struct)] object LaterTaskIDsOrID, [In(), Optional(), MarshalAs(UnmanagedType.BStr)] string NameOfConstraint);
        
        /// <summary>
        /// DispIds are per interface and not shared across classes. For example, 1610809348 is
        /// Remove on the subproblem collections but Add here, so never copy DispIds between
        /// classes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        public virtual extern int Count();
        
        /// <summary>
        /// Same default-member setup as the subproblem collections: DispId 0 with a short 1
        /// supplied when the argument is omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKProjectConstraint Item([In(), Optional(), DefaultParameterValue((short)1), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        
        /// <summary>
        /// Accepts either a boxed index or a name, because the argument is marshaled as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        public virtual extern void Remove([In(), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809351)]
        public virtual extern void Clear();
        
        /// <summary>
        /// Collection-level validation with the same by-reference report string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809354)]
        public virtual extern bool Check([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        
        /// <summary>
        /// Enumerates through the wrapped COM enumerator, so each element comes back as object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
    }

    /// <summary>
    ///Class layout for EDKProjectSubproblem
    ///</summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("3CB5508A-3B96-477F-A9AB-6C3607A4DF0C")]
    public class EDKProjectSubproblemClass : _EDKProjectSubproblem, EDKProjectSubproblem, _CollectionPlusMember
    {
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        public virtual extern bool Check([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        
        /// <summary>
        /// Returns a VARIANT, so the task identifier arrives boxed and its type is decided by the
        /// COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809365)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object TaskIDInCurrentSequence([In()] int AtPosition);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809366)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object TaskIDInLastSequence([In()] int AtPosition);
        
        /// <summary>
        /// Same position-based VARIANT lookup, here over the best result sequence.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809367)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object TaskIDInBestResultSequence([In()] int AtPosition);
        
        /// <summary>
        /// Takes no arguments; the bool comes straight back from the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809368)]
        public virtual extern bool OriginalSequenceMeetsProjectConstraints();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void Free();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool Check();
        
        /// <summary>
        /// Index is sent by reference, so the caller's int may be updated when the call returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Index([In(), Out()] ref int p0);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Name([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string p0);
        
        /// <summary>
        /// Takes a 16-bit short by reference, like the other SaveFile and LoadFile declarations
        /// here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void SaveFile([In(), Out()] ref short FileNum);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void LoadFile([In(), Out()] ref short FileNum);
        
        /// <summary>
        /// The argument must be exposable as IDispatch. Because it is passed by ref, the caller's
        /// variable may be replaced.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool IsIdentical([In(), Out(), MarshalAs(UnmanagedType.IDispatch)] ref object p_Member);
    }

    /// <summary>
    ///Class layout for EDKProjectSubproblems
    ///</summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [DefaultMember("Item")]
    [Guid("D795674B-BBB8-40A6-AAC8-A3EBADC0FBB4")]
    public class EDKProjectSubproblemsClass : _EDKProjectSubproblems, EDKProjectSubproblems, IEnumerable
    {
        
        /// <summary>
        /// Call this method with parentheses; it is not a property.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809347)]
        public virtual extern int Count();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        public virtual extern void Remove([In(), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        public virtual extern void Clear();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        public virtual extern bool Check([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        
        /// <summary>
        /// If the argument is omitted, a short 1 is supplied, so Item() returns the same member as
        /// Item((short)1).
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKProjectSubproblem Item([In(), Optional(), DefaultParameterValue((short)1), MarshalAs(UnmanagedType.Struct)] object IndexOrName);
        
        /// <summary>
        /// The custom marshaler turns the COM enumerator into an IEnumerator, so elements must be
        /// cast from object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        
        /// <summary>
        /// The optional Name can be left out. The created member is returned as its interface type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809356)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKProjectSubproblem Add([In(), Optional(), MarshalAs(UnmanagedType.BStr)] string Name);
    }

    /// <summary>
    ///Class layout for EDKRecipeSubproblem
    ///</summary>
    [ComImport]
    [Guid("62E900FB-EA7D-48A2-BAFC-1DB14F99D73E")]
    [ClassInterface(ClassInterfaceType.None)]
    public class EDKRecipeSubproblemClass : _EDKRecipeSubproblem, EDKRecipeSubproblem, _CollectionPlusMember
    {
        
        /// <summary>
        /// Same In/Out report contract as the other member-level Check methods: read ErrorReport
        /// after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        public virtual extern bool Check([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string ErrorReport);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void Free();
        
        /// <summary>
        /// Parameterless overload that C# selects when no report variable is passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool Check();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Index([In(), Out()] ref int p0);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void set_Name([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref string p0);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void SaveFile([In(), Out()] ref short FileNum);
        
        /// <summary>
        /// Another short-by-reference parameter, so casts from int are required at call sites.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void LoadFile([In(), Out()] ref short FileNum);
        
        /// <summary>
        /// The argument is marshaled as IDispatch and passed by ref, so the callee may replace the
        /// referenced object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern bool IsIdentical([In(), Out(), MarshalAs(UnmanagedType.IDispatch)] ref object p_Member);
    }
}
