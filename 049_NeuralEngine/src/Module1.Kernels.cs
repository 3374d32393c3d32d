using System;
using System.Runtime.InteropServices;

/// <summary>
/// The rest of the engine kernels: complex neuron, gradients and Levenberg-Marquardt sums of the
/// MLFN, the kernel-net (PNN/GRNN) cross-validation error, SVD solve, DFT, data checks, the object
/// destroy helpers and the C++/CLI start-up state that Module1.ModuleLifetime.cs refers to.
/// </summary>
internal unsafe partial class Module1
{
    internal enum __enative_startup_state { __uninitialized, __initializing, __initialized }

    internal static __enative_startup_state __native_startup_state;
    internal static uint __native_dllmain_reason = uint.MaxValue;
    internal static bool atg, ati, ath, atm;
    internal static int atj;
    internal static delegate*<void>* atr;
    internal static delegate*<void>* ats;
    internal static uint atq;

    /// <summary>
    /// Fully complex neuron: complex dot product plus a complex bias at coefs[2n], coefs[2n+1]. The
    /// activation squashes the magnitude and keeps the direction (the inverse of InverseActivateComplex).
    /// </summary>
    internal static void aub(NEngGlobal* glob, double* input, double* coefs, double* output, int ninputs, int linear)
    {
        double re, im;
        ComplexDotProduct(glob, ninputs, input, coefs, &re, &im);
        re += coefs[2 * ninputs];
        im += coefs[2 * ninputs + 1];
        if (linear != 0)
        {
            output[0] = re;
            output[1] = im;
            return;
        }
        double m = System.Math.Sqrt(re * re + im * im) + 1e-30;
        double scale = Activate(glob, m) / m;
        output[0] = re * scale;
        output[1] = im * scale;
    }

    /// <summary>Median of n values, sorted in work (work may be data itself).</summary>
    internal static double bdw(NEngGlobal* glob, int n, double* data, double* work)
    {
        if (n <= 0)
            return 0.0;
        if (work != data)
            for (int i = 0; i < n; i++)
                work[i] = data[i];
        QuickSort(glob, 0, n - 1, work);
        return (n % 2 != 0) ? work[n / 2] : 0.5 * (work[n / 2 - 1] + work[n / 2]);
    }

    /// <summary>In-place complex DFT of fft->nn_n points; isign 1 forward, -1 inverse (unscaled).</summary>
    internal static void ayj(FFT* fft, double* real, double* imag, int isign)
    {
        int n = fft->nn_n;
        if (fft->work == null)
            fft->work = (double*)malloc((uint)(2 * n * sizeof(double)));
        double* wr = fft->work;
        double* wi = fft->work + n;
        for (int k = 0; k < n; k++)
        {
            double sr = 0.0, si = 0.0;
            for (int j = 0; j < n; j++)
            {
                double a = -isign * 2.0 * System.Math.PI * ((long)j * k % n) / n;
                double c = System.Math.Cos(a), s = System.Math.Sin(a);
                sr += real[j] * c - imag[j] * s;
                si += real[j] * s + imag[j] * c;
            }
            wr[k] = sr;
            wi[k] = si;
        }
        for (int k = 0; k < n; k++)
        {
            real[k] = wr[k];
            imag[k] = wi[k];
        }
    }

    internal static void ayi(FFT* fft)
    {
        if (fft->work != null)
            free(fft->work);
        fft->work = null;
    }

    internal static void axs(double* coefs, uint count)
    {
        if (count != 0 && coefs != null)
            free(coefs);
    }

    internal static void aup(ARMA* arma)
    {
        if (arma->coefs != null)
            free(arma->coefs);
        arma->coefs = null;
    }

    internal static void bea(TrainingSet* tset)
    {
        if (tset->data != null)
            free(tset->data);
        if (tset->classes != null)
            free(tset->classes);
        tset->data = null;
        tset->classes = null;
        tset->ntrain = 0;
    }

