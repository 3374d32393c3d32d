/*
 * Declares managed proxies for COM classes and two enums. Four collection classes add, look up,
 * remove, count and enumerate members, one class keeps an ordered list of identifiers, and three
 * member classes share the _CollectionPlusMember interface. No method has a managed body: each is
 * extern with InternalCall and Runtime code type, so the CLR forwards every call to the COM object
 * whose class ID is in the type's Guid attribute. Each collection's Add and Item return its member
 * interface, which links it to its member type. The enums cross the COM boundary as plain
 * integers.
 */
namespace Galvator.EdkPia
{
  using System.Reflection;
  using System.Runtime.CompilerServices;
  using System.Runtime.InteropServices;
  using System;
  using System.Collections;
  
  
  /// <summary>
  /// Because of ComImport, creating this class with new activates the COM class whose ID is in
  /// Guid. ClassInterface None means no class interface is generated, so members are reached
  /// through the implemented interfaces. DefaultMember marks Item as the indexer-style default.
  /// </summary>
  [Guid("7F926644-3FC0-46AE-8827-E3D2E2E40AB5"), DefaultMember("Item"), ClassInterface(ClassInterfaceType.None)]
  [ComImport]
  public class EDKGroupingSubproblemsClass : _EDKGroupingSubproblems, EDKGroupingSubproblems, IEnumerable
  {
    // Methods
    [DispId(0x60030403), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern int Count();
    /// <summary>
    /// IndexOrName is marshalled as a VARIANT, so either a number or a string can be passed. How
    /// the COM server reads it is not decided here.
    /// </summary>
    [DispId(0x60030404), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
    /// <summary>
    /// The DispId values must match the server's type library, because late-bound callers dispatch
    /// by these IDs. Renumbering one sends calls to the wrong method.
    /// </summary>
    [DispId(0x60030405), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Clear();
    /// <summary>
    /// ErrorReport is an in/out BSTR passed by reference, so the server can replace the caller's
    /// string with a report while the bool carries the outcome.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030406)]
    public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
    /// <summary>
    /// DispId 0 makes Item the default dispatch member. When the caller omits the argument, the
    /// optional VARIANT defaults to the 16-bit integer 1 rather than a 32-bit int.
    /// </summary>
    [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern EDKGroupingSubproblem Item([MarshalAs(UnmanagedType.Struct), Optional, In, DefaultParameterValue((short) 1)] object IndexOrName);
    /// <summary>
    /// DispId -4 is the standard new-enumerator ID, which lets foreach over IEnumerable reach the
    /// server's enumerator. FRestricted hides it from type-library browsers.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern IEnumerator GetEnumerator();
    /// <summary>
    /// Name is optional, so Add can be called with no argument. The returned object is typed as the
    /// member interface, not the concrete class.
    /// </summary>
    [DispId(0x6003040c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern EDKGroupingSubproblem Add([MarshalAs(UnmanagedType.BStr), In, Optional] string Name);
  }
  
  /// <summary>
  /// A single hard constraint. It implements _CollectionPlusMember, the restricted contract that
  /// collection code uses on its members.
  /// </summary>
  [Guid("03875C6B-125D-4F10-8C20-2F9157CD1EA8"), ClassInterface(ClassInterfaceType.None), ComImport]
  public class EDKHardConstraintClass : _EDKHardConstraint, EDKHardConstraint, _CollectionPlusMember
  {
    // Methods
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030417)]
    public virtual extern void SetReward([In] double Reward);
    /// <summary>
    /// Free and the other FRestricted members are hidden from scripting and browsing clients but
    /// can still be called from C#. They carry no DispId attribute here.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern void Free();
    /// <summary>
    /// This parameterless Check differs from the overloads in sibling classes that take an
    /// ErrorReport; it only returns a bool.
    /// </summary>
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool Check();
    /// <summary>
    /// SpecialName and the set_ prefix make this the setter of an Index property. The value is
    /// passed by reference, so the server may write back to the caller's variable.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted), SpecialName]
    public virtual extern void set_Index([In, Out] ref int p0);
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
    public virtual extern void set_Name([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// FileNum is a 16-bit integer passed by reference to both SaveFile and LoadFile. A save
    /// followed by a load with the same number would pair the two.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern void SaveFile([In, Out] ref short FileNum);
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void LoadFile([In, Out] ref short FileNum);
    /// <summary>
    /// The other member crosses as an IDispatch reference passed in and out. A caller's variable
    /// may therefore be changed by the call.
    /// </summary>
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool IsIdentical([MarshalAs(UnmanagedType.IDispatch), Out, In] ref object p_Member);
  }
  
  /// <summary>
  /// Collection of hard constraints. Unlike the other collections, it also offers two bool queries
  /// over its members.
  /// </summary>
  [Guid("21BC079F-3C1A-41AD-8F51-9FA2B84A44EE"), ClassInterface(ClassInterfaceType.None), DefaultMember("Item"), ComImport]
  public class EDKHardConstraintsClass : _EDKHardConstraints, EDKHardConstraints, IEnumerable
  {
    // Methods
    [DispId(0x60030402), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern EDKHardConstraint Add([MarshalAs(UnmanagedType.BStr), Optional, In] string Name);
    /// <summary>
    /// Count is a method here, not a property, and is dispatched by its own ID.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030403)]
    public virtual extern int Count();
    /// <summary>
    /// As in the other collections, Item defaults to index 1 when called without an argument.
    /// </summary>
    [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern EDKHardConstraint Item([MarshalAs(UnmanagedType.Struct), Optional, In, DefaultParameterValue((short) 1)] object IndexOrName);
    [DispId(0x60030404), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
    [DispId(0x60030405), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Clear();
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern IEnumerator GetEnumerator();
    /// <summary>
    /// Returns a single bool for the whole collection. How each constraint is judged happens inside
    /// the COM server.
    /// </summary>
    [DispId(0x60030410), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool AreMet();
    /// <summary>
    /// A second bool query with its own dispatch ID, separate from AreMet. The two can be called
    /// independently.
    /// </summary>
    [DispId(0x60030411), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool RODKIterConstraintsAreMet();
  }
  
  /// <summary>
  /// Ordered list of identifiers. Items are plain VARIANTs rather than member objects, and Item
  /// takes an int position instead of an index-or-name VARIANT.
  /// </summary>
  [Guid("6FD10819-9649-4FF5-838A-A89D34B73D97"), DefaultMember("Item"), ComImport, ClassInterface(ClassInterfaceType.None)]
  public class EDKIDsClass : _EDKIDs, EDKIDs, IEnumerable
  {
    // Methods
    [DispId(0x60030404), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Clear();
    /// <summary>
    /// Id is a VARIANT, so any value type that COM can carry may be stored.
    /// </summary>
    [DispId(0x60030406), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void AddID([MarshalAs(UnmanagedType.Struct), In] object Id);
    /// <summary>
    /// Index is a VARIANT rather than an int, unlike RemoveIDFromPosition and ReplaceIDAtPosition.
    /// </summary>
    [DispId(0x60030407), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void AddIDBeforeIndex([MarshalAs(UnmanagedType.Struct), In] object Id, [MarshalAs(UnmanagedType.Struct), In] object Index);
    /// <summary>
    /// ArrayOfIDs is passed as one VARIANT, which lets a whole array go through a single call.
    /// </summary>
    [DispId(0x60030408), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void AddIDs([MarshalAs(UnmanagedType.Struct), In] object ArrayOfIDs);
    /// <summary>
    /// Returns the stored VARIANT as object. The caller must cast to the expected type.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)]
    public virtual extern object Item([In] int Index);
    [DispId(0x60030409), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern int Count();
    /// <summary>
    /// Removes by position and returns nothing. RemoveID below removes by value and reports through
    /// its bool.
    /// </summary>
    [DispId(0x6003040a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void RemoveIDFromPosition([In] int Index);
    [DispId(0x6003040b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool RemoveID([MarshalAs(UnmanagedType.Struct), In] object Id);
    /// <summary>
    /// Position-based replacement. ReplaceID below finds the old value instead and returns a bool.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003040c)]
    public virtual extern void ReplaceIDAtPosition([In] int Index, [MarshalAs(UnmanagedType.Struct), In] object NewID);
    [DispId(0x6003040d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool ReplaceID([MarshalAs(UnmanagedType.Struct), In] object Id, [MarshalAs(UnmanagedType.Struct), In] object NewID);
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4)]
    public virtual extern IEnumerator GetEnumerator();
    /// <summary>
    /// Same in/out report pattern as the collections' Check. The bool carries the result and the
    /// string can be overwritten by the server.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030412)]
    public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
  }
  
  /// <summary>
  /// A single input member. It combines a public Check with a report, from _EDKInput, and the
  /// restricted parameterless Check from _CollectionPlusMember.
  /// </summary>
  [Guid("EB1EEB3E-3668-4EE6-B92D-1E45BA8E976E"), ClassInterface(ClassInterfaceType.None), ComImport]
  public class EDKInputClass : _EDKInput, EDKInput, _CollectionPlusMember
  {
    // Methods
    [DispId(0x60030410), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
    /// <summary>
    /// Free is restricted and carries no DispId, like the other _CollectionPlusMember members in
    /// this file.
    /// </summary>
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Free();
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern bool Check();
    /// <summary>
    /// Property setter exposed as a by-reference call, matching the other member classes.
    /// </summary>
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
    public virtual extern void set_Index([In, Out] ref int p0);
    [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern void set_Name([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// SaveFile and LoadFile take the same by-reference short as in the other member classes.
    /// </summary>
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void SaveFile([In, Out] ref short FileNum);
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void LoadFile([In, Out] ref short FileNum);
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool IsIdentical([MarshalAs(UnmanagedType.IDispatch), Out, In] ref object p_Member);
  }
  
  /// <summary>
  /// Collection of inputs. Its Add takes numeric arguments besides the optional name.
  /// </summary>
  [Guid("3D1A715E-4CAE-43CE-9E7F-C5E6F517E80D"), ClassInterface(ClassInterfaceType.None), DefaultMember("Item"), ComImport]
  public class EDKInputsClass : _EDKInputs, EDKInputs, IEnumerable
  {
    // Methods
    [DispId(0x60030405), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern int Count();
    /// <summary>
    /// IndexOrName is a VARIANT, as in the other collections.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030406)]
    public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
    [DispId(0x60030407), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Clear();
    [DispId(0x60030408), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
    /// <summary>
    /// Item returns the EDKInput interface. An omitted argument becomes the short 1.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)]
    public virtual extern EDKInput Item([MarshalAs(UnmanagedType.Struct), Optional, In, DefaultParameterValue((short) 1)] object IndexOrName);
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern IEnumerator GetEnumerator();
    /// <summary>
    /// The three doubles are required and come before the optional Name, so a caller can omit only
    /// Name.
    /// </summary>
    [DispId(0x6003040e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern EDKInput Add([In] double OriginalValue, [In] double MinValue, [In] double MaxValue, [MarshalAs(UnmanagedType.BStr), Optional, In] string Name);
  }
  
  /// <summary>
  /// A single item-to-group member. It has the same restricted _CollectionPlusMember contract as
  /// the other member classes.
  /// </summary>
  [Guid("894E20E4-ED2C-422D-8DC3-F6D6AEB6BADF"), ClassInterface(ClassInterfaceType.None), ComImport]
  public class EDKItemToGroupClass : _EDKItemToGroup, EDKItemToGroup, _CollectionPlusMember
  {
    // Methods
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003040d)]
    public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Free();
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern bool Check();
    /// <summary>
    /// The index setter passes its int by reference, so the server may change the caller's
    /// variable.
    /// </summary>
    [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern void set_Index([In, Out] ref int p0);
    [SpecialName, TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void set_Name([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern void SaveFile([In, Out] ref short FileNum);
    [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void LoadFile([In, Out] ref short FileNum);
    /// <summary>
    /// Identity comparison against another member passed as IDispatch by reference.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern bool IsIdentical([MarshalAs(UnmanagedType.IDispatch), Out, In] ref object p_Member);
  }
  
  /// <summary>
  /// Collection of items to group. Its Add takes an optional group ID in addition to an optional
  /// name.
  /// </summary>
  [ComImport, Guid("BE6F494F-AFA4-4FFD-985D-57AC7FAE94C6"), ClassInterface(ClassInterfaceType.None), DefaultMember("Item")]
  public class EDKItemsToGroupClass : _EDKItemsToGroup, EDKItemsToGroup, IEnumerable
  {
    // Methods
    [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030405)]
    public virtual extern int Count();
    [DispId(0x60030406), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object IndexOrName);
    [DispId(0x60030407), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern void Clear();
    [DispId(0x60030408), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern bool Check([MarshalAs(UnmanagedType.BStr), In, Out] ref string ErrorReport);
    /// <summary>
    /// The default member returns EDKItemToGroup. The argument defaults to the short 1.
    /// </summary>
    [DispId(0), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern EDKItemToGroup Item([MarshalAs(UnmanagedType.Struct), Optional, In, DefaultParameterValue((short) 1)] object IndexOrName);
    [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
    public virtual extern IEnumerator GetEnumerator();
    /// <summary>
    /// Both parameters are optional. OriginalGroupID is a VARIANT, so it may be omitted or given
    /// any COM-compatible value.
    /// </summary>
    [DispId(0x6003040e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
    public virtual extern EDKItemToGroup Add([MarshalAs(UnmanagedType.BStr), In, Optional] string Name, [MarshalAs(UnmanagedType.Struct), In, Optional] object OriginalGroupID);
  }

  /// <summary>
  /// The Guid lets the enum map to its type-library counterpart. Values cross COM as integers.
  /// </summary>
  [Guid("0E05ED4C-8C40-4EB9-8B98-A5331D73BAD8")]
  public enum EDKMutationMode
  {
    /// <summary>
    /// Implicit value 0, which is also default(EDKMutationMode).
    /// </summary>
    EDKMutationModeNormal,
    /// <summary>
    /// Implicit value 1.
    /// </summary>
    EDKMutationModeAuto
  }
  
  /// <summary>
  /// Values are fixed explicitly from 1 to 11 with no member at 0, so default(EDKOperator) is an
  /// unnamed value. Each number must stay as is because the server receives only the integer.
  /// </summary>
  [Guid("7C37F510-77B9-4C92-B1C6-065C57680423")]
  public enum EDKOperator
  {
    /// <summary>
    /// Value 1 starts the range, so an uninitialized field holding 0 matches no operator.
    /// </summary>
    EDKOperatorDefaultParentSelection = 1,
    EDKOperatorDefaultMutation = 2,
    EDKOperatorDefaultCrossover = 3,
    EDKOperatorDefaultBacktrack = 4,
    /// <summary>
    /// Values 5 and 6 follow the four default operators, and each name keeps its own fixed number.
    /// </summary>
    EDKOperatorArithmeticCrossover = 5,
    EDKOperatorHeuristicCrossover = 6,
    EDKOperatorCauchyMutation = 7,
    EDKOperatorBoundaryMutation = 8,
    EDKOperatorNonUniformMutation = 9,
    EDKOperatorLinear = 10,
    /// <summary>
    /// Value 11 is the highest defined. Any larger integer cast to this enum names no member.
    /// </summary>
    EDKOperatorLocalSearch = 11
  }

}
