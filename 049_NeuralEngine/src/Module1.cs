/*
 * Holds the numeric core of the neural engine together with its bindings to the C runtime. The
 * extern declarations map C runtime names onto libc, libm and KERNEL32 entries, and a few of those
 * names are reimplemented in managed code. Activation functions and real and complex neurons feed
 * Trial's forward pass, and RealErrorTerm and ComplexErrorTerm turn outputs into losses and
 * descent directions. A shuffled random generator kept in NEngGlobal at byte offsets 148, 568 and
 * 960 drives the uniform, normal, gamma and Cauchy samplers that Perturb uses. The rest are SVD
 * helpers, mixed-radix FFT kernels and permutation, a binomial solver, jackknife and bootstrap
 * estimates, and binary file writers.
 */
using System;

internal unsafe partial class Module1
{
    /// <summary>
    /// FixedAddressValueType keeps each of these statics at one address for the life of the domain,
    /// so native code may hold pointers to them. unloadEntered stays 0 until DomainUnload claims
    /// the unload with an atomic exchange to 1.
    /// </summary>
    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static int unloadEntered;

    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static d.Progress.State initializedVtables;

    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static bool initializedNativeFromCctor;

    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static d.Progress.State initializedNative;

    /// <summary>
    /// DomainUnload does no work while this is 0; ResetInitialized puts it back to 0.
    /// </summary>
    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static int initialized;

    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static d.Progress.State initializedPerProcess;

    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static d.Progress.State initializedPerAppDomain;

    /// <summary>
    /// The app-domain at-exit list. _initatexit_app_domain sets both ends to the same encoded
    /// pointer, which marks the list as empty, and records room for 32 entries.
    /// </summary>
    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static uint __exit_list_size_app_domain;

    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static delegate*<void>* __onexitbegin_app_domain;

    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static delegate*<void>* __onexitend_app_domain;

    /// <summary>
    /// Raw GCHandle value that GetAppDomainHandle turns back into a handle; null means there is
    /// none.
    /// </summary>
    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static void* appDomainHandle;

    /// <summary>
    /// Counts AddAppDomainRef calls not yet matched by ReleaseAppDomainRef; reaching 0 hands over
    /// to bfz.
    /// </summary>
    [global::System.Runtime.CompilerServices.FixedAddressValueTypeAttribute]
    internal static int appDomainRefCount;