    internal static void azd(Orthog* orthog)
    {
        if (orthog->weights != null)
            free(orthog->weights);
        orthog->weights = null;
    }

    internal static void bdh(Strings* strings)
    {
        for (int i = 0; i < strings->n; i++)
            if (strings->strs[i] != null)
                free(strings->strs[i]);
        if (strings->strs != null)
            free(strings->strs);
        strings->strs = null;
        strings->n = 0;
    }

    static void CopyMessage(sbyte* error, string text)
    {
        if (error == null)
            return;
        int i = 0;
        for (; i < text.Length && i < 255; i++)
            error[i] = (sbyte)text[i];
        error[i] = 0;
    }

    /// <summary>The training set must hold cases; a kernel net needs at least two (leave-one-out).</summary>
    internal static int bak(NEngGlobal* glob, TrainingSet* trnset, Network* net, sbyte* error)
    {
        int needed = net->model == 2 ? 2 : 1;
        if (trnset == null || trnset->ntrain < needed)
        {
            CopyMessage(error, "Too few training cases");
            return 1;
        }
        return 0;
    }

    /// <summary>The set's inputs and outputs (or classes) must fit the network.</summary>
    internal static int bal(NEngGlobal* glob, TrainingSet* trnset, Network* net, sbyte* error)
    {
        if (trnset->nin != net->nin)
        {
            CopyMessage(error, "Training set inputs do not match the network");
            return 1;
        }
        if (trnset->nclasses > 0 ? trnset->nclasses != net->nclasses : trnset->nout != net->nout)
        {
            CopyMessage(error, "Training set outputs do not match the network");
            return 1;
        }
        return 0;
    }

    /// <summary>Target of output iout for case icase: the set's value, or +/-0.9 for a class.</summary>
    internal static double CaseTarget(TrainingSet* tptr, int icase, int iout)
    {
        double* c = tptr->data + (long)icase * tptr->size;
        if (tptr->nclasses > 0)
            return tptr->classes[icase] == iout ? 0.9 : -0.9;
        return c[tptr->nin + iout];
    }

    /// <summary>
    /// Real-domain backpropagation of one case whose forward pass (Trial) has just run: adds
    /// sum_k delta[k] * d out_k / d w to grad. work holds nhid1 + nhid2 hidden deltas.
    /// </summary>
    internal static void RealBackprop(MLFN* net, double* input, double* delta, double* work, double* grad)
    {
        NEngGlobal* g = net->nglob;
        int nin = net->nin, n1 = net->nhid1, n2 = net->nhid2, nout = net->nout;
        long hid1Off = net->hid1_coefs - net->weights, hid2Off = net->hid2_coefs - net->weights, outOff = net->out_coefs - net->weights;
        double* d1 = work;
        double* d2 = work + n1;
        // Output layer: delta through the activation, then onto the weights of its inputs.
        double* lastIn = n1 == 0 ? input : (n2 == 0 ? net->hid1 : net->hid2);
        int lastN = n1 == 0 ? nin : (n2 == 0 ? n1 : n2);
        double* lastD = n2 == 0 ? d1 : d2;
        for (int j = 0; j < lastN; j++)
            lastD[j] = 0.0;
        for (int k = 0; k < nout; k++)
        {
            double dk = delta[k];
            if (net->outlin == 0)
                dk *= ActivateDerivative(g, net->outputs[k]);
            double* gw = grad + outOff + k * (lastN + 1);
            double* cw = net->out_coefs + k * (lastN + 1);
            for (int j = 0; j < lastN; j++)
            {
                gw[j] += dk * lastIn[j];
                if (n1 != 0)
                    lastD[j] += dk * cw[j];
            }
            gw[lastN] += dk;
        }
        if (n1 == 0)
            return;
        if (n2 != 0)
        {
            for (int j = 0; j < n1; j++)
                d1[j] = 0.0;
            for (int j = 0; j < n2; j++)
            {
                double dj = d2[j] * ActivateDerivative(g, net->hid2[j]);
                double* gw = grad + hid2Off + j * (n1 + 1);
                double* cw = net->hid2_coefs + j * (n1 + 1);
                for (int i = 0; i < n1; i++)
                {
                    gw[i] += dj * net->hid1[i];
                    d1[i] += dj * cw[i];
                }
                gw[n1] += dj;
            }
        }
        for (int j = 0; j < n1; j++)
        {
            double dj = d1[j] * ActivateDerivative(g, net->hid1[j]);
            double* gw = grad + hid1Off + j * (nin + 1);
            for (int i = 0; i < nin; i++)
                gw[i] += dj * input[i];
            gw[nin] += dj;
        }
    }

