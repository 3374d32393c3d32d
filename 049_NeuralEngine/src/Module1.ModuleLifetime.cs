/*
 * Keeps managed objects reachable from native structures and runs the module's load and unload
 * sequence. Each *Root helper stores a GCHandle in the first pointer-sized word of a native block,
 * and later calls rebuild the handle from that word to set or read the engine or the current error
 * message. Initialize stores a failure message, counts one more user in atj and calls bfh; if
 * anything throws, Cleanup takes the count back and a ModuleLoadException carries the stored
 * message. DomainUnload is registered by InitializeUninitializer, runs at most once through
 * unloadEntered, and lets whichever call brings atj to zero run bfk. App-domain references are
 * counted separately, and the _initatexit_* methods take one before setting up an empty at-exit
 * list.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;

internal unsafe partial class Module1
{
    /// <summary>
    /// Allocates a normal GCHandle with no target and writes its value into the first pointer-sized
    /// word of root. SetEngine, GetEngine and FreeEngineRoot all rebuild the handle from that word,
    /// so this must run first. The handle keeps whatever engine is stored in it reachable until
    /// FreeEngineRoot releases it.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static unsafe cc* AllocEngineRoot(cc* root)
    {
        IntPtr other = (IntPtr)GCHandle.Alloc(null);
        *(void**)root = other.ToPointer();
        return root;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe void FreeEngineRoot(cc* root)
    {
        IntPtr other = new IntPtr(*(void**)root);
        GCHandle handle = (GCHandle)other;
        handle.Free();
        *(void**)root = null;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe cc* SetEngine(cc* root, Galvator.DecisionTools.NeuralEngine.NeuralNetEngine t)
    {
        IntPtr other = new IntPtr(*(void**)root);
        GCHandle handle = (GCHandle)other;
        handle.Target = t;
        return root;
    }

    /// <summary>
    /// Returns whatever SetEngine last stored, or null if nothing was stored since AllocEngineRoot;
    /// a target of another type makes the cast throw InvalidCastException.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe Galvator.DecisionTools.NeuralEngine.NeuralNetEngine GetEngine(cc* root)
    {
        IntPtr value = new IntPtr(*(void**)root);
        GCHandle handle = (GCHandle)value;
        return (Galvator.DecisionTools.NeuralEngine.NeuralNetEngine)handle.Target;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsSafeForManagedCode()
    {
        // uint.MaxValue counts as no recorded reason and allows managed code; otherwise only the
        // reasons 0 and 1 give false, and every other value gives true.
        if (__native_dllmain_reason == uint.MaxValue)
        {
            return true;
        }
        return __native_dllmain_reason != 1U && __native_dllmain_reason != 0U;
    }

    internal static void ThrowNestedModuleLoadException(System.Exception innerException, System.Exception nestedException)
    {
        throw new d.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }

    internal static void ThrowModuleLoadException(string errorMessage)
    {
        throw new d.ModuleLoadException(errorMessage);
    }

    internal static void ThrowModuleLoadException(string errorMessage, System.Exception innerException)
    {
        throw new d.ModuleLoadException(errorMessage, innerException);
    }

    internal static void RegisterModuleUninitializer(EventHandler handler)
    {
        d.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }

    /// <summary>
    /// Reads the 16 bytes in GUID field order: a 4-byte value at offset 0, 2-byte values at offsets
    /// 4 and 6, then eight single bytes. Multi-byte fields are read in the machine's byte order,
    /// matching the native struct as it lies in memory.
    /// </summary>
    [SecuritySafeCritical]
    static internal unsafe Guid FromGuid(_GUID* guid)
    {
        byte* bytes = (byte*)guid;
        Guid result = new Guid(*(uint*)bytes, *(ushort*)(bytes + 4), *(ushort*)(bytes + 6), bytes[8], bytes[9], bytes[10], bytes[11], bytes[12], bytes[13], bytes[14], bytes[15]);
        return result;
    }

    [SecuritySafeCritical]
    static internal unsafe int DoNothing(void* cookie)
    {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    [SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool NeedsInitialization()
    {
        // && binds tighter than ||, so this reads (bep() && !atg) || (beq() && !ati && startup
        // state 0); either group alone asks for initialization.
        return bep() && !atg || beq() && !ati && (int)__native_startup_state == 0;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsInitialized()
    {
        return ath;
    }

    internal static void ResetInitialized()
    {
        initialized = 0;
    }

    internal static void ResetUnloadEntered()
    {
        unloadEntered = 0;
    }

    internal static void ResetNativeFromCctor()
    {
        initializedNativeFromCctor = false;
    }

    internal static void ResetPerProcess()
    {
        initializedPerProcess = d.Progress.State.Prepared;
    }

    internal static void ResetNative()
    {
        initializedNative = d.Progress.State.Prepared;
    }

    internal static void ResetPerAppDomain()
    {
        initializedPerAppDomain = d.Progress.State.Prepared;
    }

    internal static void ResetVtables()
    {
        initializedVtables = d.Progress.State.Prepared;
    }

    [SecurityCritical]
    static internal unsafe void InitializeDefaultAppDomain(d.LanguageSupport* support)
    {
        // The message is stored before bet runs, so if bet throws, the text later read back
        // through GetErrorMessage names this step.
        SetErrorMessage((dg*)support, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        bet();
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    static internal unsafe void InitializeUninitializer(d.LanguageSupport* support)
    {
        SetErrorMessage((dg*)support, "The C++ module failed to load during registration for the unload events.\n");
        RegisterModuleUninitializer(new EventHandler(DomainUnload));
    }

    [SecurityCritical]
    internal static void UninitializeAppDomain()
    {
        _app_exit_callback();
    }

    [SecurityCritical]
    static internal unsafe int UninitializeDefaultDomain(void* cookie)
    {
        // Per-process exit callbacks run first. The native runtime is shut down with _cexit only
        // if atm recorded that it was started, and its startup state is then set back to
        // __uninitialized before atm and ati are cleared.
        _exit_callback();
        atg = false;
        if (atm)
        {
            _cexit();
            __native_startup_state = __enative_startup_state.__uninitialized;
            atm = false;
        }
        ati = false;
        return 0;
    }

    [PrePrepareMethod]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    internal static void DomainUnload(object source, EventArgs arguments)
    {
        // Does nothing unless initialized is nonzero, and Interlocked.Exchange lets only the first
        // caller that finds unloadEntered at 0 go on. The caller whose decrement brings atj to 0
        // also runs bfk after the per-domain exit callbacks; for example, with atj at 1 the
        // decrement reaches 0 and bfk runs, while at 2 it leaves 1 and bfk is skipped.
        if ((initialized != 0) && (Interlocked.Exchange(ref unloadEntered, 1) == 0))
        {
            bool lastUser = (Interlocked.Decrement(ref atj) == 0);
            UninitializeAppDomain();
            if (lastUser)
            {
                bfk();
            }
        }
    }

    /// <summary>
    /// Takes back the count that Initialize added and runs the same teardown as DomainUnload, but
    /// without the unloadEntered guard. A throw during that teardown becomes a nested load
    /// exception that also carries innerException, so the first failure is kept.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    [SecurityCritical]
    static internal unsafe void Cleanup(d.LanguageSupport* support, System.Exception innerException)
    {
        try
        {
            bool lastUser = Interlocked.Decrement(ref atj) == 0;
            UninitializeAppDomain();
            if (lastUser)
            {
                bfk();
            }
        }
        catch (System.Exception exception)
        {
            ThrowNestedModuleLoadException(innerException, exception);
        }
        catch
        {
            ThrowNestedModuleLoadException(innerException, null);
        }
    }

    [SecurityCritical]
    static internal unsafe d.LanguageSupport* ConstructLanguageSupport(d.LanguageSupport* support)
    {
        AllocErrorRoot((dg*)support);
        return support;
    }

    [SecurityCritical]
    static internal unsafe void DestroyLanguageSupport(d.LanguageSupport* support)
    {
        FreeErrorRoot((dg*)support);
    }

    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    static internal unsafe void Initialize(d.LanguageSupport* support)
    {
        // counted stays false until atj has been incremented, so a throw from the first
        // SetErrorMessage skips Cleanup and leaves atj unchanged.
        bool counted = false;
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            SetErrorMessage((dg*)support, "The C++ module failed to load.\n");
            // Incrementing inside an empty try's finally keeps the counter and the counted flag from being
            // split by a thread abort. counted tells the handlers whether Cleanup must undo the
            // increment.
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
            }
            finally
            {
                Interlocked.Increment(ref atj);
                counted = true;
            }
            bfh(support);
        }
        catch (System.Exception primaryException)
        {
            if (counted)
            {
                Cleanup(support, primaryException);
            }
            // The exception carries whatever message was stored last, so the step that failed
            // decides the text, and the primary exception becomes the inner one. If Cleanup throws
            // first, its nested exception propagates instead and this line is not reached.
            ThrowModuleLoadException(GetErrorMessage((dg*)support), primaryException);
        }
        catch
        {
            if (counted)
            {
                Cleanup(support, null);
            }
            ThrowModuleLoadException(GetErrorMessage((dg*)support), null);
        }
    }

    /// <summary>
    /// Same GCHandle scheme as AllocEngineRoot, but this slot holds the error message string that
    /// SetErrorMessage replaces and GetErrorMessage reads.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    static internal unsafe dg* AllocErrorRoot(dg* root)
    {
        IntPtr other = (IntPtr)GCHandle.Alloc(null);
        *(void**)root = other.ToPointer();
        return root;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    static internal unsafe void FreeErrorRoot(dg* root)
    {
        IntPtr other = new IntPtr(*(void**)root);
        GCHandle handle = (GCHandle)other;
        handle.Free();
        *(void**)root = null;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    static internal unsafe dg* SetErrorMessage(dg* root, string t)
    {
        IntPtr other = new IntPtr(*(void**)root);
        GCHandle handle = (GCHandle)other;
        handle.Target = t;
        return root;
    }

    [SecuritySafeCritical]
    static internal unsafe string GetErrorMessage(dg* root)
    {
        IntPtr value = new IntPtr(*(void**)root);
        GCHandle handle = (GCHandle)value;
        return (string)handle.Target;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    static internal unsafe ValueType GetAppDomainHandle()
    {
        if (appDomainHandle != null)
        {
            IntPtr value = new IntPtr(appDomainHandle);
            return (ValueType)GCHandle.FromIntPtr(value);
        }
        return null;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    static internal unsafe void SetAppDomainObject(object value)
    {
        // The raw handle is cleared before bfx receives the new object, so GetAppDomainHandle
        // returns null afterwards unless bfx sets the field again.
        appDomainHandle = null;
        bfx(value);
    }

    [SecuritySafeCritical]
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    static internal bool HasAppDomainObject()
    {
        return bfy() != null;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void AddAppDomainRef()
    {
        // The first reference creates a fresh object and restarts the count, so one call leaves
        // appDomainRefCount at 1 and two calls at 2. ReleaseAppDomainRef calls bfz when the count
        // drops back to 0.
        if (!HasAppDomainObject())
        {
            SetAppDomainObject(new object());
            appDomainRefCount = 0;
        }
        appDomainRefCount += 1;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ReleaseAppDomainRef()
    {
        appDomainRefCount--;
        if (appDomainRefCount == 0)
        {
            bfz();
        }
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool AcquireAppDomain()
    {
        AddAppDomainRef();
        return HasAppDomainObject();
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ReleaseAppDomain()
    {
        ReleaseAppDomainRef();
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    static internal unsafe int _initatexit_m()
    {
        bool b = true;
        IntPtr other;
        int t;
        // On success the list starts empty: begin and end hold the same encoded pointer to a
        // 128-byte block, and atq records a capacity of 32. With no app-domain object nothing is
        // allocated and 0 is returned, while _initatexit_app_domain returns 1 either way.
        if (AcquireAppDomain() == b)
        {
            other = Marshal.AllocHGlobal(128);
            atr = (delegate*<void>*)EncodePointer(other.ToPointer());
            ats = atr;
            atq = 32U;
            t = 1;
        }
        else
        {
            t = 0;
        }
        return t;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    static internal unsafe int _initatexit_app_domain()
    {
        bool b = true;
        if (AcquireAppDomain() == b)
        {
            IntPtr other = Marshal.AllocHGlobal(128);
            __onexitbegin_app_domain = (delegate*<void>*)EncodePointer(other.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32U;
        }
        return 1;
    }

    [DebuggerStepThrough]
    static internal System.ModuleHandle GetThisModuleHandle()
    {
        return typeof(d.ThisModule).Module.ModuleHandle;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    static internal unsafe delegate*<void*> ResolveMethod(delegate*<void*> methodToken)
    {
        // The argument is a metadata method token carried in a function-pointer type. It is cast
        // to int, resolved against this module and replaced by the method's native entry point, so
        // the token must fit in 32 bits.
        ModuleHandle moduleHandle = GetThisModuleHandle();
        RuntimeMethodHandle runtimeMethodHandle = moduleHandle.ResolveMethodHandle((int)(void*)methodToken);
        IntPtr value = runtimeMethodHandle.GetFunctionPointer();
        return (delegate*<void*>)value.ToPointer();
    }
}