    [global::System.Runtime.InteropServices.DllImportAttribute("KERNEL32.dll", EntryPoint = "DecodePointer")]
    [global::System.Runtime.ConstrainedExecution.ReliabilityContractAttribute(global::System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, global::System.Runtime.ConstrainedExecution.Cer.Success)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    [global::System.Security.SecurityCriticalAttribute]
    public static extern void* DecodePointer(void* Ptr);

    /// <summary>
    /// EncodePointer returns a process-specific encoding of a pointer and DecodePointer reverses
    /// it, so pointers stored with EncodePointer, such as the ends of the at-exit lists, must be
    /// decoded before they are dereferenced.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImportAttribute("KERNEL32.dll", EntryPoint = "EncodePointer")]
    [global::System.Runtime.ConstrainedExecution.ReliabilityContractAttribute(global::System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, global::System.Runtime.ConstrainedExecution.Cer.Success)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    [global::System.Security.SecurityCriticalAttribute]
    public static extern void* EncodePointer(void* Ptr);

    internal static double tanh(double p0) => System.Math.Tanh(p0); // libm, not libc, holds tanh

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "malloc", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void* @new(uint p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "free", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void delete(void* p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "fclose", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern int fclose(_iobuf* p0);

    /// <summary>
    /// fwrite returns the number of whole items written. The writers below pass a count of 1, so 0
    /// means the block was not written completely.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "fwrite", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern uint fwrite(void* p0, uint p1, uint p2, _iobuf* p3);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "ferror", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern int ferror(_iobuf* p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "fread", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern uint fread(void* p0, uint p1, uint p2, _iobuf* p3);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "fopen", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern _iobuf* fopen(sbyte* p0, sbyte* p1);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "toupper", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern int toupper(int p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "strncmp", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern int strncmp(sbyte* p0, sbyte* p1, uint p2);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "atoi", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern int atoi(sbyte* p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "exit", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void exit(int p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "realloc", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void* realloc(void* p0, uint p1);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "malloc", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void* malloc(uint p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "free", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void free(void* p0);

    internal static void _fpreset() => fesetenv((void*)(-1)); // FE_DFL_ENV: the default floating-point state

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "atof", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern double atof(sbyte* p0);

    /// <summary>
    /// Resolves p1 with Path.GetFullPath, encodes it with Encoding.Default and appends a NUL. The
    /// byte count including the NUL must not exceed p2, even when p0 is null, or null is returned.
    /// With p0 null the buffer comes from malloc at exactly that size and must be freed by the
    /// caller. For example, a full path of 10 bytes needs p2 of at least 11.
    /// </summary>
    internal static sbyte* _fullpath(sbyte* p0, sbyte* p1, uint p2) { byte[] b = System.Text.Encoding.Default.GetBytes(System.IO.Path.GetFullPath(new string(p1)) + "\0"); if (b.Length > p2) return null; if (p0 == null) p0 = (sbyte*)malloc((uint)b.Length); System.Runtime.InteropServices.Marshal.Copy(b, 0, (System.IntPtr)p0, b.Length); return p0; }

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "fgets", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern sbyte* fgets(sbyte* p0, int p1, _iobuf* p2);

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "getchar", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern int _getch();

    /// <summary>
    /// Reports a pending key only for an interactive console. Redirected input, or a console that
    /// throws InvalidOperationException, gives 0, so UserStopRequested never goes on to read input.
    /// </summary>
    internal static int _kbhit() { try { return !System.Console.IsInputRedirected && System.Console.KeyAvailable ? 1 : 0; } catch (System.InvalidOperationException) { return 0; } }

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "feof", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern int feof(_iobuf* p0);

    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void* _getFiberPtrId();

    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "fflush")]
    private static extern int fflush(_iobuf* p0);

    [global::System.Runtime.InteropServices.DllImportAttribute("libm", EntryPoint = "fesetenv")]
    private static extern int fesetenv(void* p0);

    /// <summary>
    /// Binds libc exit, so it ends the process with the given code exactly as exit does.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "exit", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void _amsg_exit(int p0);

    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void __security_init_cookie();

    /// <summary>
    /// The uint is cast to int, so uint.MaxValue becomes -1, which Thread.Sleep treats as an
    /// infinite wait. Any other value above int.MaxValue becomes a negative number, which
    /// Thread.Sleep rejects with ArgumentOutOfRangeException.
    /// </summary>
    internal static void Sleep(uint p0) => System.Threading.Thread.Sleep((int)p0);

    /// <summary>
    /// The managed Console.Out writer is flushed first, then fflush(NULL), which in C flushes every
    /// open output stream.
    /// </summary>
    internal static void _cexit() { System.Console.Out.Flush(); fflush(null); }

    internal static int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0) => p0 == null ? 0 : 0; // EXCEPTION_CONTINUE_SEARCH: no C++ frames to unwind here

    /// <summary>
    /// Maps to libc abort, so the process ends abnormally without normal exit processing.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImportAttribute("libc", EntryPoint = "abort", CallingConvention = global::System.Runtime.InteropServices.CallingConvention.Cdecl, SetLastError = true)]
    [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
    [global::System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern void terminate();

    /// <summary>
    /// Scaled tanh with slope 1.5 at zero and outputs strictly inside (-1, 1); x = 1 gives
    /// tanh(1.5) ≈ 0.905.
    /// </summary>
    internal static double Activate(NEngGlobal* glob, double x)
    {
        return tanh((x * 1.5));
    }
    /// <summary>
    /// Takes the activation output f, not the net input: the derivative of tanh(1.5x) is 1.5(1 -
    /// tanh²), so f = 0.905 gives about 0.272.
    /// </summary>
    internal static double ActivateDerivative(NEngGlobal* glob, double f)
    {
        return (((1.0 - (f * f))) * 1.5);
    }
    /// <summary>
    /// Inverse of Activate: atanh(f)/1.5 = ln((1+f)/(1-f))/3. Clamping to ±0.999999 keeps the log
    /// finite. f = 0.5 gives ln 3 / 3 ≈ 0.366, and Activate(0.366) returns about 0.5.
    /// </summary>
    internal static double InverseActivate(NEngGlobal* glob, double f)
    {
        if ((f < -0.999999))
        {
            f = -0.999999;
        }
        else if ((f > 0.999999))
        {
            f = 0.999999;
        }
        return (System.Math.Log((((f + 1.0)) / (((1.0 - f)))))) * 0.3333333;
    }
    /// <summary>
    /// coefs holds ninputs weights followed by one bias, so each neuron's row is ninputs + 1
    /// doubles. A nonzero linear skips the activation and writes the raw net value.
    /// </summary>
    internal static void RealNeuron(NEngGlobal* glob, double* input, double* coefs, double* output, int ninputs, int linear)
    {
        double net;
        net = DotProduct(glob, ninputs, input, coefs);
        net = (*((coefs) + ninputs) + net);
        if ((linear != 0))
        {
            *output = net;
        }
        else
        {
            *output = Activate(glob, net);
        }
    }
    /// <summary>
    /// Inputs and weights are interleaved re/im pairs. Only the real part of their summed products
    /// is kept, plus the real bias at coefs[2·ninputs], so the output is one real value.
    /// </summary>
    internal static void ComplexNeuron(NEngGlobal* glob, double* input, double* coefs, double* output, int ninputs, int linear)
    {
        double net;
        net = ComplexDotProductReal(glob, ninputs, input, coefs);
        net = (*((coefs) + ninputs * 2) + net);
        if (linear != 0)
        {
            *output = net;
        }
        else
        {
            *output = Activate(glob, net);
        }
    }
    /// <summary>
    /// Keeps the phase of the complex output and maps its magnitude back through InverseActivate,
    /// scaling both parts by InverseActivate(m)/m. The 1e-30 added to m prevents a division by
    /// zero, so a zero output yields a zero net.
    /// </summary>
    internal static void InverseActivateComplex(NEngGlobal* glob, double* @out, double* net)
    {
        double scale;
        double re;
        double im;
        double m;
        im = (*((@out) + 1));
        re = *@out;
        m = (System.Math.Sqrt(((re * re) + (im * im)))) + 1e-30;
        scale = (InverseActivate(glob, m)) / m;
        *net = *@out * scale;
        *(((net) + 1)) = scale * *(((@out) + 1));
    }
    /// <summary>
    /// Computes the same net value as ComplexNeuron and also reports the derivative of the output
    /// with respect to that net. That derivative is 1 and 0 when linear is set, and otherwise
    /// ActivateDerivative of the output with a zero imaginary part.
    /// </summary>
    internal static void ComplexNeuronDeriv(NEngGlobal* glob, double* input, double* coefs, double* output, int ninputs, double* deriv_re, double* deriv_im, int linear)
    {
        double net;
        double outval;
        net = ComplexDotProductReal(glob, ninputs, input, coefs);
        net = (*((coefs) + ninputs * 2) + net);
        if (linear != 0)
        {
            *output = net;
            *deriv_re = 1.0;
            *deriv_im = 0.0;
        }
        else
        {
            outval = Activate(glob, net);
            *output = outval;
            *deriv_re = ActivateDerivative(glob, outval);
            *deriv_im = 0.0;
        }
    }
    /// <summary>
    /// Binary exponentiation on |_Y|, taking the reciprocal at the end for negative exponents. For
    /// x = 3 and y = 5 (binary 101): R = 3 and X = 9, then X = 81, then R = 243. _Y = 0 returns 1
    /// after one pass with no multiplication.
    /// </summary>
    internal static double IntPower(double _X, int _Y)
    {
        uint _N;
        double _R;

        if (_Y >= 0)
        {
            _N = (uint)(_Y);
        }
        else
        {
            // For int.MinValue the negation wraps, but the uint cast still yields 2147483648,
            // which is the correct magnitude.
            _N = (uint)(-_Y);
        }

        for (_R = 1.0; ; ) {
            /* At this point, result * x ^ n is invariant */
            if ((_N & 1) != 0) {
                _R *= _X;
            }
            if ((_N >>= 1) == 0)
                break;
            _X *= _X;
        }

        if (_Y < 0)
            _R = 1.0 / _R;

        return _R;
    }
    /// <summary>
    /// Bit 0 of deleteFlags decides whether the storage is freed after aup. With the bit clear only aup
    /// runs and the caller keeps the storage. The pointer is returned in either case.
    /// </summary>
    internal static void* DestroyArma(ARMA* arma, uint deleteFlags)
    {
        aup(arma);
        if ((deleteFlags & 1) != 0)
        {
            delete(arma);
        }
        return arma;
    }
    /// <summary>
    /// Fits y[row] for each row from lag to n-1 as a linear combination of the lag previous x
    /// values plus a constant, by least squares through the SVD helpers. The matrix has n - lag
    /// rows and lag + 1 columns, and SvdCreate needs rows ≥ columns, so n must be at least 2·lag +
    /// 1. It returns 0 after bdl and bdu have run with coefs as output, and 1 otherwise. For n = 5
    /// and lag = 2 the rows are (x[1], x[0], 1) → y[2], (x[2], x[1], 1) → y[3] and (x[3], x[2], 1)
    /// → y[4].
    /// </summary>
    internal static int FitTimeDelayCoefs(NEngGlobal* glob, int n, int lag, double* x, double* y, double* coefs)
    {
        SingularValueDecomp* decomp;
        SingularValueDecomp* svd = (SingularValueDecomp*)@new(48U);
        bool constructed = false;
        int row;
        double* mat;
        double* inputs;
        double* outputs;
        int i;

        // If SvdCreate throws, constructed stays false and the finally block frees the 48-byte
        // block. After a normal return the block belongs to decomp.
        try
        {
            if (svd != null)
                decomp = SvdCreate(svd, glob, ((n) - (lag)), ((lag) + 1), (0));
            else
                decomp = null;
            constructed = true;
        }
        finally
        {
            if (!constructed)
                delete(svd);
        }
        if (decomp != null)
        {
            if (decomp->ok != 0)
            {
                mat = decomp->a;
                outputs = decomp->b;
                for (row = (lag); row < n; ++row)
                {
                    // Inputs are copied newest first: the pointer starts at x[row-1] and walks
                    // backwards lag times, and then 1.0 fills the constant column.
                    for (i = 1, inputs = x + (row - 1); i <= (lag); ++i, inputs--)
                        *mat++ = *inputs;
                    *mat++ = 1.0;
                    *outputs++ = y[row];
                }
                bdl(decomp);

                /* Evaluate coefs */
                bdu(decomp, 1e-8, coefs);
                // SvdDestroy releases the arrays only when ok is set, and delete then frees the
                // object itself, on both the success path and the failure path.
                SvdDestroy(decomp);
                delete(decomp);
                return (0);
            }
            SvdDestroy(decomp);
            delete(decomp);
        }

        return (1);
    }
    /// <summary>
    /// Returns Σ(grad[i] - g[i])·grad[i] / Σ g[i]², or 0 when n ≤ 0 or every g[i] is 0. For g = (1,
    /// 1) and grad = (2, 0), the numerator and the denominator are both 2, so the result is 1. grad
    /// is read through a byte offset from g, so a single pointer walks both arrays.
    /// </summary>
    internal static double ConjugateGamma(NEngGlobal* glob, int n, double* g, double* grad)
    {
        double* p;
        double denom;
        int i;
        double num;
        denom = 0.0;
        num = 0.0;
        if (0 < n)
        {
            p = g;
            i = n;
            long grad_delta = (byte*)grad - (byte*)g; // a 64-bit distance
            for (; ; )
            {
                double gr = *((double*)((byte*)p + grad_delta));
                double gv = *p;
                num = (gr - gv) * gr + num;
                denom = gv * gv + denom;
                p++;
                i--;
                if (0 >= i) break;
            }
            if (denom != 0.0)
                return (num / denom);
        }
        return (0.0);
    }
    /// <summary>
    /// Upper-cases each byte through libc toupper until the terminating NUL, so str must be
    /// NUL-terminated and writable.
    /// </summary>
    internal static void ToUpperInPlace(NEngGlobal* glob, sbyte* str)
    {
        sbyte* ptr;

        for (ptr = str; '\0' != *ptr; ptr++)
            *ptr = (sbyte)(toupper((int)*ptr));
    }
    /// <summary>
    /// Bit 0 of deleteFlags also frees the object after bea. The pointer is returned either way.
    /// </summary>
    internal static void* DestroyTrainingSet(TrainingSet* tset, uint deleteFlags)
    {
        bea(tset);
        if ((deleteFlags & 1) != 0)
        {
            delete(tset);
        }
        return tset;
    }
    /// <summary>
    /// Overwrites every listed field with its default and leaves all other fields as they were.
    /// learn_params-&gt;anneal is a pointer and must already point at writable AnnealParams,
    /// because both the annealing and the ipso defaults are written there.
    /// </summary>
    internal static void SetDefaultParams(NEngGlobal* glob, NetParams* net_params, LearnParams* learn_params, MiscParams* misc_params)
    {
        /*
         * network params defaults
         */
        net_params->output_func = 1;
        net_params->nlinks = 1;
        net_params->nseg_links = 1;
        net_params->feedfwd_from_inputs = 1;
        net_params->act_func = 2;
        net_params->contin_out = 0;

        /*
        ** learning params defaults
        */
        learn_params->prog_level = 0;
        learn_params->max_error = 0.0;
        learn_params->train_method = 1;
        learn_params->learn_eta = 0.01;
        learn_params->max_epochs = 10;
        learn_params->lcde_offset = 10;
        learn_params->lcde_degree = 2;
        learn_params->max_iterations = 32767;
        learn_params->dde_sample_density = 5;
        learn_params->init_method = 6;
        learn_params->init_tries = 2;

        /*
        ** simulated annealing defaults
        */
        AnnealParams* ap = learn_params->@anneal;
        ap->batches_per_temp = 5;
        ap->concurrent_steps = 50;
        ap->iterations_per_step = 50;
        ap->settle_concurrency = 3.0;
        ap->settle_temp = 0.2;
        ap->settle_jitter = 0.1;
        ap->tempering = annealTemperingType.LOG_DECAY;
        ap->weight_density = annealWeightDensityType.GAUSSIAN;
        ap->weight_density_ramp = 1;

        /*
         * PSO defaults
         */
        ap->ipso.particles_min = 4;
        ap->ipso.particles = 20;
        ap->ipso.particles_max = 20;
        ap->ipso.tempering = 4.0;
        ap->ipso.particle_adjust_rate = 0.1;
        ap->ipso.max_velocity = 0.1;
        ap->ipso.termination = 1;
        ap->ipso.weight_density = annealWeightDensityType.GAUSSIAN;
        ap->ipso.density_ramp = 1;

        /*
         * misc defaults
         */
        misc_params->k_fold_flag = 0;
        misc_params->k_min = 0;
        misc_params->class_error_penalty = 0.0;
        misc_params->output_slope_penalty = 1.0;
        misc_params->cv_sample_density = int.MaxValue;
        misc_params->numprocs = 0;
        misc_params->outlier_reset_period = 0;
        misc_params->boot_count = 0;
        misc_params->boot_cycle_period = int.MaxValue;
        misc_params->boot_reset_temp = 1.0;
        misc_params->boot_reset_temp_beta = 0.0;
        misc_params->boot_cycle_slowdown = boot_cycle_slowdown.BOOT_CYCLE_SLOWDOWN_OFF;
        misc_params->boot_reset_settle_conc_num = int.MaxValue;
        misc_params->boot_reset_settle_conc = 1.0;
        misc_params->boot_samp_type = boot_sampling_type.RANDOM;
        misc_params->boot_cm_strategy = boot_combining_mat_strategy.ADDITION_ONLY;
        misc_params->ipso_exploratory_factor = 0.9;
        misc_params->md_count = 1;
    }
    /// <summary>
    /// Computes the same ratio as ConjugateGamma, step for step.
    /// </summary>
    internal static double ConjugateGammaAlt(NEngGlobal* glob, int n, double* g, double* grad)
    {
        double* p;
        double denom;
        int i;
        double num;
        denom = 0.0;
        num = 0.0;
        if (0 < n)
        {
            p = g;
            i = n;
            long grad_delta = (byte*)grad - (byte*)g; // a 64-bit distance
            for (; ; )
            {
                double gr = *((double*)((byte*)p + grad_delta));
                double gv = *p;
                num = (gr - gv) * gr + num;
                denom = gv * gv + denom;
                p++;
                i--;
                if (0 >= i) break;
            }
            if (denom != 0.0)
                return (num / denom);
        }
        return (0.0);
    }
    internal static void SignalHook(NEngGlobal* glob, Signal* sptr, MiscParams* misc, int id)
    {

    }
    internal static void SignalCleanupHook(NEngGlobal* glob, Signal* sig)
    {
    }
    /// <summary>
    /// Dot product of two real vectors.
    /// </summary>
    internal static double DotProduct(NEngGlobal* glob, int n, double* vec1, double* vec2)
    {
        double sum;
        int i, j;
        sum = 0.0;

        // Four products per pass, then the n % 4 remaining ones. For n = 6, one unrolled pass
        // covers indices 0 to 3 and the tail loop adds 4 and 5; n = 0 returns 0.
        i = n / 4;     /* Unroll x4 */
        j = n % 4;
        if (i != 0)
        {
            do
            {
                // The grouping fixes the order of the floating-point additions, and regrouping can
                // change the last bits of the sum.
                sum = vec1[1] * vec2[1] + (vec1[0] * vec2[0] + sum) + vec1[2] * vec2[2] + vec1[3] * vec2[3];
                vec1 += 4;
                vec2 += 4;
            }
            while (--i != 0);
        }
        if (j != 0)
        {
            long rpd = (byte*)vec1 - (byte*)vec2; // a 64-bit distance: the arrays may lie more than 2 GB apart
            do
            {
                // The tail reads vec1 through its byte distance from vec2, so only vec2 has to be
                // advanced.
                sum += *((double*)((byte*)vec2 + rpd)) * *vec2;
                vec2++;
            } while (--j != 0);
        }
        return (sum);
    }
    /// <summary>
    /// n counts complex elements stored as re/im pairs, so each unrolled pass consumes 8 doubles
    /// from each vector. The result is the complex sum of vec1[k]·vec2[k] without conjugation: re
    /// += a·c - b·d and im += a·d + b·c. For the single pair (1+2i)(3+4i), re = 3 - 8 = -5 and im =
    /// 4 + 6 = 10. Both outputs are zeroed first.
    /// </summary>
    internal static void ComplexDotProduct(NEngGlobal* glob, int n, double* vec1, double* vec2, double* re, double* im)
    {
        *im = 0.0;
        *re = 0.0;

        int i, j;
        i = n / 4;     /* Unroll x4 */
        j = n % 4;
        if (i != 0)
        {
            do
            {
                i--;
                *re += vec1[0] * vec2[0] - vec1[1] * vec2[1];
                *re += vec2[2] * vec1[2] - vec2[3] * vec1[3];
                *re += vec2[4] * vec1[4] - vec2[5] * vec1[5];
                *re += vec2[6] * vec1[6] - vec2[7] * vec1[7];
                *im += vec1[1] * vec2[0] + vec1[0] * vec2[1];
                *im += vec1[2] * vec2[3] + vec2[2] * vec1[3];
                *im += vec1[4] * vec2[5] + vec2[4] * vec1[5];
                *im += vec1[6] * vec2[7] + vec2[6] * vec1[7];
                vec1 += 8;
                vec2 += 8;
            }
            while (i != 0);
        }
        if (j != 0)
        {
            long rpd = (byte*)vec1 - (byte*)vec2; // a 64-bit distance: the arrays may lie more than 2 GB apart
            do
            {
                j--;
                *re += *((double*)((byte*)vec2 + rpd)) * *vec2 - *((double*)((byte*)vec2 + rpd + 8)) * vec2[1];
                *im += *((double*)((byte*)vec2 + rpd)) * vec2[1] + *vec2 * *((double*)((byte*)vec2 + rpd + 8));
                // Each tail step consumes one complex pair, that is two doubles, from each vector.
                vec2 += 2;
            }
            while (j != 0);
        }
    }
    /// <summary>
    /// Real part of the dot product of two complex vectors.
    /// </summary>
    internal static double ComplexDotProductReal(NEngGlobal* glob, int n, double* vec1, double* vec2)
    {
        double sum;
        int i, j;
        sum = 0.0;

        // Sums only the real part a·c - b·d of each pair, matching re from ComplexDotProduct; n
        // again counts complex elements.
        i = n / 4;     /* Unroll x4 */
        j = n % 4;
        if (i != 0)
        {
            do
            {
                i--;
                sum = vec1[0] * vec2[0] - vec1[1] * vec2[1] + sum
                    + (vec1[2] * vec2[2] - vec1[3] * vec2[3])
                    + (vec1[4] * vec2[4] - vec1[5] * vec2[5])
                    + (vec1[6] * vec2[6] - vec1[7] * vec2[7]);
                vec1 += 8;
                vec2 += 8;
            }
            while (i != 0);
        }
        if (j != 0)
        {
            long rpd = (byte*)vec1 - (byte*)vec2; // a 64-bit distance: the arrays may lie more than 2 GB apart
            do
            {
                j--;
                sum = *((double*)((byte*)vec2 + rpd)) * *vec2 - *((double*)((byte*)vec2 + rpd + 8)) * vec2[1] + sum;
                vec2 += 2;
            }
            while (j != 0);
        }
        return (sum);
    }
    /// <summary>
    /// Hands out princo's own array pointers, not copies, so writing through them changes princo's
    /// data.
    /// </summary>
    internal static void GetPrincoEigen(PrincoData* princo, double** vals, double** vect)
    {
        *vals = princo->vals;
        *vect = princo->vect;
    }
    /// <summary>
    /// Writes, in order, nvars and bias as 4-byte values, then mean and vals at nvars doubles each,
    /// and vect at nvars² doubles. For nvars = 3 that makes 4 + 4 + 24 + 24 + 72 = 128 bytes. It
    /// returns 1 at the first incomplete write, leaving a partial record, and 0 otherwise.
    /// </summary>
    internal static int WritePrinco(PrincoData* princo, _iobuf* fp)
    {
        if (0 == fwrite(&princo->nvars, 4U, 1U, fp))      /* Number of variables */
            return (1);
        if (0 == fwrite(&princo->bias, 4U, 1U, fp))       /* Write "bias" flag */
            return (1);
        if (0 == fwrite((void*)princo->mean, (uint)(princo->nvars * sizeof(double)), 1U, fp))
            return (1);
        if (0 == fwrite((void*)princo->vals, (uint)(princo->nvars * sizeof(double)), 1U, fp))
            return (1);
        // nbytes is the variable count, and nbytes × nbytes × 8 is the byte size of vect, for
        // example 72 for 3 variables.
        uint nbytes = (uint)(princo->nvars);
        if (0 == fwrite((void*)princo->vect, nbytes * nbytes * sizeof(double), 1U, fp))
            return (1);
        return (0);
    }
    internal static void GetDiscrimEigen(Discrim* discrim, double** vals, double** vect)
    {
        *vals = discrim->vals;
        *vect = discrim->vect;
    }
    /// <summary>
    /// Same layout as WritePrinco with ndiscrim inserted after bias, so nvars = 3 gives 132 bytes.
    /// </summary>
    internal static int WriteDiscrim(Discrim* discrim, _iobuf* fp)
    {
        if (0 == fwrite(&discrim->nvars, 4U, 1U, fp))       /* Number of variables */
            return (1);
        if (0 == fwrite(&discrim->bias, 4U, 1U, fp))        /* Write "bias" flag */
            return (1);
        if (0 == fwrite(&discrim->ndiscrim, 4U, 1U, fp))    /* Write "ndiscrim" to follow */
            return (1);
        if (0 == fwrite((void*)discrim->mean, (uint)(discrim->nvars * sizeof(double)), 1U, fp))
            return (1);
        if (0 == fwrite((void*)discrim->vals, (uint)(discrim->nvars * sizeof(double)), 1U, fp))
            return (1);
        uint nbytes = (uint)(discrim->nvars);
        if (0 == fwrite((void*)discrim->vect, nbytes * nbytes * sizeof(double), 1U, fp))
            return (1);
        return (0);
    }
    /// <summary>
    /// Does nothing unless wavelet is nonzero. Otherwise lp_coef goes to axs with its count when
    /// that count is nonzero, and each FFT object present goes through ayi before delete frees its
    /// memory.
    /// </summary>
    internal static void FreeFilter(Filter* filter)
    {
        if (0 != filter->wavelet)
        {
            FFT* fft;
            uint count = (uint)(filter->lp_count);
            if (0 != count)
            {
                axs(filter->lp_coef, count);
            }
            FFT* hfft = (FFT*)(filter->hfft);
            if (null != hfft)
            {
                ayi(hfft);
                delete(hfft);
            }
            if (null != (fft = (FFT*)(filter->fft)))
            {
                ayi(fft);
                delete(fft);
            }
        }
    }
    /// <summary>
    /// The first of two table-shuffled linear congruential streams. On first use, with irn_ready at
    /// 0, it fills 103 ints at byte offset 148 of glob with successive values of irn03 =
    /// (irn03·1366 + 150889) mod 714025, then draws one more as the first selector. Each call uses
    /// the previous output to pick a slot, returns that slot's value and refills the slot with the
    /// next congruential value.
    /// </summary>
    internal static int RandomStream1(NEngGlobal* glob)
    {
        if (0 == glob->irn_ready)
        {
            glob->irn_ready = 1;
            int* dest = (int*)((byte*)glob + 148);
            for (uint j = ((uint)103); 0 < j; j--)
            {
                // As long as irn03 stays below 714025, irn03·1366 + 150889 stays under about
                // 9.76e8, well inside int range, so the product cannot overflow.
                glob->irn03 = (glob->irn03 * 1366 + 150889) % 714025;
                *dest = glob->irn03;
                dest++;
            }
            glob->irn02 = (glob->irn03 = (glob->irn03 * 1366 + 150889) % 714025);
        }
        // irn02 is below 714025, so irn02·103/714025 truncates to a slot between 0 and 102; for
        // example, 357012 gives 51.
        int irn02 = (int)((glob->irn02 * 103.0) / 714025.0);
        glob->irn02 = *((int*)((byte*)glob + 148 + irn02 * 4));
        int irn01 = (glob->irn03 * 1366 + 150889) % 714025;
        glob->irn03 = irn01;
        *((int*)((byte*)glob + 148 + irn02 * 4)) = irn01;
        return (glob->irn02);
    }
    /// <summary>
    /// Same scheme as RandomStream1 with 97 slots at byte offset 568, multiplier 741, increment
    /// 66037 and modulus 312500. The two streams share no state.
    /// </summary>
    internal static int RandomStream2(NEngGlobal* glob)
    {
        if (0 == glob->irn06_ready)
        {
            glob->irn06_ready = 1;
            int* dest = (int*)((byte*)glob + 568);
            for (uint j = ((uint)97); 0 < j; j--)
            {
                glob->irn05 = (glob->irn05 * 741 + 66037) % 312500;
                *dest = glob->irn05;
                dest++;
            }
            glob->irn04 = (glob->irn05 = (glob->irn05 * 741 + 66037) % 312500);
        }
        int irn04 = (int)(glob->irn04 * 97.0 / 312500.0);
        glob->irn04 = *((int*)((byte*)glob + 568 + irn04 * 4));
        int irn05 = (glob->irn05 * 741 + 66037) % 312500;
        glob->irn05 = irn05;
        *((int*)((byte*)glob + 568 + irn04 * 4)) = irn05;
        return (glob->irn04);
    }
    /// <summary>
    /// Splits the seed: the high 16 bits start stream 1 and the low 16 bits start stream 2.
    /// Clearing all three ready flags makes every table refill from the new state on its next use.
    /// iseed = 0x00030005 starts irn03 at 3 and irn05 at 5. A negative seed still gives values
    /// below 65536 because of the masks.
    /// </summary>
    internal static void SeedRandom(NEngGlobal* glob, int iseed)
    {
        glob->irn03 = (iseed >> 16) & 65535;
        glob->irn_ready = 0;
        glob->irn05 = iseed & 65535;
        glob->irn06_ready = 0;
        glob->irn06 = 0;
    }
    /// <summary>
    /// On first use it fills 113 ints at byte offset 960 with combined values and draws one more as
    /// the selector irn07. Each combined value takes a stream 1 draw accepted only below 655360 and
    /// divided by 10 as its high 16 bits, and a stream 2 draw accepted only below 262144 and
    /// divided by 4 as its low 16 bits. Each call then returns the slot picked by the previous
    /// output and refills that slot.
    /// </summary>
    internal static int RandomInt(NEngGlobal* glob)
    {
        if (0 == glob->irn06)
        {
            glob->irn06 = 1;
            int* dest = (int*)((byte*)glob + 960);
            int j = 113;
            for (; ; )
            {
                int x3 = RandomStream1(glob);
                if (x3 < 655360)
                {
                    x3 = x3 / 10;
                    int x2;
                    for (; ; )
                    {
                        x2 = RandomStream2(glob);
                        if (x2 < 262144)
                            break;
                    }
                    *dest = ((x3 << 16) | (x2 / 4));
                    dest += 1;
                    j = j - 1;
                    if (j <= 0)
                        break;
                }
            }
            int x3a;
            int x2a;
            do
            {
                x3a = RandomStream1(glob);
            } while (!(x3a < 655360));
            x3a = x3a / 10;
            do
            {
                x2a = RandomStream2(glob);
            } while (!(x2a < 262144));
            glob->irn07 = ((x3a << 16) | (x2a / 4));
        }
        // The mask clears the sign bit, and 0x7FFFFFFF × 113 × 4.656612873077393E-10 stays just
        // under 113, so the truncated index always lies between 0 and 112.
        int irn07a = (int)((glob->irn07 & 0x7FFFFFFF) * 113.0 * 4.656612873077393E-10);
        int irn07 = *((int*)((byte*)glob + 960 + irn07a * 4));
        glob->irn07 = irn07;
        int x3b;
        do
        {
            x3b = RandomStream1(glob);
        } while (!(x3b < 655360));
        x3b = x3b / 10;
        int x2b;
        do
        {
            x2b = RandomStream2(glob);
        } while (!(x2b < 262144));
        *((int*)((byte*)glob + 960 + irn07a * 4)) = (x3b << 16) | (x2b / 4);
        return (irn07);
    }
    /// <summary>
    /// Combines two masked draws, with irn07 giving the coarse part and irn08 the fine part, and
    /// scales the sum. A result that rounds to 1.0 or more is drawn again, so the value lies in [0,
    /// 1).
    /// </summary>
    internal static double UniformRandom(NEngGlobal* glob)
    {
        double value;
        int irn07;
        int irn08;
        do
        {
            irn07 = RandomInt(glob) & 0x7fffffff;
            irn08 = RandomInt(glob) & 0x7fffffff;
            value = ((double)(irn08) * 4.656612873077393E-10 + (double)irn07) * 4.656612873077393E-10;
        }
        while (
         value >= 1.0
         );
        return value;
    }
    /// <summary>
    /// domain 1 goes to axd; every other domain value goes to axe.
    /// </summary>
    internal static double ComputeGradient(MLFN* net, TrainingSet* tptr, double* work1, double* work2, double* grad)
    {
        if (net->domain == 1)
        {
            return (axd(net, tptr, work1, work2, grad));
        }

        return (axe(net, tptr, work1, work2, grad));
    }
    /// <summary>
    /// Adds the loss for output iout to *err and stores the negative derivative of that loss with
    /// respect to the output in deriv[iout]. Callers accumulate err across outputs and step along
    /// deriv. Type 1 is squared error: output 0.8 and target 1 give diff -0.2, err += 0.04 and
    /// deriv 0.4. Type 2 is absolute error, with deriv equal to -sign(diff). Any other type changes
    /// nothing.
    /// </summary>
    internal static void RealErrorTerm(MLFN* net, int nout, int iout, double* outs, double target, double* err, double* deriv)
    {
        double diff, d2, denom, bot, top, output;
        output = *(((outs) + iout));
        diff = output - target;
        double t = diff * diff;
        switch (net->pt_error_type)
        {
            case 1:
                *err = *err + t;
                *(((deriv) + iout)) = diff * -2.0;
                break;
            case 2:
                *err = System.Math.Abs(diff) + *err;
                if (diff < 0.0)
                {
                    *(((deriv) + iout)) = 1.0;
                }
                else if (diff > 0.0)
                {
                    *(((deriv) + iout)) = -1.0;
                }
                else
                {
                    *(((deriv) + iout)) = 0.0;
                }
                break;
            case 3:
                // Type 3 divides the squared error by 1 - output², floored at 1e-10 so that
                // outputs at ±1 do not divide by zero; deriv is minus the derivative of that
                // ratio.
                d2 = 1.0 - (output * output);
                if (d2 < 1e-10)
                {
                    d2 = 1e-10;
                }
                *err = (t / d2) + *err;
                *(((deriv) + iout)) = ((outs[iout] * t / d2) + diff) * (-2.0 / d2);
                break;
            case 4:
                // Type 4 maps output and target from (-1, 1) to (v + 1)/2 and adds the
                // cross-entropy top·ln(top/d2) + (1-top)·ln((1-top)/(1-d2)); clamping the output
                // keeps d2 away from 0 and 1. For target 0 and output 0.6, top = 0.5 and d2 = 0.8,
                // so err grows by about 0.223 and deriv is -0.9375, which pushes the output down.
                if (output < -0.99999999)
                {
                    output = -0.99999999;
                }
                else if (output > 0.99999999)
                {
                    output = 0.99999999;
                }
                bot = output + 1.0;
                top = (target + 1.0) * 0.5;
                d2 = bot * 0.5;
                denom = 1.0 - top;
                t = denom / (1.0 - d2);
                *err = (((System.Math.Log(top / d2)) * top + (System.Math.Log(t)) * denom) + *err);
                *(((deriv) + iout)) = (t - (target + 1.0) / bot) * -0.5;
                break;

            default:
                break;
        }
    }
    /// <summary>
    /// Complex counterpart of RealErrorTerm. Output iout occupies outs[2·iout] and outs[2·iout +
    /// 1], and deriv is written at the same two positions. Type 1 adds |out - target|². Type 2 adds
    /// |out - target| with deriv equal to minus the unit error vector, or sets deriv to 0 when the
    /// error is zero. Type 3 divides by 1 - |out|², floored at 1e-10. Other types, including 4,
    /// change nothing.
    /// </summary>
    internal static void ComplexErrorTerm(MLFN* net, int nout, int iout, double* outs, double target_r, double target_i, double* err, double* deriv)
    {
        int t;
        double m, out_re, out_im, out_r, out_i, denom, scale;
        t = (iout << 1);
        out_re = *(((outs) + t));
        out_r = out_re - target_r;
        out_im = *(((outs) + t + 1));
        out_i = out_im - target_i;
        double d2 = out_i * out_i + out_r * out_r;
        switch (net->pt_error_type)
        {
            case 1:
                *err = *err + d2;
                *(((deriv) + t)) = out_r * -2.0;
                *(((deriv) + t + 1)) = out_i * -2.0;
                break;
            case 2:
                if (d2 == 0.0)
                {
                    *(((deriv) + t + 1)) = 0.0;
                    *(((deriv) + t)) = 0.0;
                }
                else
                {
                    m = System.Math.Sqrt(d2);
                    *err = *err + m;
                    *(((deriv) + t)) = -(out_r / m);
                    *(((deriv) + t + 1)) = -(out_i / m);
                }
                break;

            case 3:
                denom = 1.0 - (out_re * out_re) - (out_im * out_im);
                if (denom < 1e-10)
                {
                    denom = 1e-10;
                }
                *err = (d2 / denom) + *err;
                scale = -2.0 / denom;
                *(((deriv) + t)) = ((*(((outs) + t))) * d2 / denom + out_r) * scale;
                *(((deriv) + t + 1)) = ((*(((outs) + t + 1))) * d2 / denom + out_i) * scale;
                break;

            default:
                break;
        }
    }
    /// <summary>
    /// domain 1 goes to axl; every other value goes to axn.
    /// </summary>
    internal static double ComputeAlphaBeta(MLFN* net, TrainingSet* tptr, double* work1, double* work2, double* alpha, double* beta)
    {

        if (net->domain == 1)
        {
            return (axl(net, tptr, work1, work2, alpha, beta));
        }

        return (axn(net, tptr, work1, work2, alpha, beta));
    }

    /// <summary>
    /// Forward pass for one input vector through zero, one or two hidden layers, chosen by nhid1
    /// and nhid2. Hidden neurons are always nonlinear, and only the output layer follows outlin.
    /// Neuron j's coefficients start at j times its layer's row stride (nin_n, nhid1_n or nhid2_n).
    /// In domains 2 and 4, aub writes two doubles per neuron, hence the 2·j offsets. A domain
    /// outside the listed cases computes nothing, and 0 is returned in every case.
    /// </summary>
    internal static int Trial(MLFN* net, double* input)
    {
        if (0 == net->nhid1)
        {
            switch (net->domain)
            {
                case 1:
                    for (int j = 0; j < net->nout; ++j)
                    {
                        RealNeuron(net->nglob, input, net->out_coefs + j * net->nin_n,
                            net->outputs + j, net->nin, net->outlin);
                    }
                    break;
                case 2:
                    for (int j = 0; j < net->nout; ++j)
                    {
                        aub(net->nglob, input, net->out_coefs + j * net->nin_n,
                            net->outputs + 2 * j, net->nin, net->outlin);
                    }
                    break;
                case 3:
                    for (int j = 0; j < net->nout; ++j)
                    {
                        ComplexNeuron(net->nglob, input, net->out_coefs + j * net->nin_n,
                            net->outputs + j, net->nin, net->outlin);
                    }
                    break;
            }
        }
        else if (0 == net->nhid2)
        {
            switch (net->domain)
            {
                case 1:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        RealNeuron(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        RealNeuron(net->nglob, net->hid1, net->out_coefs + j * net->nhid1_n,
                            net->outputs + j, net->nhid1, net->outlin);
                    }
                    break;
                case 2:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        aub(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + 2 * j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        aub(net->nglob, net->hid1, net->out_coefs + j * net->nhid1_n,
                            net->outputs + 2 * j, net->nhid1, net->outlin);
                    }
                    break;
                case 3:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        ComplexNeuron(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        RealNeuron(net->nglob, net->hid1, net->out_coefs + j * net->nhid1_n,
                            net->outputs + j, net->nhid1, net->outlin);
                    }
                    break;
                // Domain 4 keeps hidden values in the two-double slots written by aub, and only
                // the output layer, through ComplexNeuron, reduces them to one real value per
                // output.
                case 4:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        aub(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + 2 * j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        ComplexNeuron(net->nglob, net->hid1, net->out_coefs + j * net->nhid1_n,
                            net->outputs + j, net->nhid1, net->outlin);
                    }
                    break;
            }
        }
        else
        {
            switch (net->domain)
            {
                case 1:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        RealNeuron(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nhid2; ++j)
                    {
                        RealNeuron(net->nglob, net->hid1, net->hid2_coefs + j * net->nhid1_n,
                            net->hid2 + j, net->nhid1, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        RealNeuron(net->nglob, net->hid2, net->out_coefs + j * net->nhid2_n,
                            net->outputs + j, net->nhid2, net->outlin);
                    }
                    break;
                case 2:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        aub(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + 2 * j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nhid2; ++j)
                    {
                        aub(net->nglob, net->hid1, net->hid2_coefs + j * net->nhid1_n,
                            net->hid2 + 2 * j, net->nhid1, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        aub(net->nglob, net->hid2, net->out_coefs + j * net->nhid2_n,
                            net->outputs + 2 * j, net->nhid2, net->outlin);
                    }
                    break;
                case 3:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        ComplexNeuron(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nhid2; ++j)
                    {
                        RealNeuron(net->nglob, net->hid1, net->hid2_coefs + j * net->nhid1_n,
                            net->hid2 + j, net->nhid1, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        RealNeuron(net->nglob, net->hid2, net->out_coefs + j * net->nhid2_n,
                            net->outputs + j, net->nhid2, net->outlin);
                    }
                    break;
                case 4:
                    for (int j = 0; j < net->nhid1; ++j)
                    {
                        aub(net->nglob, input, net->hid1_coefs + j * net->nin_n,
                            net->hid1 + 2 * j, net->nin, 0);
                    }
                    for (int j = 0; j < net->nhid2; ++j)
                    {
                        aub(net->nglob, net->hid1, net->hid2_coefs + j * net->nhid1_n,
                            net->hid2 + 2 * j, net->nhid1, 0);
                    }
                    for (int j = 0; j < net->nout; ++j)
                    {
                        ComplexNeuron(net->nglob, net->hid2, net->out_coefs + j * net->nhid2_n,
                            net->outputs + j, net->nhid2, net->outlin);
                    }
                    break;
            }
        }
        return 0;
    }
    /// <summary>
    /// Writes nn_nwts doubles as one block, where the shift by 3 multiplies by 8 bytes, and judges
    /// success by the stream's error flag rather than by fwrite's return. ReadWeights reports 2 in
    /// the same way.
    /// </summary>
    internal static int WriteWeights(MLFN* net, _iobuf* fp)
    {
        fwrite(net->weights, ((uint)((net->nn_nwts) << 3)), 1U, fp);
        return (ferror(fp) == 0) ? 0 : 1;
    }
    internal static int ReadWeights(MLFN* net, _iobuf* fp)
    {
        fread(net->weights, ((uint)((net->nn_nwts) << 3)), 1U, fp);
        return (ferror(fp) == 0) ? 0 : 2;
    }
    /// <summary>
    /// Runs ayj on the n-element real/imag arrays with direction 1 and then post-processes in
    /// place. Element 0 becomes the sum and the difference of its two parts. Each i below nby2 is
    /// then combined with n - i: for n = 8 the pairs are (1,7), (2,6) and (3,5), with index 4 left
    /// as ayj produced it, and for n = 7 they are (1,6), (2,5) and (3,4).
    /// </summary>
    internal static void RealFft(FFT* fft, double* real, double* imag)
    {
        ayj(fft, real, imag, 1);
        double tmp1 = *real;

        *real = *imag + tmp1;
        *imag = tmp1 - *imag;

        double wtemp, wpi;
        int k;
        int n = fft->nn_n;

        double theta = System.Math.PI / n;

        // wpr = -2 sin²(θ/2) = cos θ - 1 and wpi = sin θ, so (wr, wi) starts at (cos θ, sin θ).
        // The two update lines rotate it by θ on each step without calling sin or cos again, so at
        // step i it holds (cos iθ, sin iθ) with θ = π/n.
        tmp1 = System.Math.Sin(theta * 0.5);
        double wpr = tmp1 * -2.0 * tmp1;
        double wr = wpr + 1.0;
        wpi = System.Math.Sin(theta);
        double wi = wpi;
        int nby2;
        if ((n % 2) != 0)
        {
            nby2 = (n / 2) + 1;
        }
        else
        {
            nby2 = n / 2;
        }

        for (int i = 1; i < nby2; ++i)
        {
            k = fft->nn_n - i;
            double rp = real[i];
            double rm = real[k];
            double tmpsr = (rp + rm) * 0.5;
            double ip = imag[i];
            double im = imag[k];
            double tmpsi = (ip - im) * 0.5;
            double tmpdi = (ip + im) * 0.5;
            double tmpdr = (rp - rm) * -0.5;
            double h1r = tmpdi * wr;
            double h1r1 = tmpdr * wi;
            real[i] = h1r - h1r1 + tmpsr;
            double h1i = tmpdi * wi + tmpdr * wr;
            imag[i] = h1i + tmpsi;
            real[k] = h1r1 - h1r + tmpsr;
            imag[k] = h1i - tmpsi;

            wtemp = wr;
            wr = (wpr * wr) - (wpi * wi) + wr;
            wi = (wi * wpr) + (wpi * wtemp) + wi;
        }
    }
    /// <summary>
    /// Undoes RealFft's steps in reverse order: first the pair combination with angle -π/n, then
    /// element 0's sum and difference with halving, then ayj with direction -1, and finally
    /// division of every element by n. For n = 4, each value is multiplied by 0.25 at the end.
    /// </summary>
    internal static void RealInverseFft(FFT* fft, double* real, double* imag)
    {
        double tmp1;
        double theta;
        double wtemp, wpi;
        int n = fft->nn_n;
        int k;

        theta = -System.Math.PI / n;

        tmp1 = System.Math.Sin(theta * 0.5);
        double wpr = tmp1 * -2.0 * tmp1;
        double wr = wpr + 1.0;
        wpi = System.Math.Sin(theta);
        double wi = wpi;

        int nby2;
        if ((n % 2) != 0)
        {
            nby2 = (n / 2) + 1;
        }
        else
        {
            nby2 = n / 2;
        }

        for (int i = 1; i < nby2; ++i)
        {
            k = fft->nn_n - i;
            double rp = real[i];
            double rm = real[k];
            double tmpdr = (rp + rm) * 0.5;
            double tmpsi = (rp - rm) * 0.5;
            double ip = imag[i];
            double im = imag[k];
            double tmpsr = (ip - im) * 0.5;
            double tmpdi = (ip + im) * -0.5;
            double h1r = tmpdi * wr;
            double h1r1 = tmpsi * wi;
            real[i] = h1r - h1r1 + tmpdr;
            double h1i = tmpdi * wi + tmpsi * wr;
            imag[i] = h1i + tmpsr;
            real[k] = h1r1 - h1r + tmpdr;
            imag[k] = h1i - tmpsr;

            wtemp = wr;
            wr = (wpr * wr) - (wpi * wi) + wr;
            wi = (wi * wpr) + (wpi * wtemp) + wi;
        }

        tmp1 = *real;
        *real = (*imag + tmp1) * 0.5;
        *imag = (tmp1 - *imag) * 0.5;

        ayj(fft, real, imag, -1);

        int npts = fft->nn_n;
        tmp1 = 1.0 / npts;
        for (int i = 0; i < fft->nn_n; ++i)
        {
            imag[i] = imag[i] * tmp1;
            real[i] = real[i] * tmp1;
        }
    }
    /// <summary>
    /// Reorders real and imag in place for the mixed-radix factors in factors. index serves as
    /// scratch: index[0] receives nspan·inc and the following entries receive the spans of
    /// successive factors. Square factors are handled first by direct swaps. If factors remain
    /// after that, their permutation is built in index, its cycles are marked with negative
    /// entries, and the elements are moved cycle by cycle through work1 and work2 in chunks of at
    /// most max_factor·inc values. factors and index are both modified.
    /// </summary>
    internal static void permute(double* real, double* imag, int ntot, int npts, int nspan, int inc, int n_facs, int n_sq_facs, double* work1, double* work2, int* index, int* factors, int max_factor)
    {
        int cycle_start = 0;
        int span = nspan * inc;
        *index = span;
        int limit = span - 1;
        int total = ntot * inc;
        int stride = span / npts;
        double sw;

        // k starts at 2·n_sq_facs, or one less if that reaches n_facs, and the loop fills index
        // from both ends: index[i+1] = index[i]/factors[i] going down and index[k] =
        // index[k+1]·factors[i] going up.
        if (n_sq_facs != 0)
        {
            int i = 0;
            int k = n_sq_facs << 1;
            if (k >= n_facs)
                k--;
            index[k + 1] = stride;
            do
            {
                index[i + 1] = index[i] / factors[i];
                index[k] = index[k + 1] * factors[i];
                i++;
                k--;
            } while (i < k);

            int from = stride;
            int step = index[1];
            int to = step;
            int last_sq = index[k + 1];
            int level = 1;

            // Each swap here moves stride consecutive elements spaced by inc, and jump = span -
            // stride advances from one block to the next.
            if (npts != ntot)
            {
                /* Multivariate case */
                int jump = span - stride;
                int bound = total - 1;
                while (true)
                {
                    int top = from + stride;
                    while (from < top)
                    {
                        sw = real[from]; real[from] = real[to]; real[to] = sw;
                        sw = imag[from]; imag[from] = imag[to]; imag[to] = sw;
                        from += inc;
                        to += inc;
                    }
                    from += jump;
                    to += jump;
                    if (from < bound)
                        continue;
                    from = stride - total + from;
                    to = step - total + to;
                    if (to < limit)
                        continue;
                    bool restart = false;
                    // Mixed-radix digit counter: while to passes index[level-1], the carry moves
                    // up one level; once it stays below, the counter drops back to level 1 and
                    // scanning resumes. Only pairs with from < to are swapped, so each pair is
                    // exchanged once.
                    while (true)
                    {
                        level++;
                        to = index[level] - index[level - 2] + to;
                        if (to < index[level - 1])
                        {
                            level = 1;
                            do
                            {
                                if (from < to)
                                {
                                    restart = true;
                                    break;
                                }
                                from += stride;
                                to += step;
                            } while (to < limit);
                            if (restart || from >= limit)
                                break;
                        }
                    }
                    if (!restart)
                        break;
                }
            }
            else
            {
                /* Single variate case */
                while (true)
                {
                    do
                    {
                        sw = real[from]; real[from] = real[to]; real[to] = sw;
                        sw = imag[from]; imag[from] = imag[to]; imag[to] = sw;
                        from += inc;
                        to += step;
                    } while (to < limit);
                    bool restart = false;
                    while (true)
                    {
                        level++;
                        to = index[level] - index[level - 2] + to;
                        if (to < index[level - 1])
                        {
                            level = 1;
                            do
                            {
                                if (from < to)
                                {
                                    restart = true;
                                    break;
                                }
                                from += inc;
                                to += step;
                            } while (to < limit);
                            if (restart || from >= limit)
                                break;
                        }
                    }
                    if (!restart)
                        break;
                }
            }
            stride = last_sq;
        }

        if (n_sq_facs * 2 + 1 < n_facs)  /* Skip this if we are finished */
        {
            int span_step = index[n_sq_facs];
            int j = n_facs - n_sq_facs;
            factors[j] = 1;  /* Factor of 1 at end for special loop purposes */
            j--;
            if (j > n_sq_facs)
            {
                // Turns the remaining factors into running products from the end, so each entry
                // becomes the product of itself and every later factor up to the trailing 1.
                int* f = factors + j - 1;
                int count = j - n_sq_facs;
                do
                {
                    *f = f[1] * *f;
                    f--;
                    count--;
                } while (count > 0);
            }

            j = factors[n_sq_facs];
            n_sq_facs++;
            int n_perm = j - 1;
            int fi = n_sq_facs;
            int fac = factors[n_sq_facs];
            int offset = 0;
            int filled = 0;
            // Builds the permutation for the non-square factors in index[0 .. n_perm-1] by
            // counting with mixed-radix carries over factors.
            if (0 < n_perm)
            {
                do
                {
                    offset = fac + offset;
                    if (offset >= j)
                    {
                        offset -= j;
                        j = fac;
                        fi++;
                        fac = factors[fi];
                    }
                    else
                    {
                        j = factors[n_sq_facs - 1];
                        fi = n_sq_facs;
                        fac = factors[n_sq_facs];
                        index[filled] = offset;
                        filled++;
                    }
                } while (filled < n_perm);
            }

            /*
             * Mark the permutation cycles with negative values
             */
            int pos = 0;
            while (true)
            {
                // Each cycle is walked once and its entries are negated as they are visited, so
                // later scans skip them. A fixed point is negated in place, and cycle_start
                // records where the last longer cycle closed.
                while (index[pos] < 0)
                    pos++;
                int next = index[pos];
                pos++;
                if (next != pos)
                {
                    do
                    {
                        int at = next - 1;
                        next = index[at];
                        index[at] = -next;
                    } while (next != pos);
                    cycle_start = next;
                }
                else
                {
                    index[pos - 1] = -pos;
                    if (pos == n_perm)
                        break;
                }
            }

            // Each cycle is rotated in chunks of at most max_factor·inc elements: one chunk is
            // saved to work1 and work2, the elements along the cycle are shifted into place, and
            // the saved chunk fills the last slot. The outer loop steps back one span_step block
            // at a time until total drops below zero.
            max_factor = inc * max_factor;
            int cycle = cycle_start;
            total -= span_step;
            if (total >= 0)
            {
                int base_offset = total - inc;
                while (true)
                {
                    cycle--;
                    if (index[cycle] >= 0)
                    {
                        int remaining = stride;
                        int* entry = index + cycle;
                        int stop = cycle + 1;
                        do
                        {
                            int chunk = remaining <= max_factor ? remaining : max_factor;
                            remaining -= chunk;
                            int link = *entry;
                            int lo = link * stride + base_offset + remaining;
                            int hi = lo + chunk;
                            double* w1 = work1;
                            double* w2 = work2;
                            do
                            {
                                *w1++ = real[hi];
                                *w2++ = imag[hi];
                                hi -= inc;
                            } while (hi != lo);
                            do
                            {
                                hi = lo + chunk;
                                int shift = (link + index[link - 1]) * stride;
                                do
                                {
                                    real[hi] = real[hi - shift];
                                    imag[hi] = imag[hi - shift];
                                    hi -= inc;
                                } while (hi != lo);
                                lo -= shift;
                                link = -index[link - 1];
                            } while (link != stop);
                            hi = lo + chunk;
                            w1 = work1;
                            w2 = work2;
                            do
                            {
                                real[hi] = *w1++;
                                imag[hi] = *w2++;
                                hi -= inc;
                            } while (hi != lo);
                        } while (remaining != 0);
                        if (cycle == 0)
                        {
                            cycle = cycle_start;
                            total -= span_step;
                            base_offset -= span_step;
                            if (total < 0)
                                break;
                        }
                    }
                }
            }
        }
    }
    /// <summary>
    /// Sums C(n, k)·p^k·(1-p)^(n-k) for k from start to stop. The coefficient is the product of
    /// (n-k+j)/j for j from k down to 1, so n = 4 and k = 2 give 4/2 · 3/1 = 6. p is clamped away
    /// from 0 and 1 so both logs stay finite, and the powers come from exp of the log terms.
    /// </summary>
    internal static double BinomialCdf(NEngGlobal* glob, int start, int stop, int n, double p)
    {
        if (p <= 0.0)
        {
            p = 1e-14;
        }
        else if (p >= 1.0)
        {
            p = 0.99999999999999;
        }
        double log_p = System.Math.Log(p);
        double log_q = System.Math.Log(1.0 - p);
        double sum = 0.0;
        int failures = n - start;
        for (int k = start; k <= stop; ++k, --failures)
        {
            double coef = 1.0;
            for (int j = k; j != 0; --j)
            {
                coef = (failures + j) * coef;
                coef = coef / j;
            }
            sum = System.Math.Exp(k * log_p) * coef * System.Math.Exp(failures * log_q) + sum;
        }
        return sum;
    }
    /// <summary>
    /// Finds p at which the probability of at most m successes in n trials equals limit. It returns
    /// that p, or -1.0 if 100 refinement steps do not reach the 1e-7 tolerance. f(p) = limit -
    /// BinomialCdf starts at limit - 1 for p = 0 and rises as p grows, so a forward scan in steps
    /// of 0.1 looks for the first positive value, which brackets the root.
    /// </summary>
    internal static double SolveBinomialProbability(NEngGlobal* glob, int n, int m, double limit)
    {
        double lo = 0.0;
        double f_lo = limit - 1.0;
        double hi = 0.1;
        double f_hi;
        do
        {
            f_hi = limit - BinomialCdf(glob, 0, m, n, hi);
            if (System.Math.Abs(f_hi) < 1e-07)
                return hi;
            if (f_hi > 0.0)
                break;
            lo = hi;
            f_lo = f_hi;
            hi = hi + 0.1;
        } while (hi < 1.0);

        for (int iter = 0; iter < 100; ++iter)
        {
            double mid = (hi + lo) * 0.5;
            if (hi - lo < 1e-07)
                return mid;
            double f_mid = limit - BinomialCdf(glob, 0, m, n, mid);
            if (System.Math.Abs(f_mid) < 1e-07)
                return mid;
            // Each step evaluates the midpoint and then an exponential-fit estimate x = mid + (lo
            // - mid)·f_mid / √(f_mid² - f_lo·f_hi). With f_lo < 0 < f_hi the root stays real, and
            // the bracket shrinks to whichever pair of points still differs in sign.
            double x = (lo - mid) * f_mid / System.Math.Sqrt(f_mid * f_mid - f_hi * f_lo) + mid;
            double f_x = limit - BinomialCdf(glob, 0, m, n, x);
            if (System.Math.Abs(f_x) < 1e-07)
                return x;
            if (f_mid < 0.0 && f_x > 0.0)
            {
                lo = mid;
                f_lo = f_mid;
                hi = x;
                f_hi = f_x;
            }
            else if (f_x < 0.0)
            {
                if (f_mid > 0.0)
                {
                    lo = x;
                    f_lo = f_x;
                    hi = mid;
                    f_hi = f_mid;
                }
                else
                {
                    lo = x;
                    f_lo = f_x;
                }
            }
            else
            {
                hi = x;
                f_hi = f_x;
            }
        }
        return -1.0;
    }
    /// <summary>
    /// Bit 0 of deleteFlags also frees the object after azd. The pointer is returned either way.
    /// </summary>
    internal static void* DestroyOrthog(Orthog* orthog, uint deleteFlags)
    {
        azd(orthog);
        if ((deleteFlags & 1) != 0)
        {
            delete(orthog);
        }
        return orthog;
    }
    internal static double ComputeError(PNNet* net, TrainingSet* tptr)
    {
        return azy(net, tptr, 0);
    }
    /// <summary>
    /// Bit 0 of deleteFlags also frees the object after bdh.
    /// </summary>
    internal static void* DestroyStrings(Strings* strings, uint deleteFlags)
    {
        bdh(strings);
        if ((deleteFlags & 1) != 0)
        {
            delete(strings);
        }
        return strings;
    }
    /// <summary>
    /// bal runs only when bak returns 0. A nonzero result from either check gives -1, and 0 means
    /// both passed.
    /// </summary>
    internal static int CheckTrainingData(NEngGlobal* glob, TrainingSet* trnset, Network* net, sbyte* error)
    {
        if (bak(glob, trnset, net, error) != 0)
            return -1;
        return bal(glob, trnset, net, error) == 0 ? 0 : -1;
    }
    internal static void DisplayTitle(NEngGlobal* glob, sbyte* title)
    {
    }
    internal static void DisplayClear(NEngGlobal* glob)
    {
    }
    internal static void DisplayText(NEngGlobal* glob, sbyte* text)
    {
    }
    internal static void DisplayStatus(NEngGlobal* glob, sbyte* text)
    {
    }
    /// <summary>
    /// If the pending keys include Escape (27) as the first one read, a stop is requested; any
    /// other key is discarded together with every key behind it and gives 0 without asking the
    /// engine. With no key pending, the managed engine is asked instead. glob is cast to cc*, so
    /// its first pointer-sized word must hold the GCHandle set up by AllocEngineRoot and SetEngine.
    /// </summary>
    internal static int UserStopRequested(NEngGlobal* glob)
    {
        if (_kbhit() != 0)
        {
            int key = _getch();
            while (_kbhit() != 0)
                _getch();
            return key == 27 ? 1 : 0;
        }
        return GetEngine((cc*)glob).RaiseStopCheckIfTraining() ? 1 : 0;
    }
    /// <summary>
    /// Sorts data[first..last] ascending in place around a middle-element pivot. After partitioning
    /// it recurses into the left part and handles the right part by looping in the same frame. When
    /// lo and hi meet, both step past that element without a swap.
    /// </summary>
    internal static void QuickSort(NEngGlobal* glob, int first, int last, double* data)
    {
        while (true)
        {
            // The pivot value is copied before partitioning, so swaps that move the pivot element
            // do not change what is compared.
            double pivot = data[(first + last) / 2];
            int lo = first;
            int hi = last;
            do
            {
                while (pivot > data[lo])
                    lo++;
                while (pivot < data[hi])
                    hi--;
                if (lo == hi)
                {
                    lo++;
                    hi--;
                }
                else if (lo < hi)
                {
                    double tmp = data[lo];
                    data[lo] = data[hi];
                    lo++;
                    data[hi] = tmp;
                    hi--;
                }
            } while (lo <= hi);
            if (first < hi)
                QuickSort(glob, first, hi, data);
            if (lo >= last)
                break;
            first = lo;
        }
    }
    /// <summary>
    /// Box–Muller: u is drawn again while it is 0 so log(u) stays finite, and the angle is a second
    /// uniform draw times 2π. Only the cosine value is returned.
    /// </summary>
    internal static double NormalRandom(NEngGlobal* glob)
    {
        double u;
        do
        {
            u = UniformRandom(glob);
        } while (u <= 0.0);
        return System.Math.Cos(UniformRandom(glob) * 6.283185307179586) * System.Math.Sqrt(System.Math.Log(u) * -2.0);
    }
    /// <summary>
    /// Uses the same transform as NormalRandom but keeps both values from one pair of uniform
    /// draws, the sine value in *x1 and the cosine value in *x2.
    /// </summary>
    internal static void NormalRandomPair(NEngGlobal* glob, double* x1, double* x2)
    {
        double u;
        do
        {
            u = UniformRandom(glob);
        } while (u <= 0.0);
        u = System.Math.Sqrt(System.Math.Log(u) * -2.0);
        double angle = UniformRandom(glob) * 6.283185307179586;
        *x1 = System.Math.Sin(angle) * u;
        *x2 = System.Math.Cos(angle) * u;
    }
    /// <summary>
    /// Draws from a gamma distribution of shape v/2. v = 1 squares a normal value and halves it,
    /// and v = 2 returns the exponential -ln U. Larger v use rejection with a tangent proposal
    /// centred on shape = v/2 - 1 with spread √(v - 1). A candidate is kept when x &gt; 0 and a
    /// fresh uniform lies below (1 + tan²)·exp(shape·ln(x/shape) - y).
    /// </summary>
    internal static double GammaRandom(NEngGlobal* glob, int v)
    {
        double x;
        switch (v)
        {
            case 1:
                x = NormalRandom(glob);
                return x * 0.5 * x;
            case 2:
                do
                {
                    x = UniformRandom(glob);
                } while (!(x > 0.0));
                return -System.Math.Log(x);
        }
        double dv = v;
        double shape = dv * 0.5 - 1.0;
        double root = System.Math.Sqrt(dv - 1.0);
        double tangent, y;
        do
        {
            tangent = System.Math.Tan(UniformRandom(glob) * 3.141592653589793);
            y = tangent * root;
            x = y + shape;
        } while (x <= 0.0 || !(UniformRandom(glob) <= System.Math.Exp(System.Math.Log(x / shape) * shape - y) * (tangent * tangent + 1.0)));
        return x;
    }
    /// <summary>
    /// Fills x with normal values two at a time, plus one NormalRandom when nvars is odd, then
    /// scales by 1/√Σx² so the vector has length 1. For nvars = 3, one pair fills x[0] and x[1] and
    /// a single draw fills x[2].
    /// </summary>
    internal static void RandomUnitVector(NEngGlobal* glob, int nvars, double* x)
    {
        double sum = 0.0;
        int pairs = nvars / 2;
        if (0 < pairs)
        {
            double* p = x;
            for (uint i = (uint)pairs; i > 0; --i)
            {
                NormalRandomPair(glob, p, p + 1);
                double second = p[1];
                double first = p[0];
                sum = first * first + second * second + sum;
                p += 2;
            }
        }
        if (nvars % 2 != 0)
        {
            double last = NormalRandom(glob);
            x[nvars - 1] = last;
            sum = last * last + sum;
        }
        sum = 1.0 / System.Math.Sqrt(sum);
        while (nvars != 0)
        {
            nvars--;
            x[nvars] = x[nvars] * sum;
        }
    }
    /// <summary>
    /// For n = 1 the result is the tangent of a uniform angle in [-π/2, π/2), shrunk by 0.99999999
    /// so the tangent stays finite, times scale. For n &gt; 1 it is a direction from
    /// RandomUnitVector scaled by √(g/g1)·scale, where g = GammaRandom(n) and g1 = GammaRandom(1).
    /// That radius is reached through r = g/(g1 + g), since r/(1 - r) = g/g1, and when r reaches 1
    /// the radius is capped at 1e10.
    /// </summary>
    internal static void CauchyRandom(NEngGlobal* glob, int n, double scale, double* x)
    {
        if (n == 1)
        {
            *x = System.Math.Tan((UniformRandom(glob) * 3.141592653589793 - 1.5707963267948966) * 0.99999999) * scale;
        }
        else
        {
            RandomUnitVector(glob, n, x);
            double g = GammaRandom(glob, n);
            double radius = g / (GammaRandom(glob, 1) + g);
            if (radius < 1.0)
            {
                radius = System.Math.Sqrt(radius / (1.0 - radius)) * scale;
            }
            else
            {
                radius = 1e+10;
            }
            while (n != 0)
            {
                n--;
                x[n] = x[n] * radius;
            }
        }
    }
    /// <summary>
    /// dens 0 sets each coordinate to center plus a normal step of size temp, and dens 1 adds a
    /// CauchyRandom step of scale temp to center. Any other dens leaves x untouched. center and x
    /// must each hold nvars values.
    /// </summary>
    internal static void Perturb(NEngGlobal* glob, int nvars, double* center, double* x, double temp, int dens)
    {
        if (dens != 0)
        {
            if (dens == 1)
            {
                CauchyRandom(glob, nvars, temp, x);
                long center_delta = (byte*)center - (byte*)x; // a 64-bit distance
                while (nvars != 0)
                {
                    nvars--;
                    *x = *((double*)((byte*)x + center_delta)) + *x;
                    x++;
                }
            }
        }
        else
        {
            while (nvars != 0)
            {
                nvars--;
                *x = NormalRandom(glob) * temp + *center;
                x++;
                center++;
            }
        }
    }
    /// <summary>
    /// Returns √(x² + y²) by factoring out the larger magnitude, so the squaring cannot overflow
    /// for large inputs; x = 3 and y = 4 give a ratio of 0.75 and 4·√1.5625 = 5.
    /// </summary>
    internal static double root_ss(double x, double y)
    {
        if (x < 0.0)
        {
            x = -x;
        }
        if (y < 0.0)
        {
            y = -y;
        }
        double ratio;
        if (x >= y)
        {
            ratio = y / x;
            return System.Math.Sqrt(ratio * ratio + 1.0) * x;
        }
        if (y == 0.0)
        {
            return 0.0;
        }
        ratio = x / y;
        return System.Math.Sqrt(ratio * ratio + 1.0) * y;
    }
    /// <summary>
    /// Sets up SVD storage for an nrows × ncols matrix stored row by row; it needs nrows ≥ ncols,
    /// and otherwise ok is 0 and nothing is allocated. a holds nrows·ncols doubles, b holds nrows,
    /// w and work hold ncols each, v holds ncols², and u holds a second a-sized copy only when
    /// save_a is nonzero. If any allocation fails, everything taken so far is freed and ok is 0.
    /// For 3 × 2 the five arrays take 48, 16, 32, 24 and 16 bytes.
    /// </summary>
    internal static SingularValueDecomp* SvdCreate(SingularValueDecomp* svd, NEngGlobal* p_nglob, int nrows, int ncols, int save_a)
    {
        svd->nglob = p_nglob;
        if (ncols > nrows)
        {
            svd->ok = 0;
            svd->cols = 0;
            svd->rows = 0;
            return svd;
        }

        uint size = (uint)(nrows * ncols * 8);
        void* a = malloc(size);
        svd->a = (double*)a;
        void* w = malloc((uint)(ncols * 8));
        svd->w = (double*)w;
        void* v = malloc((uint)(ncols * ncols << 3));
        svd->v = (double*)v;
        void* b = malloc((uint)(nrows << 3));
        svd->b = (double*)b;
        void* work = malloc((uint)(ncols * 8));
        svd->work = (double*)work;
        if (save_a != 0)
            svd->u = (double*)malloc(size);
        else
            svd->u = null;

        if (a != null && w != null && v != null && b != null && work != null && (save_a == 0 || svd->u != null))
        {
            svd->ok = 1;
            svd->rows = nrows;
            svd->cols = ncols;
            return svd;
        }

        if (a != null)
            free(a);
        if (w != null)
            free(w);
        if (v != null)
            free(v);
        if (b != null)
            free(b);
        if (work != null)
            free(work);
        if (svd->u != null)
            free(svd->u);
        svd->ok = 0;
        svd->cols = 0;
        svd->rows = 0;
        return svd;
    }
    /// <summary>
    /// Frees the arrays only when SvdCreate succeeded. The SingularValueDecomp block itself is
    /// released by the caller, as FitTimeDelayCoefs does with delete.
    /// </summary>
    internal static void SvdDestroy(SingularValueDecomp* svd)
    {
        if (svd->ok != 0)
        {
            free(svd->a);
            free(svd->w);
            free(svd->v);
            free(svd->b);
            free(svd->work);
            if (svd->u != null)
                free(svd->u);
        }
    }
    /// <summary>
    /// Applies one Householder reflection to column col of the row-major rows × cols matrix.
    /// Entries from row col down are divided by scale, and their squared sum gives the norm, which
    /// takes the sign opposite to the diagonal so that d - norm does not cancel. The reflection,
    /// with factor 1/(d·norm - sum), is applied to every later column, and column col is then
    /// multiplied back by scale. It returns the signed norm, and scale must be nonzero.
    /// </summary>
    internal static double HouseholderColumn(SingularValueDecomp* svd, int col, double* matrix, double scale)
    {
        double sum = 0.0;
        for (int row = col; row < svd->rows; ++row)
        {
            double* entry = matrix + row * svd->cols + col;
            double val = *entry / scale;
            *entry = val;
            sum = val * val + sum;
        }
        double norm = System.Math.Sqrt(sum);
        // Element (r, c) sits at r·cols + c, so (cols + 1)·col addresses the diagonal element
        // (col, col); the x and y pointers below step by cols to walk down a column.
        double* diag = matrix + (svd->cols + 1) * col;
        double d = *diag;
        if (d > 0.0)
            norm = -norm;
        double factor = 1.0 / (d * norm - sum);
        *diag = d - norm;
        for (int j = col + 1; j < svd->cols; ++j)
        {
            sum = 0.0;
            if (col < svd->rows)
            {
                int ncols = svd->cols;
                double* x = matrix + (ncols + 1) * col;
                double* y = matrix + ncols * col + j;
                for (int count = svd->rows - col; count > 0; --count)
                {
                    sum = *y * *x + sum;
                    y += ncols;
                    x += ncols;
                }
            }
            sum = factor * sum;
            for (int row = col; row < svd->rows; ++row)
            {
                int offset = row * svd->cols;
                double* entry = matrix + offset + j;
                *entry = matrix[offset + col] * sum + *entry;
            }
        }
        for (int row = col; row < svd->rows; ++row)
        {
            double* entry = matrix + row * svd->cols + col;
            *entry = scale * *entry;
        }
        return norm;
    }
    /// <summary>
    /// Rotates columns col and col + 1 of v in each of its cols rows: the new first value is
    /// first·cos + second·sin and the new second value is second·cos - first·sin. col + 1 must be a
    /// valid column.
    /// </summary>
    internal static void RotateColumns(SingularValueDecomp* svd, int col, double sine, double cosine)
    {
        for (int row = 0; row < svd->cols; ++row)
        {
            double* entry = svd->v + svd->cols * row + col;
            double first = entry[0];
            double second = entry[1];
            entry[0] = second * sine + first * cosine;
            entry[1] = second * cosine - first * sine;
        }
    }
    /// <summary>
    /// Leave-one-out estimate for the statistic computed by bdw. The first pass leaves out
    /// data[n-1] as it stands. Each later pass swaps data[remaining] into the last slot and
    /// evaluates the first n - 1 values, so every element is left out exactly once. For n = 3 with
    /// (a, b, c), the left-out values are c, b and a, and data ends as (b, c, a).
    /// </summary>
    internal static void Jackknife(NEngGlobal* glob, int n, double* data, double* work, double* raw, double* bias, double* std)
    {
        double sum = 0.0;
        double sumsq = 0.0;
        int remaining = n;
        bool first = true;
        while (remaining != 0)
        {
            remaining--;
            if (first)
            {
                first = false;
            }
            else
            {
                double tmp = data[remaining];
                data[remaining] = data[n - 1];
                data[n - 1] = tmp;
            }
            double stat = bdw(glob, n - 1, data, work);
            sum = stat + sum;
            sumsq = stat * stat + sumsq;
        }
        // bias is (n - 1) times the mean of the leave-one-out values minus the full-sample value,
        // and std is √((n - 1)·their variance); a variance that is not positive gives 0.
        double dn = n;
        sum = sum / dn;
        sumsq = sumsq / dn - sum * sum;
        double full = bdw(glob, n, data, work);
        *raw = full;
        double dn1 = dn - 1.0;
        *bias = (sum - full) * dn1;
        if (sumsq > 0.0)
            *std = System.Math.Sqrt(dn1 * sumsq);
        else
            *std = 0.0;
    }
    /// <summary>
    /// Draws 200 resamples of n values with replacement, clamping each index to n - 1, and
    /// evaluates bdw on each resample. raw is bdw on the full data, bias is the mean of the
    /// resampled values minus raw, and std is their standard deviation with divisor 199.
    /// </summary>
    internal static void Bootstrap(NEngGlobal* glob, int n, double* data, double* work, double* raw, double* bias, double* std)
    {
        double sum = 0.0;
        double sumsq = 0.0;
        for (uint rep = 200U; rep > 0U; --rep)
        {
            double dn = n;
            for (int i = 0; i < n; ++i)
            {
                int pick = (int)(UniformRandom(glob) * dn);
                if (pick >= n)
                    pick = n - 1;
                work[i] = data[pick];
            }
            double stat = bdw(glob, n, work, work);
            sum = stat + sum;
            sumsq = stat * stat + sumsq;
        }
        sum = sum / 200.0;
        sumsq = sumsq / 200.0 - sum * sum;
        double full = bdw(glob, n, data, work);
        *raw = full;
        *bias = sum - full;
        if (sumsq > 0.0)
            *std = System.Math.Sqrt(sumsq * 200.0 / 199.0);
        else
            *std = 0.0;
    }
    /// <summary>
    /// In-place mixed-radix FFT butterflies over the n_facs factors in factors. |isign| is the
    /// element stride inc, and its sign picks the direction by negating the sines. Radices 2, 4, 3
    /// and 5 have their own butterflies, and any other factor uses the general odd-factor code with
    /// the cosines and sines tables. After a factor of 3, 5 or another odd value, a rotation pass
    /// applies the twiddle factors unless that was the last factor; radices 2 and 4 twiddle inside
    /// their own loops.
    /// </summary>
    internal static void kernels(double* real, double* imag, int ntot, int npts, int nspan, int isign, int n_facs, double* rwork, double* iwork, double* cosines, double* sines, int* factors)
    {
        int inc = System.Math.Abs(isign);
        int nt = inc * ntot;
        int ks = nt - inc;
        int kspan = inc * nspan;
        int jinc = kspan / npts;
        // Sines of 120° and 72° and the cosine of 72° feed the radix-3 and radix-5 butterflies;
        // for the negative direction both sines are negated.
        double s120 = System.Math.Sin(2.0943951023931953);
        double s72 = System.Math.Sin(1.2566370614359172);
        double c72 = System.Math.Cos(1.2566370614359172);
        if (isign < 0)
        {
            s120 = -s120;
            s72 = -s72;
        }
        int ifac = 0;
        int prev_factor = 0;
        double rad = jinc * 6.283185307179586;

        while (true)
        {
            double dr = rad / kspan;
            if (isign < 0)
                dr = -dr;
            // cd = 2 sin²(dr/2) = 1 - cos dr and sd = sin dr, so updates of the form c - (s·sd +
            // c·cd) and s + c·sd - s·cd rotate (c, s) by dr without new trig calls.
            double t = System.Math.Sin(dr * 0.5);
            double cd = t * 2.0 * t;
            double sd = System.Math.Sin(dr);
            int factor = factors[ifac];
            ifac++;
            int kk;

            if (factor == 2)
            {
                /* Radix 2 transform */
                kspan /= 2;
                kk = 0;
                while (true)
                {
                    int k2 = kk + kspan;
                    t = real[k2];
                    real[k2] = real[kk] - t;
                    real[kk] = real[kk] + t;
                    t = imag[k2];
                    imag[k2] = imag[kk] - t;
                    imag[kk] = imag[kk] + t;
                    kk = k2 + kspan;
                    if (kk >= ks)
                    {
                        kk -= ks;
                        if (kk >= jinc)
                            break;
                    }
                }
                // Once kk passes kspan after the untwiddled butterflies, the last radix-2 stage is
                // finished and the function returns.
                if (kk >= kspan)
                    break;
                int k1 = kspan + 2;
                double c0 = 1.0 - cd;
                while (true)
                {
                    double c1 = c0;
                    double s1 = sd;
                    int mm = k1 / 2 - jinc;
                    while (true)
                    {
                        double ak = real[kk];
                        double bk = real[kk + kspan];
                        double diff_r = ak - bk;
                        real[kk] = bk + ak;
                        double ai = imag[kk];
                        double bi = imag[kk + kspan];
                        double diff_i = ai - bi;
                        imag[kk] = bi + ai;
                        real[kk + kspan] = diff_r * c1 - diff_i * s1;
                        imag[kk + kspan] = diff_r * s1 + diff_i * c1;
                        kk += kspan * 2;
                        if (kk >= nt - 1)
                        {
                            int back = k1 - (kk * 2 + 2) + nt;
                            kk += back;
                            c1 = -c1;
                            if (back + nt <= 0)
                            {
                                if (kk >= mm)
                                    break;
                                kk += jinc;
                                t = c1 - (s1 * sd + c1 * cd);
                                s1 = c1 * sd - s1 * cd + s1;
                                c1 = t;
                            }
                        }
                    }
                    k1 += inc * 2;
                    int start = jinc + (k1 - kspan) / 2 - 1;
                    if (start >= jinc * 2)
                        break;
                    kk = start;
                }
                continue;
            }

            // Radix 4 combines four elements spaced kspan apart. The sign test swaps the roles of
            // the ±i terms for the two directions, and c1..c3 and s1..s3 hold the twiddles for the
            // three rotated outputs, advanced with the cd/sd recurrence each time kk wraps.
            if (factor == 4)
            {
                /* Radix 4 transform */
                kspan /= 4;
                kk = 0;
                int end4 = jinc - inc + kspan;
                while (true)
                {
                    double c1 = 1.0, c2 = 1.0, c3 = 1.0;
                    double s1 = 0.0, s2 = 0.0, s3 = 0.0;
                    while (true)
                    {
                        int k1 = kk + kspan;
                        int k2 = k1 + kspan;
                        int k3 = k2 + kspan;
                        double akp = real[kk] + real[k2];
                        double akm = real[kk] - real[k2];
                        double ajp = real[k3] + real[k1];
                        double ajm = real[k1] - real[k3];
                        real[kk] = ajp + akp;
                        ajp = akp - ajp;
                        double bkp = imag[k2] + imag[kk];
                        double bkm = imag[kk] - imag[k2];
                        double bjp = imag[k1] + imag[k3];
                        double bjm = imag[k1] - imag[k3];
                        imag[kk] = bjp + bkp;
                        bjp = bkp - bjp;
                        if (isign < 0)
                        {
                            akp = bjm + akm;
                            akm = akm - bjm;
                            bkp = bkm - ajm;
                            bkm = bkm + ajm;
                        }
                        else
                        {
                            akp = akm - bjm;
                            akm = bjm + akm;
                            bkp = bkm + ajm;
                            bkm = bkm - ajm;
                        }
                        real[k1] = akp * c1 - bkp * s1;
                        real[k2] = ajp * c2 - bjp * s2;
                        real[k3] = akm * c3 - bkm * s3;
                        imag[k1] = bkp * c1 + akp * s1;
                        imag[k2] = bjp * c2 + ajp * s2;
                        imag[k3] = bkm * c3 + akm * s3;
                        kk += kspan * 4;
                        if (kk >= nt)
                        {
                            kk += jinc - nt;
                            if (kk >= kspan)
                                break;
                            t = c1 - (s1 * sd + c1 * cd);
                            s1 = c1 * sd - s1 * cd + s1;
                            c1 = t;
                            c2 = t * t - s1 * s1;
                            s2 = t * 2.0 * s1;
                            c3 = c2 * t - s2 * s1;
                            s3 = c2 * s1 + s2 * t;
                        }
                    }
                    if (kk >= end4)
                        break;
                    kk += inc - kspan;
                }
                // When kspan has shrunk to jinc after a radix-4 pass, no factors remain and the
                // transform ends.
                if (kspan == jinc)
                    break;
                continue;
            }

            int kspnn = kspan;
            kspan /= factor;
            if (factor == 3)
            {
                /* Radix 3 transform */
                kk = 0;
                while (true)
                {
                    int k1 = kk + kspan;
                    int k2 = k1 + kspan;
                    double ak = real[kk];
                    double aj = real[k2] + real[k1];
                    real[kk] = aj + ak;
                    ak = ak - aj * 0.5;
                    double aj2 = (real[k1] - real[k2]) * s120;
                    double bk = imag[kk];
                    double bj = imag[k2] + imag[k1];
                    imag[kk] = bj + bk;
                    bk = bk - bj * 0.5;
                    double bj2 = (imag[k1] - imag[k2]) * s120;
                    real[k1] = ak - bj2;
                    real[k2] = bj2 + ak;
                    imag[k1] = aj2 + bk;
                    imag[k2] = bk - aj2;
                    kk += kspan * 3;
                    if (kk >= ks - 1)
                    {
                        if (kk >= ks + kspan)
                            break;
                        kk -= ks;
                    }
                }
            }
            else if (factor == 5)
            {
                /* Radix 5 transform */
                double c2 = c72 * c72 - s72 * s72;
                double s2 = c72 * 2.0 * s72;
                kk = 0;
                while (true)
                {
                    int k1 = kk + kspan;
                    int k2 = k1 + kspan;
                    int k3 = k2 + kspan;
                    int k4 = k3 + kspan;
                    double akp = real[k1] + real[k4];
                    double akm = real[k1] - real[k4];
                    double ajp = real[k3] + real[k2];
                    double ajm = real[k2] - real[k3];
                    double aa = real[kk];
                    real[kk] = aa + akp + ajp;
                    double ak = ajp * c2 + akp * c72 + aa;
                    double bkp = imag[k4] + imag[k1];
                    double bkm = imag[k1] - imag[k4];
                    double bjp = imag[k2] + imag[k3];
                    double bjm = imag[k2] - imag[k3];
                    double bb = imag[kk];
                    imag[kk] = bb + bkp + bjp;
                    double bk = bjp * c2 + bkp * c72 + bb;
                    double aj = ajm * s2 + akm * s72;
                    double bj = bjm * s2 + bkm * s72;
                    real[k1] = ak - bj;
                    real[k4] = bj + ak;
                    imag[k1] = aj + bk;
                    imag[k4] = bk - aj;
                    ak = akp * c2 + ajp * c72 + aa;
                    bk = bkp * c2 + bjp * c72 + bb;
                    aj = akm * s2 - ajm * s72;
                    bj = bkm * s2 - bjm * s72;
                    real[k2] = ak - bj;
                    real[k3] = bj + ak;
                    imag[k2] = aj + bk;
                    imag[k3] = bk - aj;
                    kk += kspan * 5;
                    if (kk >= ks - 1)
                    {
                        if (kk >= ks + kspan)
                            break;
                        kk -= ks;
                    }
                }
            }
            else
            {
                /* Transform for odd factors */
                if (factor != prev_factor)
                {
                    prev_factor = factor;
                    double angle = 6.283185307179586 / factor;
                    if (isign < 0)
                        angle = -angle;
                    double c1 = System.Math.Cos(angle);
                    double s1 = System.Math.Sin(angle);
                    cosines[factor - 1] = 1.0;
                    sines[factor - 1] = 0.0;
                    int j = 0;
                    int k = factor - 1;
                    do
                    {
                        cosines[j] = sines[k] * s1 + cosines[k] * c1;
                        sines[j] = cosines[k] * s1 - sines[k] * c1;
                        k--;
                        cosines[k] = cosines[j];
                        sines[k] = -sines[j];
                        j++;
                    } while (j < k);
                }
                kk = 0;
                while (true)
                {
                    int k1 = kk + kspan;
                    int k2 = kk + kspnn;
                    double aa = real[kk];
                    double ak = aa;
                    double bb = imag[kk];
                    double bk = bb;
                    int w = 0;
                    // The first loop folds each symmetric pair of inputs into a sum and a
                    // difference in rwork and iwork while accumulating the zero-frequency output.
                    // The second loop forms each remaining output pair from those sums and
                    // differences using the cosines and sines tables.
                    do
                    {
                        k2 -= kspan;
                        double sum = real[k2] + real[k1];
                        rwork[w] = sum;
                        ak = sum + ak;
                        rwork[w + 1] = real[k1] - real[k2];
                        sum = imag[k1] + imag[k2];
                        iwork[w] = sum;
                        bk = sum + bk;
                        iwork[w + 1] = imag[k1] - imag[k2];
                        w += 2;
                        k1 += kspan;
                    } while (k1 < k2);
                    real[kk] = ak;
                    imag[kk] = bk;
                    k1 = kk + kspan;
                    k2 = kk + kspnn;
                    int j = 1;
                    int jf = 2;
                    while (true)
                    {
                        int jj = j - 1;
                        double c = cosines[j - 1];
                        double s = sines[j - 1];
                        ak = c * rwork[0] + aa;
                        double aj = s * rwork[1] + 0.0;
                        bk = c * iwork[0] + bb;
                        double bj = s * iwork[1] + 0.0;
                        for (w = 2; w < factor - 1; w += 2)
                        {
                            jj = (jj + j) % factor;
                            ak = cosines[jj] * rwork[w] + ak;
                            aj = sines[jj] * rwork[w + 1] + aj;
                            bk = iwork[w] * cosines[jj] + bk;
                            bj = iwork[w + 1] * sines[jj] + bj;
                        }
                        k2 -= kspan;
                        real[k1] = ak - bj;
                        real[k2] = bj + ak;
                        imag[k1] = aj + bk;
                        imag[k2] = bk - aj;
                        j++;
                        jf += 2;
                        if (jf > factor)
                            break;
                        k1 += kspan;
                    }
                    kk += kspnn;
                    if (kk >= ks)
                    {
                        if (kk >= ks + kspan)
                            break;
                        kk -= ks;
                    }
                }
            }

            /* Multiply by rotation factor, except for factors of 2 and 4 */
            if (ifac != n_facs)
            {
                // Multiplies each element after the first of every group by successive twiddles
                // (c, s), which advance with the cbase/sbase recurrence; the jump and limit values
                // move kk across the interleaved blocks of stride kspnn.
                kk = jinc;
                int jump1 = kspan - nt;
                int limit2 = kspnn - jinc + nt;
                int jump2 = kspan - limit2;
                int jump3 = jinc - limit2 + inc;
                int limit3 = kspnn - jump1;
                int limit4 = kspnn - inc + nt;
                double c0 = 1.0 - cd;
                while (true)
                {
                    double cbase = c0;
                    double sbase = sd;
                    while (true)
                    {
                        double c1 = cbase;
                        double c = cbase;
                        double s = sbase;
                        kk += kspan;
                        while (true)
                        {
                            t = real[kk];
                            real[kk] = c * t - imag[kk] * s;
                            imag[kk] = imag[kk] * c + s * t;
                            kk += kspnn;
                            if (kk >= nt)
                            {
                                t = s * sbase;
                                s = c * sbase + s * c1;
                                c = c * c1 - t;
                                if (kk >= limit3)
                                    break;
                                kk += jump1;
                            }
                        }
                        if (kk >= limit2)
                            break;
                        kk += jump2;
                        cbase = c1 - (sbase * sd + c1 * cd);
                        sbase = c1 * sd - sbase * cd + sbase;
                    }
                    if (kk >= limit4)
                        break;
                    kk += jump3;
                }
                continue;
            }
            break;
        }
    }
}