    /// <summary>
    /// Real-domain error and negative gradient (-dE/dw), both averaged over cases and outputs.
    /// work1 takes the output derivatives, work2 the hidden deltas.
    /// </summary>
    internal static double axd(MLFN* net, TrainingSet* tptr, double* work1, double* work2, double* grad)
    {
        double err = 0.0;
        int nout = net->nout;
        for (int i = 0; i < net->nn_nwts; i++)
            grad[i] = 0.0;
        for (int icase = 0; icase < tptr->ntrain; icase++)
        {
            double* input = tptr->data + (long)icase * tptr->size;
            Trial(net, input);
            for (int k = 0; k < nout; k++)
                RealErrorTerm(net, nout, k, net->outputs, CaseTarget(tptr, icase, k), &err, work1);
            RealBackprop(net, input, work1, work2, grad);
        }
        double scale = 1.0 / ((double)tptr->ntrain * nout);
        for (int i = 0; i < net->nn_nwts; i++)
            grad[i] *= scale;
        return err * scale;
    }

    /// <summary>Mean error of the net over the set, for any domain.</summary>
    internal static double MlfnError(MLFN* net, TrainingSet* tptr, double* work)
    {
        double err = 0.0;
        int nout = net->nout;
        for (int icase = 0; icase < tptr->ntrain; icase++)
        {
            double* input = tptr->data + (long)icase * tptr->size;
            Trial(net, input);
            for (int k = 0; k < nout; k++)
            {
                if (net->domain == 2)
                    ComplexErrorTerm(net, nout, k, net->outputs, CaseTarget(tptr, icase, 2 * k), CaseTarget(tptr, icase, 2 * k + 1), &err, work);
                else
                    RealErrorTerm(net, nout, k, net->outputs, CaseTarget(tptr, icase, k), &err, work);
            }
        }
        return err / ((double)tptr->ntrain * nout);
    }

    /// <summary>Complex domains: the negative gradient by central differences of MlfnError.</summary>
    internal static double axe(MLFN* net, TrainingSet* tptr, double* work1, double* work2, double* grad)
    {
        const double h = 1e-6;
        for (int i = 0; i < net->nn_nwts; i++)
        {
            double w = net->weights[i];
            net->weights[i] = w + h;
            double ep = MlfnError(net, tptr, work1);
            net->weights[i] = w - h;
            double em = MlfnError(net, tptr, work1);
            net->weights[i] = w;
            grad[i] = -(ep - em) / (2.0 * h);
        }
        return MlfnError(net, tptr, work1);
    }

