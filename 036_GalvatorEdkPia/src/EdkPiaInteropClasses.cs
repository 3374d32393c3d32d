/*
 * Wires .NET delegates to a COM object's outgoing event interface, and declares managed wrappers
 * for several COM coclasses and enums. Each handler passed to add_Trial or add_NeedEvaluation gets
 * its own sink object. The sink is advised on a connection point found through the container given
 * to the provider's constructor. When the COM source calls Trial or NeedEvaluation on a sink, the
 * sink forwards the by-ref argument to its stored delegate. Removal finds the sink holding an
 * equal delegate and unadvises it by its cookie; after the last sink goes, the connection point is
 * dropped, so the next add looks it up again.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Galvator.EdkPia;   
using System.Collections.Generic;
namespace Galvator.EdkPia 
{ 
     /// <summary>
     /// Sink object handed to the COM connection point. It implements the event interface so the
     /// COM source can call into it. The provider sets only one of the two delegates on each
     /// instance, so one sink serves exactly one subscription.
     /// </summary>
     [ClassInterface(ClassInterfaceType.None)]
     sealed internal class __EDKApplication_SinkHelper : __EDKApplication
     { 
          /// <summary>
          /// Set by add_Trial and left null on sinks created for NeedEvaluation, so Trial calls on
          /// those sinks do nothing.
          /// </summary>
          public __EDKApplication_TrialEventHandler m_TrialDelegate;
          /// <summary>
          /// Set by add_NeedEvaluation and left null on sinks created for Trial, so NeedEvaluation
          /// calls on those sinks do nothing.
          /// </summary>
          public __EDKApplication_NeedEvaluationEventHandler m_NeedEvaluationDelegate;
          /// <summary>
          /// Cookie that Advise returned when this sink was connected. The remove methods pass it
          /// to Unadvise, which is the only way to disconnect this particular sink.
          /// </summary>
          public int m_dwCookie;
          /// <summary>
          /// Called by the COM source. The flag is passed by reference so a handler's change to it
          /// reaches the caller; with no Trial delegate the value goes back exactly as received.
          /// </summary>
          public void Trial(ref bool a)
          {
            if (m_TrialDelegate != null)
            {
                 m_TrialDelegate(ref a);
                 return;
            }
                 
          }

          /// <summary>
          /// Same pattern as Trial for a double. A handler may overwrite the value and the caller
          /// sees the new one; with no delegate it is left untouched.
          /// </summary>
          public void NeedEvaluation(ref double a)
            { 
            if (m_NeedEvaluationDelegate != null)
            { 
                 m_NeedEvaluationDelegate(ref a);
                 return;
            }
          }

          /// <summary>
          /// Starts with no cookie and no delegates; the provider fills these in right after
          /// Advise.
          /// </summary>
          internal __EDKApplication_SinkHelper()
          {
                 m_dwCookie = 0;  
                 m_TrialDelegate = null;
                 m_NeedEvaluationDelegate = null;
          }
    }
    
    /// <summary>
    /// Holds the connection point container, the connection point looked up on first subscription,
    /// and a list of every sink currently advised. All add and remove methods lock on the instance,
    /// so lookups, Advise/Unadvise calls and list changes for one provider do not interleave across
    /// threads.
    /// </summary>
    sealed internal class __EDKApplication_EventProvider :
        __EDKApplication_Event, IDisposable
    { 
          /// <summary>
          /// Set only by the constructor; Init depends on it to find the connection point.
          /// </summary>
          System.Runtime.InteropServices.UCOMIConnectionPointContainer m_ConnectionPointContainer;
          /// <summary>
          /// Sinks in subscription order, with both event kinds mixed in one list. It is null
          /// before the first add and again after the last sink is removed.
          /// </summary>
          System.Collections.ArrayList m_aEventSinkHelpers; 
	        /// <summary>
	        /// Null means not yet looked up or already released; the add methods treat that as the
	        /// signal to call Init.
	        /// </summary>
	        System.Runtime.InteropServices.UCOMIConnectionPoint m_ConnectionPoint;
	      
          /// <summary>
          /// Looks up the connection point for the event interface identified by the GUID below,
          /// and starts a new, empty sink list. It is called only from the add methods, under the
          /// lock, while the connection point is null; in the code shown that happens only when no
          /// sink is recorded.
          /// </summary>
          void Init()
          {
                 System.Runtime.InteropServices.UCOMIConnectionPoint tempConnectionPoint = null;
                 // The GUID is built from its 16-byte binary form; the Guid byte-array constructor
                 // requires exactly 16 bytes.
                 Guid g = new Guid(new byte[] {0x36, 0xA1, 0x84, 0x57, 0xF0, 
                                               0xAD, 0x7F, 0x47, 0xB3, 0x94, 
                                               0x36, 0x1B, 0x99, 0x58, 0xBD, 
                                               0x5C });
		         m_ConnectionPointContainer.FindConnectionPoint(ref g, out tempConnectionPoint);
		         m_ConnectionPoint = (System.Runtime.InteropServices.UCOMIConnectionPoint)tempConnectionPoint;
		         m_aEventSinkHelpers = new System.Collections.ArrayList();
          }
           
 
          /// <summary>
          /// Adds one Trial subscription. Each call creates and advises a separate sink, so adding
          /// the same handler twice yields two sinks, two cookies and two list entries. Each later
          /// remove_Trial call takes away one of them.
          /// </summary>
          public void add_Trial(__EDKApplication_TrialEventHandler handler)
          { 
                 lock (this)
                 { 
                        // The first subscription of either event kind, or the first one after
                        // everything was removed, triggers the lookup.
                        if (m_ConnectionPoint == null)
                        { 
                               Init();
                        }
                        __EDKApplication_SinkHelper helper = new __EDKApplication_SinkHelper();
                        int dwCookie = 0;
	                    // Advise runs before the sink is recorded, so if it throws, nothing is
	                    // added to the list.
	                    m_ConnectionPoint.Advise(helper, out dwCookie);
	                    // The cookie must live on the sink, because removal finds sinks by
	                    // delegate and then needs the cookie for Unadvise.
	                    helper.m_dwCookie = dwCookie;
	                    // The delegate is assigned after Advise; until then the sink ignores any
	                    // Trial call it receives.
	                    helper.m_TrialDelegate = handler;
                        m_aEventSinkHelpers.Add(helper);
                 }
          }

          /// <summary>
          /// Removes one Trial subscription whose delegate equals the handler. NeedEvaluation sinks
          /// never match because their Trial delegate is null. A handler that was never added, or a
          /// null list, makes this a silent no-op.
          /// </summary>
          public void remove_Trial(__EDKApplication_TrialEventHandler handler)
          {
                 lock (this)
                 { 
                        // The list is null when nothing was ever added or the last sink has
                        // already been removed.
                        if (m_aEventSinkHelpers == null) return;
                        // Count is captured before the loop. The loop breaks right after the one
                        // RemoveAt, so the shortened list is never indexed again.
                        int cEventSinkHelpers = m_aEventSinkHelpers.Count;
                        for (int i = 0; i < cEventSinkHelpers; i++)
                        {
                               __EDKApplication_SinkHelper helper = (__EDKApplication_SinkHelper)m_aEventSinkHelpers[i];
                               // For single-method delegates, Equals compares target and method,
                               // so a freshly built delegate over the same object and method
                               // matches the stored one.
                               if (helper.m_TrialDelegate != null && helper.m_TrialDelegate.Equals(handler))
                               { 
                                      m_aEventSinkHelpers.RemoveAt(i);
                                      // Unadvise with the cookie stored at add time disconnects
                                      // only this sink, leaving the other sinks advised.
                                      m_ConnectionPoint.Unadvise(helper.m_dwCookie); 
                                      // The count was taken before removal, so a value of 1 means
                                      // the list is now empty. Example: with one Trial and one
                                      // NeedEvaluation sink the count is 2, so removing the Trial
                                      // sink keeps the connection point for the other. With a
                                      // count of 1, both fields are released and the next add runs
                                      // Init again.
                                      if (cEventSinkHelpers <= 1)
                                      {
                                             m_ConnectionPoint = null;
                                             m_aEventSinkHelpers = null; 
                                      } 
                                      // Only the first matching sink is removed; duplicates of the
                                      // same handler stay connected.
                                      break;
                               } 
                        } 
                 }
          }

          /// <summary>
          /// Same steps as add_Trial, except the new sink carries the NeedEvaluation delegate, so
          /// it ignores Trial calls.
          /// </summary>
          public void add_NeedEvaluation(__EDKApplication_NeedEvaluationEventHandler handler)
          { 
                 lock (this)
                 { 
                        if (m_ConnectionPoint == null)
                        { 
                               Init(); 
                        } 
                        __EDKApplication_SinkHelper helper = new __EDKApplication_SinkHelper();
                        int dwCookie = 0;
	                    // Each NeedEvaluation subscription gets its own Advise connection and
	                    // cookie, just like Trial subscriptions.
	                    m_ConnectionPoint.Advise(helper, out dwCookie);
	                    helper.m_dwCookie = dwCookie;
                        helper.m_NeedEvaluationDelegate = handler;
	                    m_aEventSinkHelpers.Add(helper);
                 }
          }

          /// <summary>
          /// Mirror of remove_Trial that matches on the NeedEvaluation delegate. The release check
          /// below still counts sinks of both kinds.
          /// </summary>
          public void remove_NeedEvaluation(__EDKApplication_NeedEvaluationEventHandler handler)
          {
                 lock (this)
                 { 
                        if (m_aEventSinkHelpers == null) return;
                        int cEventSinkHelpers = m_aEventSinkHelpers.Count;
                        for (int i = 0; i < cEventSinkHelpers; i++)
                        { 
                               __EDKApplication_SinkHelper helper = (__EDKApplication_SinkHelper)m_aEventSinkHelpers[i];
                               if (helper.m_NeedEvaluationDelegate != null && helper.m_NeedEvaluationDelegate.Equals(handler))
                               {
                                      m_aEventSinkHelpers.RemoveAt(i); 
                                      m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                      // Releases the connection point only when this was the last
                                      // sink of either kind.
                                      if (cEventSinkHelpers <= 1) 
                                      {
                                             m_ConnectionPoint = null; 
                                             m_aEventSinkHelpers = null; 
                                      }
                                      break; 
                               }
                        }
                 }
          } 
          /// <summary>
          /// The cast throws InvalidCastException if the object does not implement the connection
          /// point container interface. No connection point is looked up here, only on the first
          /// add.
          /// </summary>
          public __EDKApplication_EventProvider (Object pContainer)
          {
               // We could do a QI instead 
               m_ConnectionPointContainer = (System.Runtime.InteropServices.UCOMIConnectionPointContainer)pContainer; 
          }

          #region Disposable
          public void Dispose()
          {
              // C# does not allow calling Finalize directly, so the method is found through
              // reflection with NonPublic and invoked on this instance.
              typeof(__EDKApplication_EventProvider).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
              // Tells the garbage collector not to run the finalizer later, since it was just
              // invoked here.
              GC.SuppressFinalize(this);
          }
          #endregion
    }
}

namespace Galvator.EdkPia 
{ 
    #region COM Class: CollectionPlusMemberClass 
    /// <summary> 
    /// CoClass CollectionPlusMemberClass wraps _CollectionPlusMember 
    /// </summary>
    [Guid("ADD638CC-3168-42AD-B689-811D948449AA")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class CollectionPlusMemberClass : 
        _CollectionPlusMember,
        CollectionPlusMember 
    { 
        //
        // _CollectionPlusMember Interface: 
        //
        [DispId(1610809346)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void Free();
             
        /// <summary>
        /// These members are extern with MethodCodeType.Runtime and have no managed body. The
        /// interop layer sends each call to the COM object under the given dispatch id, and FHidden
        /// marks them hidden in the type library.
        /// </summary>
        [DispId(1610809347)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Check(); 
             
        /// <summary>
        /// set_Index and set_Name use dispatch ids 1745027073 and 1745027072, outside the range of
        /// the plain methods. Their value is passed by ref with In and Out, so the COM side can
        /// write back into it.
        /// </summary>
        [DispId(1745027073)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void set_Index([In, Out] ref int p0);
             
        /// <summary>
        /// The name travels as a BSTR in both directions.
        /// </summary>
        [DispId(1745027072)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void set_Name([In, Out, MarshalAs(UnmanagedType.BStr)] ref String p0);
             
        /// <summary>
        /// FileNum is an Int16 passed by reference. These SaveFile and LoadFile take a number,
        /// unlike EDKApplicationClass's versions, which take a file name string.
        /// </summary>
        [DispId(1610809348)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void SaveFile([In, Out] ref System.Int16 FileNum);
             
        [DispId(1610809349)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void LoadFile([In, Out] ref System.Int16 FileNum);
             
        /// <summary>
        /// The member is marshalled as IDispatch, so any COM-dispatchable object can be passed, and
        /// it comes back through the same by-ref slot.
        /// </summary>
        [DispId(1610809350)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool IsIdentical([In, Out, MarshalAs(UnmanagedType.IDispatch)] ref System.Object p_Member);
    }
    #endregion

    #region COM Class: EDKApplicationClass 
    /// <summary> 
    /// CoClass EDKApplicationClass wraps _EDKApplication 
    /// </summary> 
    [ComSourceInterfaces("Galvator.EdkPia.__EDKApplication\0\0")]
    [Guid("24FF8460-316C-485C-8E00-71C943A1A7CA")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class EDKApplicationClass : 
        _EDKApplication,
        EDKApplication,
        __EDKApplication_Event 
    { 
        //
        // _EDKApplication Interface: 
        //
        [DispId(1610809381)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void Initialize();
             
        /// <summary>
        /// ComSourceInterfaces on this class names __EDKApplication, the same interface the sink
        /// helper implements, as its event source. FCanCreate marks the coclass as creatable.
        /// </summary>
        [DispId(1610809382)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void Free();
             
        /// <summary>
        /// Both parameters are Optional with DefaultParameterValue, so a caller that omits them
        /// sends false for MeetHardConstraints and true for UseAllOperatorsInSpecialMode.
        /// </summary>
        [DispId(1610809385)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Optimize([In, Optional, DefaultParameterValue(false)] bool MeetHardConstraints, [In, Optional, DefaultParameterValue(true)] bool UseAllOperatorsInSpecialMode);
             
        /// <summary>
        /// Uses the same two defaults as Optimize; the first argument is marshalled as an IDispatch
        /// pointer.
        /// </summary>
        [DispId(1610809387)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool RODKOptimize([In, MarshalAs(UnmanagedType.IDispatch)] System.Object RDKApplicationObject, [In, Optional, DefaultParameterValue(false)] bool MeetHardConstraints, [In, Optional, DefaultParameterValue(true)] bool UseAllOperatorsInSpecialMode);
             
        [DispId(1610809418)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void ClearModel();
             
        /// <summary>
        /// The file name is marshalled in only, as a BSTR.
        /// </summary>
        [DispId(1610809419)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void SaveFile([In, MarshalAs(UnmanagedType.BStr)] string FileName);
             
        /// <summary>
        /// The file name is marshalled in only, as a BSTR.
        /// </summary>
        [DispId(1610809420)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void LoadFile([In, MarshalAs(UnmanagedType.BStr)] string FileName);
             
        /// <summary>
        /// The argument is marshalled as a COM interface pointer of type EDKApplication rather than
        /// as IDispatch.
        /// </summary>
        [DispId(1610809421)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool IsIdentical([In, MarshalAs(UnmanagedType.Interface)] EDKApplication EDKApplicationObject);
             
        /// <summary>
        /// ErrorReport is an In/Out BSTR, so the COM side can replace the string the caller passed.
        /// </summary>
        [DispId(1610809432)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref String ErrorReport);
             
        [DispId(1610809438)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool ROUpdateIterConstraintValsAndCheckIfSimulationShouldStop();
             
        [DispId(1610809439)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool ROCheckIfConvergenceStopsSimulation();
             
        [DispId(1610809441)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void RORaiseErrorIfThereIsABooleanHardConstraint();
             
        /// <summary>
        /// Takes a plain int and returns an Int32, both passed by value.
        /// </summary>
        [DispId(1610809444)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern System.Int32 ConvertErrorCode([In] int ErrorCodeToConvert);
             
        [DispId(1610809445)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void SetOriginalSolutionToBestOne();
             
        /// <summary>
        /// The enum argument crosses as its underlying integer value.
        /// </summary>
        [DispId(1610809448)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern System.Int32 SizeLimit([In] EDKSizeLimitType SizeLimitType);
             
        /// <summary>
        /// For an object, the Struct marshalling means the return comes back as a VARIANT converted
        /// to a managed object.
        /// </summary>
        [DispId(1610809449)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern System.Object SetDebugFlags([In] System.Int16 debugFlags);
    }
    #endregion

    #region COM Class: EDKBudgetSubproblemClass 
    /// <summary> 
    /// CoClass EDKBudgetSubproblemClass wraps _EDKBudgetSubproblem 
    /// </summary> 
    [Guid("47EAF992-BE9F-4839-B5A7-7E3EC920EC1A")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class EDKBudgetSubproblemClass : 
        _EDKBudgetSubproblem,
        EDKBudgetSubproblem,
        _CollectionPlusMember 
    { 
        //
        // _EDKBudgetSubproblem Interface: 
        //
        [DispId(1610809358)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref String ErrorReport);
             
        //
        // _CollectionPlusMember Interface: 
        //
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void Free(); 
             
        /// <summary>
        /// Check() and Check(ref String) both exist on this class because they come from two
        /// interfaces; C# tells them apart by their parameter lists.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Check(); 
             
        /// <summary>
        /// The index is passed by reference, In and Out.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void set_Index([In, Out] ref int p0);
             
        /// <summary>
        /// The name travels as a BSTR by reference, In and Out.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void set_Name([In, Out, MarshalAs(UnmanagedType.BStr)] ref String p0);
             
        /// <summary>
        /// Takes a numeric FileNum by reference, like the CollectionPlusMemberClass version.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void SaveFile([In, Out] ref System.Int16 FileNum);
             
        /// <summary>
        /// Takes a numeric FileNum by reference, like SaveFile.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void LoadFile([In, Out] ref System.Int16 FileNum);
             
        /// <summary>
        /// The member is marshalled as IDispatch by reference.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool IsIdentical([In, Out, MarshalAs(UnmanagedType.IDispatch)] ref System.Object p_Member);
    }
    #endregion

    #region COM Class: EDKBudgetSubproblemsClass 
    /// <summary> 
    /// CoClass EDKBudgetSubproblemsClass wraps _EDKBudgetSubproblems 
    /// </summary> 
    [Guid("9C9BF31D-A7FE-41E5-9E31-0164C2AD980F")]
    [ClassInterface(ClassInterfaceType.None)]
    [DefaultMember("Item")]
    [ComImport]
    public class EDKBudgetSubproblemsClass : 
        _EDKBudgetSubproblems,
        EDKBudgetSubproblems,
        IEnumerable
    { 
        //
        // _EDKBudgetSubproblems Interface: 
        //
        [DispId(1610809347)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern int Count(); 
             
        /// <summary>
        /// IndexOrName is marshalled as a VARIANT, so its COM type follows the runtime type of the
        /// object passed.
        /// </summary>
        [DispId(1610809348)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void Remove([In, MarshalAs(UnmanagedType.Struct)] System.Object IndexOrName);
             
        /// <summary>
        /// Takes no arguments and returns nothing; its effect is entirely on the COM side.
        /// </summary>
        [DispId(1610809349)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void Clear(); 
             
        /// <summary>
        /// ErrorReport is an In/Out BSTR that the COM side may overwrite.
        /// </summary>
        [DispId(1610809350)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref String ErrorReport);
             
        /// <summary>
        /// Dispatch id 0 is the default member, matching DefaultMember("Item") on the class. If the
        /// argument is omitted, Int16 value 1 is sent as the VARIANT.
        /// </summary>
        [DispId(0)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKBudgetSubproblem Item([In, Optional, DefaultParameterValue((System.Int16)1), MarshalAs(UnmanagedType.Struct)] System.Object IndexOrName);
             
        // Note: the id of this interface is special, as it indicates that the interface is a collection! 
        [DispId(-4)] 
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
             
        /// <summary>
        /// The optional name is marshalled as a BSTR, and the result comes back as an
        /// EDKBudgetSubproblem interface.
        /// </summary>
        [DispId(1610809356)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern EDKBudgetSubproblem Add([In, Optional, MarshalAs(UnmanagedType.BStr)] System.String Name);
    }
    #endregion

    #region COM Class: EDKGroupingSubproblemClass 
    /// <summary> 
    /// CoClass EDKGroupingSubproblemClass wraps _EDKGroupingSubproblem 
    /// </summary> 
    [Guid("7194144E-835E-4E49-B4E3-B83EADAAE81E")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class EDKGroupingSubproblemClass : 
        _EDKGroupingSubproblem,
        EDKGroupingSubproblem,
        _CollectionPlusMember 
    { 
        //
        // _EDKGroupingSubproblem Interface: 
        //
        [DispId(1610809360)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Check([In, Out, MarshalAs(UnmanagedType.BStr)] ref String ErrorReport);
             
        /// <summary>
        /// The setter and getter share dispatch id 1745027072 and form the put and get halves of
        /// one COM property.
        /// </summary>
        [DispId(1745027072)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void set_AllGroupsMustBePresentInEachSolution([In, Out] ref bool p0);
             
        /// <summary>
        /// Getter half of the property above; it returns the value as a bool.
        /// </summary>
        [DispId(1745027072)] 
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool get_AllGroupsMustBePresentInEachSolution();
             
        //
        // _CollectionPlusMember Interface: 
        //
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void Free(); 
             
        /// <summary>
        /// As on the other collection members, Check() sits beside Check(ref String) as an overload
        /// from the second interface.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool Check(); 
             
        /// <summary>
        /// The index is passed by reference, In and Out.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void set_Index([In, Out] ref int p0);
             
        /// <summary>
        /// The name is passed as a BSTR by reference.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void set_Name([In, Out, MarshalAs(UnmanagedType.BStr)] ref String p0);
             
        /// <summary>
        /// FileNum is an Int16 passed by reference.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void SaveFile([In, Out] ref System.Int16 FileNum);
             
        /// <summary>
        /// FileNum is an Int16 passed by reference.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern void LoadFile([In, Out] ref System.Int16 FileNum);
             
        /// <summary>
        /// The member is passed as IDispatch by reference.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] 
        public virtual extern bool IsIdentical([In, Out, MarshalAs(UnmanagedType.IDispatch)] ref System.Object p_Member);
    }
    #endregion

    #region ENUM: EDKDuplicatePopulationMemberMode 
    /// <summary> 
    /// ENUM EDKDuplicatePopulationMemberMode wraps duplicatepopulationmembermode 
    /// </summary> 
    [Guid("F4DBCF4F-DEC5-4A0B-A2D8-1DBCA5756233")]
    public enum EDKDuplicatePopulationMemberMode 
    { 
             /// <summary>
             /// Value 0, the default value of an uninitialized field of this enum type.
             /// </summary>
             EDKConcurrentDuplicatesNotAllowed = 0,
             
             /// <summary>
             /// Value 1; these two members are the only values defined.
             /// </summary>
             EDKConcurrentDuplicatesAllowed = 1,
    }
    #endregion

    #region ENUM: EDKErr 
    /// <summary> 
    /// ENUM EDKErr wraps EDKErr 
    /// </summary> 
    [Guid("71F48B67-9B1B-41B2-9CB0-AD0D511A223A")]
    public enum EDKErr 
    { 
             /// <summary>
             /// Codes run without gaps from 27300 to 27343, one per member, so a raw integer in
             /// that range maps to exactly one name.
             /// </summary>
             EDKErrLoadLibraryFailed = 27300,
             
             EDKErrInvalidPropertyValue = 27301,
             
             EDKErrAppNotInitialized = 27302,
             
             EDKErrDuplicateName = 27303,
             
             EDKErrInvalidName = 27304,
             
             EDKErrIndexOutOfRange = 27305,
             
             EDKErrAvailableOnlyDuringOptimization = 27306,
             
             EDKErrCannotOptimizeWithInvalidModel = 27307,
             
             EDKErrAllConstraintValuesNeedToBeSet = 27308,
             
             EDKErrInvalidMethodParameter = 27309,
             
             EDKErrInvalidScheduleConstraintSpecification = 27310,
             
             EDKErrPropertyReadOnlyDuringOptimization = 27311,
             
             EDKErrMethodNotAvailableDuringOptimization = 27312,
             
             EDKErrStopConditionsBecameInvalid = 27313,
             
             EDKErrMaxSubproblemsLimit = 27314,
             
             EDKErrMaxElementsInSubproblemLimit = 27315,
             
             EDKErrMaxElementsInAllSubproblemsLimit = 27316,
             
             EDKErrFileWriteError = 27317,
             
             EDKErrFileReadError = 27318,
             
             EDKErrEvlibInitError = 27319,
             
             EDKErrHardConstraintsMissing = 27320,
             
             EDKErrDoubleIsNotANumber = 27321,
             
             EDKErrNotAvailableForIterationConstraints = 27322,
             
             EDKErrNotAvailableForSimulationConstraints = 27323,
             
             EDKErrFailureToSetAllIterationConstraints = 27324,
             
             EDKErrIterationConstraintsOnlyApplyInRODKMode = 27325,
             
             EDKErrChangeOfHardConstraintValueType = 27326,
             
             EDKErrFailureLoadingRsklib = 27327,
             
             EDKErrAvailableOnlyDuringNeedEvaluationEvent = 27328,
             
             EDKErrAvailableOnlyDuringIterationEvent = 27329,
             
             EDKErrNeedDeviationsForHardConstraints = 27330,
             
             EDKErrInvalidVariantSubtype = 27331,
             
             EDKErrArrayRequired = 27332,
             
             EDKErrNonEmptyArrayRequired = 27333,
             
             EDKErrSingleDimensionalArrayRequired = 27334,
             
             EDKErrSomeArrayMembersHaveInvalidTypes = 27335,
             
             EDKErrInternalEDKError = 27336,
             
             EDKErrPathNotFound = 27337,
             
             EDKErrRODKOnlyOneSimulationPerTrialAllowed = 27338,
             
             EDKErrMethodPreconditionsNotMet = 27339,
             
             EDKErrInvalidRODKOptimizeParameter = 27340,
             
             EDKErrMismatchOfRODKComponentVersions = 27341,
             
             EDKErrFailureToAuthorizeNewEDKApplication = 27342,
             
             /// <summary>
             /// Highest code in the enum; a value above 27343 has no named member.
             /// </summary>
             EDKErrAppAlreadyInitialized = 27343,
    }
    #endregion
} 
