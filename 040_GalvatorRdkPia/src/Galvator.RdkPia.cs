/*
 * Connects events from a COM simulation object to .NET delegates, and declares the COM class whose
 * methods are called through COM interop. Each add_ method on the event provider builds one sink
 * helper and registers it with the container's connection point through Advise. It then stores the
 * returned cookie on that helper and keeps the helper in a shared list. The COM side calls the
 * helper's interface methods, which forward to the single delegate that helper holds. Each remove_
 * method finds the first helper holding an equal delegate, drops it from the list and calls
 * Unadvise with its cookie. The connection point and list are created on the first add and cleared
 * when the last helper goes, all under a lock on the provider.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

/// Assembly Galvator.RdkPia, Version=4.1.2.0

namespace Galvator.RdkPia
{
    /// <summary>
    /// Receives calls from the connection point by implementing __RDKApplication. Each instance
    /// serves one subscription, so the provider sets at most one of its four delegate fields. Calls
    /// for the other three events then find null and do nothing.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    internal sealed class __RDKApplication_SinkHelper : __RDKApplication
    {
        /// <summary>
        /// The delegate fields are public so the provider can assign them after Advise has
        /// returned.
        /// </summary>
        public __RDKApplication_SimShouldStartEventHandler m_SimShouldStartDelegate;
        public __RDKApplication_IterationEventHandler m_IterationDelegate;
        public __RDKApplication_SimulationEndEventHandler m_SimulationEndDelegate;
        public __RDKApplication_SimulationStartEventHandler m_SimulationStartDelegate;
        /// <summary>
        /// Cookie returned by Advise for this helper; the provider passes it back to Unadvise when
        /// the subscription is removed.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Forwards only when a delegate is attached, since a helper made for another event has
        /// this field null.
        /// </summary>
        public void SimShouldStart()
        {
            if (m_SimShouldStartDelegate != null)
                m_SimShouldStartDelegate();
        }

        /// <summary>
        /// The ref arguments pass straight to the delegate, so any value the handler writes into a,
        /// b or c goes back to the COM caller.
        /// </summary>
        public void Iteration(ref int a, ref int b, ref bool c)
        {
            if (m_IterationDelegate != null)
                m_IterationDelegate(ref a, ref b, ref c);
        }

        public void SimulationEnd(ref int a)
        {
            if (m_SimulationEndDelegate != null)
                m_SimulationEndDelegate(ref a);
        }

        public void SimulationStart(ref int a, ref string b, ref bool c)
        {
            if (m_SimulationStartDelegate != null)
                m_SimulationStartDelegate(ref a, ref b, ref c);
        }

        /// <summary>
        /// Starts with cookie 0 and no delegates; the provider fills in the cookie and one delegate
        /// after a successful Advise.
        /// </summary>
        internal __RDKApplication_SinkHelper() : base()
        {
            this.m_dwCookie = 0;
            this.m_SimShouldStartDelegate = null;
            this.m_IterationDelegate = null;
            this.m_SimulationEndDelegate = null;
            this.m_SimulationStartDelegate = null;
        }
    }

    /// <summary>
    /// Implements the event interface by managing connection-point subscriptions on the container
    /// given to the constructor. Every add and remove locks this instance, which keeps setup, the
    /// helper list and teardown consistent with each other.
    /// </summary>
    internal sealed class __RDKApplication_EventProvider : __RDKApplication_Event, IDisposable
    {
        /// <summary>
        /// Cast from the constructor's argument and used only by Init to find the connection point.
        /// </summary>
        private System.Runtime.InteropServices.UCOMIConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per live subscription across all four events; it is null before
        /// the first add and after the last remove.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// A null value means not connected; each add_ method checks it to decide whether Init must
        /// run first.
        /// </summary>
        private System.Runtime.InteropServices.UCOMIConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Asks the container for the connection point of the source interface whose IID is built
        /// from the bytes below, and starts an empty helper list. The add_ methods call it while
        /// holding the lock, whenever m_ConnectionPoint is null.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.UCOMIConnectionPoint tp = null;
            Guid g = new Guid(new byte[] { 0xf0, 0x20, 0x50, 0xf6, 0x3f, 0x8d, 0x14, 0x40, 0x92, 0x1b, 0x8f, 0xfe, 0x5d, 0xab, 0xd2, 0xa8 });
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out tp);
            m_ConnectionPoint = (System.Runtime.InteropServices.UCOMIConnectionPoint)tp;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Each call makes a new helper and a new Advise connection, even for a delegate already
        /// added. Adding the same delegate twice therefore gives two callbacks per event and needs
        /// two removes.
        /// </summary>
        public void add_SimShouldStart(__RDKApplication_SimShouldStartEventHandler NewDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __RDKApplication_SinkHelper sinkHelper = new __RDKApplication_SinkHelper();
                int cookie = 0;
                // If Advise throws, the helper never reaches the list, and finally still releases
                // the lock.
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // The delegate is set after Advise, so a callback arriving in between finds the
                // field null and does nothing.
                sinkHelper.m_SimShouldStartDelegate = NewDelegate;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes only the first helper whose SimShouldStart delegate equals OldDelegate. Removing
        /// a delegate that was never added, or removing when nothing is subscribed, does nothing.
        /// </summary>
        public void remove_SimShouldStart(__RDKApplication_SimShouldStartEventHandler OldDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers == null) return;
                // The count is read once; the loop breaks right after RemoveAt, so the shifted
                // indexes are never visited.
                int sinkCount = this.m_aEventSinkHelpers.Count;
                for (int sinkIndex = 0; sinkIndex < sinkCount; sinkIndex++)
                {
                    __RDKApplication_SinkHelper sinkHelper = (__RDKApplication_SinkHelper)this.m_aEventSinkHelpers[sinkIndex];
                    // Delegate equality compares target and method, so a separately created
                    // delegate for the same instance method still matches.
                    if (sinkHelper.m_SimShouldStartDelegate != null && sinkHelper.m_SimShouldStartDelegate.Equals(OldDelegate))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(sinkIndex);
                        // The helper leaves the list before Unadvise, so if Unadvise throws, the
                        // list no longer holds it.
                        this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        // sinkCount is the count before removal, so this runs only when the last sink
                        // helper was just removed; the next add then calls Init again to re-find
                        // the connection point and make a new list.
                        if (sinkCount <= 1)
                        {
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same steps as add_SimShouldStart, but stores the handler in m_IterationDelegate so the
        /// helper forwards only Iteration calls.
        /// </summary>
        public void add_Iteration(__RDKApplication_IterationEventHandler NewDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __RDKApplication_SinkHelper sinkHelper = new __RDKApplication_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_IterationDelegate = NewDelegate;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Matches only on m_IterationDelegate, so a helper made for another event is never removed
        /// here, even if its delegate is equal.
        /// </summary>
        public void remove_Iteration(__RDKApplication_IterationEventHandler OldDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers == null) return;
                int sinkCount = this.m_aEventSinkHelpers.Count;
                for (int sinkIndex = 0; sinkIndex < sinkCount; sinkIndex++)
                {
                    __RDKApplication_SinkHelper sinkHelper = (__RDKApplication_SinkHelper)this.m_aEventSinkHelpers[sinkIndex];
                    if (sinkHelper.m_IterationDelegate != null && sinkHelper.m_IterationDelegate.Equals(OldDelegate))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(sinkIndex);
                        this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        // The count covers the whole list, not just Iteration subscribers. The
                        // connection is torn down only when no subscription to any event remains;
                        // for example, one Iteration and one SimulationEnd helper gives a count of
                        // 2, so removing either keeps the connection.
                        if (sinkCount <= 1)
                        {
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Stores the handler in m_SimulationEndDelegate; otherwise identical to the other add_
        /// methods.
        /// </summary>
        public void add_SimulationEnd(__RDKApplication_SimulationEndEventHandler NewDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __RDKApplication_SinkHelper sinkHelper = new __RDKApplication_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_SimulationEndDelegate = NewDelegate;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Matches only helpers made by add_SimulationEnd.
        /// </summary>
        public void remove_SimulationEnd(__RDKApplication_SimulationEndEventHandler OldDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers == null) return;
                int sinkCount = this.m_aEventSinkHelpers.Count;
                for (int sinkIndex = 0; sinkIndex < sinkCount; sinkIndex++)
                {
                    __RDKApplication_SinkHelper sinkHelper = (__RDKApplication_SinkHelper)this.m_aEventSinkHelpers[sinkIndex];
                    if (sinkHelper.m_SimulationEndDelegate != null && sinkHelper.m_SimulationEndDelegate.Equals(OldDelegate))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(sinkIndex);
                        this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (sinkCount <= 1)
                        {
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Stores the handler in m_SimulationStartDelegate; otherwise identical to the other add_
        /// methods.
        /// </summary>
        public void add_SimulationStart(__RDKApplication_SimulationStartEventHandler NewDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __RDKApplication_SinkHelper sinkHelper = new __RDKApplication_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_SimulationStartDelegate = NewDelegate;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Matches only helpers made by add_SimulationStart; the teardown check still counts
        /// helpers of every event.
        /// </summary>
        public void remove_SimulationStart(__RDKApplication_SimulationStartEventHandler OldDelegate)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers == null) return;
                int sinkCount = this.m_aEventSinkHelpers.Count;
                for (int sinkIndex = 0; sinkIndex < sinkCount; sinkIndex++)
                {
                    __RDKApplication_SinkHelper sinkHelper = (__RDKApplication_SinkHelper)this.m_aEventSinkHelpers[sinkIndex];
                    if (sinkHelper.m_SimulationStartDelegate != null && sinkHelper.m_SimulationStartDelegate.Equals(OldDelegate))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(sinkIndex);
                        this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (sinkCount <= 1)
                        {
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }


        /// <summary>
        /// Only stores the container; no connection exists until the first add. The cast throws
        /// InvalidCastException at once if the object does not implement the container interface.
        /// </summary>
        public __RDKApplication_EventProvider(object pContainer)
            : base()
        {
            this.m_ConnectionPointContainer = (System.Runtime.InteropServices.UCOMIConnectionPointContainer)pContainer;
        }

        public void Dispose()
        {
        }
    }

    /// <summary>
    /// ComImport with this CLSID makes new instances get created through COM. The extern
    /// InternalCall methods have no managed bodies and are dispatched to the COM object.
    /// ComSourceInterfaces names __RDKApplication as the interface whose events the object raises.
    /// </summary>
    [ComImport, Guid("9A5B23DC-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("Galvator.RdkPia.__RDKApplication\0\0")]
    public class RDKApplicationClass : _RDKApplication, RDKApplication, __RDKApplication_Event
    {
        /// <summary>
        /// The DispId ties each method to the COM member with that id. Here, Optional with
        /// DefaultParameterValue(true) records a default of true for useInterfaceMode in metadata.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void Init([In, Out, Optional, DefaultParameterValue(true)] ref bool useInterfaceMode);
        [DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Free();
        [DispId(0x6002000a), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Simulate();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)]
        public virtual extern bool DisplayAuthorizationDialog();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000c)]
        public virtual extern void ClearModel();
        [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ClearFilters();
        /// <summary>
        /// set_ and get_ share one DispId, as the put and get sides of the FiltersEnabled property;
        /// the setter takes its value by reference.
        /// </summary>
        [DispId(0x68020001), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern void set_FiltersEnabled([In, Out] ref bool p0);
        [DispId(0x68020001), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern bool get_FiltersEnabled();
        /// <summary>
        /// Both arguments are by reference: FileName is marshaled as a BSTR, and modelDefOnly is
        /// optional with a default of false.
        /// </summary>
        [DispId(0x6002000e), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveFile([In, Out, MarshalAs(UnmanagedType.BStr)] ref string FileName, [In, Out, Optional, DefaultParameterValue(false)] ref bool modelDefOnly);
        /// <summary>
        /// The result is marshaled as a VARIANT and arrives as object, so callers must check its
        /// run-time type.
        /// </summary>
        [DispId(0x6002000f), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object LoadFile([In, Out, MarshalAs(UnmanagedType.BStr)] ref string FileName);
        /// <summary>
        /// The double is passed by reference and the test runs on the COM side, not in managed
        /// code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020012)]
        public virtual extern bool ValueIsError([In, Out] ref double v);
        [DispId(0x60020013), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool ValueIsFiltered([In, Out] ref double v);
        /// <summary>
        /// FHidden hides the member from type library browsers, but .NET code can still call it.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020017)]
        public virtual extern int ROVersionMajorGet();
        [DispId(0x60020018), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int ROVersionMinorGet();
        [DispId(0x60020019), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int ROVersionRevisionGet();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001a), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void ROModeLet([In, Out] ref bool p_Val);
        /// <summary>
        /// The partner object is marshaled as an IDispatch pointer passed by reference.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001b)]
        public virtual extern void ROPartnerSet([MarshalAs(UnmanagedType.IDispatch), Out, In] ref object p_Val);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001c), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void ROFreePartnerReference();
        [TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001d)]
        public virtual extern int RORskLibVarsIDGet();
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(0x6002001e)]
        public virtual extern void ROStopOnConvergenceIsOnSet([In, Out] ref bool p_Val);
        [TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(0x6002001f), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ROThereAreIterConstraintsLet([In, Out] ref bool p_Val);
        /// <summary>
        /// Unlike Init, this method gives useInterfaceMode no default, so callers must supply it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020020)]
        public virtual extern void Initialize([In, Out] ref bool useInterfaceMode);
        [TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(0x60020025), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool ROIsInitialized();
        [TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020026)]
        public virtual extern bool ROUsingInterface();
        /// <summary>
        /// A 16-bit property split into put and get under one DispId, in the same way as
        /// FiltersEnabled.
        /// </summary>
        [DispId(0x68020014), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_ArrayBaseOption([In, Out] ref short p0);
        [SpecialName, DispId(0x68020014), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern short get_ArrayBaseOption();
    }
}