    /// <summary>
    /// Real domain Levenberg-Marquardt sums: alpha = sum J'J and beta = sum J'(target - out) over
    /// cases and outputs (J = d out / d w). work1 needs nout doubles, work2 the hidden deltas plus nn_nwts.
    /// </summary>
    internal static double axl(MLFN* net, TrainingSet* tptr, double* work1, double* work2, double* alpha, double* beta)
    {
        int n = net->nn_nwts, nout = net->nout;
        double* jac = work2 + net->nhid1 + net->nhid2;
        double err = 0.0;
        for (int i = 0; i < n * n; i++)
            alpha[i] = 0.0;
        for (int i = 0; i < n; i++)
            beta[i] = 0.0;
        for (int icase = 0; icase < tptr->ntrain; icase++)
        {
            double* input = tptr->data + (long)icase * tptr->size;
            Trial(net, input);
            for (int k = 0; k < nout; k++)
            {
                double diff = CaseTarget(tptr, icase, k) - net->outputs[k];
                err += diff * diff;
                for (int i = 0; i < nout; i++)
                    work1[i] = i == k ? 1.0 : 0.0;
                for (int i = 0; i < n; i++)
                    jac[i] = 0.0;
                RealBackprop(net, input, work1, work2, jac);
                for (int i = 0; i < n; i++)
                {
                    beta[i] += jac[i] * diff;
                    for (int j = 0; j <= i; j++)
                        alpha[i * n + j] += jac[i] * jac[j];
                }
            }
        }
        for (int i = 0; i < n; i++)
            for (int j = 0; j < i; j++)
                alpha[j * n + i] = alpha[i * n + j];
        return err / ((double)tptr->ntrain * nout);
    }

    /// <summary>Complex domains: the same sums with the Jacobian taken by central differences.</summary>
    internal static double axn(MLFN* net, TrainingSet* tptr, double* work1, double* work2, double* alpha, double* beta)
    {
        const double h = 1e-6;
        int n = net->nn_nwts, nout = net->domain == 2 ? 2 * net->nout : net->nout;
        double* jac = work2;
        double* outs = work1;
        double err = 0.0;
        for (int i = 0; i < n * n; i++)
            alpha[i] = 0.0;
        for (int i = 0; i < n; i++)
            beta[i] = 0.0;
        for (int icase = 0; icase < tptr->ntrain; icase++)
        {
            double* input = tptr->data + (long)icase * tptr->size;
            Trial(net, input);
            for (int k = 0; k < nout; k++)
                outs[k] = net->outputs[k];
            for (int i = 0; i < n; i++)
            {
                double w = net->weights[i];
                net->weights[i] = w + h;
                Trial(net, input);
                for (int k = 0; k < nout; k++)
                    jac[i * nout + k] = net->outputs[k];
                net->weights[i] = w - h;
                Trial(net, input);
                for (int k = 0; k < nout; k++)
                    jac[i * nout + k] = (jac[i * nout + k] - net->outputs[k]) / (2.0 * h);
                net->weights[i] = w;
            }
            for (int k = 0; k < nout; k++)
            {
                double diff = CaseTarget(tptr, icase, k) - outs[k];
                err += diff * diff;
                for (int i = 0; i < n; i++)
                {
                    beta[i] += jac[i * nout + k] * diff;
                    for (int j = 0; j < n; j++)
                        alpha[i * n + j] += jac[i * nout + k] * jac[j * nout + k];
                }
            }
        }
        return err / ((double)tptr->ntrain * nout);
    }

    /// <summary>
    /// Kernel-net output for one input vector. Classifiers put the class posteriors into outputs
    /// (nclasses values); regression nets the kernel-weighted mean of each target. skip is a case
    /// left out (leave-one-out) or -1.
    /// </summary>
    internal static void KernelNetOutputs(PNNet* net, double* x, int skip, double* outputs)
    {
        TrainingSet* t = net->tdata;
        int nout = net->nclasses > 0 ? net->nclasses : net->nout;
        double total = 0.0;
        for (int k = 0; k < nout; k++)
            outputs[k] = 0.0;
        for (int icase = 0; icase < t->ntrain; icase++)
        {
            if (icase == skip)
                continue;
            double* c = t->data + (long)icase * t->size;
            double dist = 0.0;
            for (int j = 0; j < net->nin; j++)
            {
                double d = (x[j] - c[j]) / net->sigma[j];
                dist += d * d;
            }
            double k = System.Math.Exp(-dist);
            total += k;
            if (net->nclasses > 0)
                outputs[t->classes[icase]] += k;
            else
                for (int o = 0; o < nout; o++)
                    outputs[o] += k * c[t->nin + o];
        }
        if (total < 1e-300)
        {
            // Far from every case: classifiers fall back to equal posteriors, regression to the mean target.
            for (int o = 0; o < nout; o++)
                outputs[o] = 0.0;
            for (int icase = 0; icase < t->ntrain; icase++)
            {
                double* c = t->data + (long)icase * t->size;
                if (net->nclasses > 0)
                    outputs[t->classes[icase]] += 1.0;
                else
                    for (int o = 0; o < nout; o++)
                        outputs[o] += c[t->nin + o];
            }
            total = t->ntrain;
        }
        for (int o = 0; o < nout; o++)
            outputs[o] /= total;
    }

    /// <summary>
    /// Leave-one-out error of a kernel net over tptr (the net's own cases are left out one at a
    /// time when tptr is its training set). Classifiers score (1 - p_true)^2 + sum p_other^2,
    /// regression nets the squared error, averaged over cases. find_deriv is not supported other than 0.
    /// </summary>
    internal static double azy(PNNet* net, TrainingSet* tptr, int find_deriv)
    {
        int nout = net->nclasses > 0 ? net->nclasses : net->nout;
        double* outs = stackalloc double[nout];
        double err = 0.0;
        bool self = tptr == net->tdata;
        for (int icase = 0; icase < tptr->ntrain; icase++)
        {
            double* x = tptr->data + (long)icase * tptr->size;
            KernelNetOutputs(net, x, self ? icase : -1, outs);
            for (int o = 0; o < nout; o++)
            {
                double target = net->nclasses > 0 ? (tptr->classes[icase] == o ? 1.0 : 0.0) : x[tptr->nin + o];
                double d = target - outs[o];
                err += d * d;
            }
        }
        return err / tptr->ntrain;
    }

    /// <summary>One-sided Jacobi SVD of a (rows x cols): U into u (or over a), singular values into w, V into v.</summary>
    internal static void bdl(SingularValueDecomp* svd)
    {
        int m = svd->rows, n = svd->cols;
        double* u = svd->u != null ? svd->u : svd->a;
        if (u != svd->a)
            for (int i = 0; i < m * n; i++)
                u[i] = svd->a[i];
        for (int i = 0; i < n; i++)
            for (int j = 0; j < n; j++)
                svd->v[i * n + j] = i == j ? 1.0 : 0.0;
        for (int sweep = 0; sweep < 60; sweep++)
        {
            double off = 0.0;
            for (int p = 0; p < n - 1; p++)
                for (int q = p + 1; q < n; q++)
                {
                    double alpha = 0.0, beta = 0.0, gamma = 0.0;
                    for (int i = 0; i < m; i++)
                    {
                        double up = u[i * n + p], uq = u[i * n + q];
                        alpha += up * up;
                        beta += uq * uq;
                        gamma += up * uq;
                    }
                    if (System.Math.Abs(gamma) <= 1e-15 * System.Math.Sqrt(alpha * beta))
                        continue;
                    off = System.Math.Max(off, System.Math.Abs(gamma) / System.Math.Sqrt(alpha * beta));
                    double zeta = (beta - alpha) / (2.0 * gamma);
                    double t = System.Math.Sign(zeta == 0.0 ? 1.0 : zeta) / (System.Math.Abs(zeta) + System.Math.Sqrt(1.0 + zeta * zeta));
                    double c = 1.0 / System.Math.Sqrt(1.0 + t * t), s = c * t;
                    for (int i = 0; i < m; i++)
                    {
                        double up = u[i * n + p], uq = u[i * n + q];
                        u[i * n + p] = c * up - s * uq;
                        u[i * n + q] = s * up + c * uq;
                    }
                    for (int i = 0; i < n; i++)
                    {
                        double vp = svd->v[i * n + p], vq = svd->v[i * n + q];
                        svd->v[i * n + p] = c * vp - s * vq;
                        svd->v[i * n + q] = s * vp + c * vq;
                    }
                }
            if (off < 1e-15)
                break;
        }
        for (int j = 0; j < n; j++)
        {
            double norm = 0.0;
            for (int i = 0; i < m; i++)
                norm += u[i * n + j] * u[i * n + j];
            norm = System.Math.Sqrt(norm);
            svd->w[j] = norm;
            if (norm > 0.0)
                for (int i = 0; i < m; i++)
                    u[i * n + j] /= norm;
        }
    }

    /// <summary>Least-squares solution x = V diag(1/w) U' b, dropping singular values below thresh * max.</summary>
    internal static void bdu(SingularValueDecomp* svd, double thresh, double* solution)
    {
        int m = svd->rows, n = svd->cols;
        double* u = svd->u != null ? svd->u : svd->a;
        double wmax = 0.0;
        for (int j = 0; j < n; j++)
            wmax = System.Math.Max(wmax, svd->w[j]);
        double limit = thresh * wmax;
        for (int j = 0; j < n; j++)
        {
            double sum = 0.0;
            if (svd->w[j] > limit)
            {
                for (int i = 0; i < m; i++)
                    sum += u[i * n + j] * svd->b[i];
                sum /= svd->w[j];
            }
            svd->work[j] = sum;
        }
        for (int i = 0; i < n; i++)
        {
            double sum = 0.0;
            for (int j = 0; j < n; j++)
                sum += svd->v[i * n + j] * svd->work[j];
            solution[i] = sum;
        }
    }

    // C++/CLI start-up state: bep tells whether this is the default domain, beq whether native
    // start-up is still to run; bet runs it, bfh runs the per-domain part, bfk tears the process part down.
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool bep()
    {
        return AppDomain.CurrentDomain.IsDefaultAppDomain();
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool beq()
    {
        return __native_startup_state != __enative_startup_state.__initialized;
    }

    internal static void bet()
    {
        __native_startup_state = __enative_startup_state.__initializing;
        _initatexit_m();
        __native_startup_state = __enative_startup_state.__initialized;
        atm = true;
        atg = true;
    }

    internal static void bfh(d.LanguageSupport* support)
    {
        if (NeedsInitialization())
            InitializeDefaultAppDomain(support);
        _initatexit_app_domain();
        InitializeUninitializer(support);
        ati = true;
        ath = true;
        initialized = 1;
    }

    internal static void bfk()
    {
        UninitializeDefaultDomain(null);
    }

    internal static void bfx(object value)
    {
        appDomainHandle = GCHandle.ToIntPtr(GCHandle.Alloc(value)).ToPointer();
    }

    internal static object bfy()
    {
        return appDomainHandle == null ? null : GCHandle.FromIntPtr(new IntPtr(appDomainHandle)).Target;
    }

    internal static void bfz()
    {
        if (appDomainHandle != null)
            GCHandle.FromIntPtr(new IntPtr(appDomainHandle)).Free();
        appDomainHandle = null;
    }

    /// <summary>Runs an encoded exit list from its end back to its start, then frees it.</summary>
    static void RunExitList(delegate*<void>* begin, delegate*<void>* end)
    {
        if (begin == null)
            return;
        delegate*<void>* first = (delegate*<void>*)DecodePointer(begin);
        delegate*<void>* last = (delegate*<void>*)DecodePointer(end);
        while (--last >= first)
        {
            delegate*<void> f = (delegate*<void>)DecodePointer(*(void**)last);
            if (f != null)
                f();
        }
        Marshal.FreeHGlobal(new IntPtr(first));
    }

    internal static void _exit_callback()
    {
        RunExitList(atr, ats);
        atr = ats = null;
    }

    internal static void _app_exit_callback()
    {
        RunExitList(__onexitbegin_app_domain, __onexitend_app_domain);
        __onexitbegin_app_domain = __onexitend_app_domain = null;
        ReleaseAppDomain();
    }
}
