// Native structures and C++/CLI start-up types of the engine that the decompiled kernels use but no file declares.
using System;
using System.Runtime.InteropServices;

/// <summary>Engine-wide state. The engine handle slot comes first (UserStopRequested reads it as cc); the three
/// shuffle tables of the random generators sit at byte offsets 148 (103 ints), 568 (97 ints) and 960 (113 ints).</summary>
[StructLayout(LayoutKind.Explicit, Size = 1416)]
internal unsafe struct NEngGlobal
{
    [FieldOffset(0)] internal void* engine;
    [FieldOffset(8)] internal int irn_ready;
    [FieldOffset(12)] internal int irn02;
    [FieldOffset(16)] internal int irn03;
    [FieldOffset(20)] internal int irn06_ready;
    [FieldOffset(24)] internal int irn04;
    [FieldOffset(28)] internal int irn05;
    [FieldOffset(32)] internal int irn06;
    [FieldOffset(36)] internal int irn07;
}
/// <summary>A C stream (FILE) handled only through pointers.</summary>
internal struct _iobuf { }
/// <summary>Multiple-layer feedforward net. Weights are one block: hid1, hid2, then out coefficients; each neuron
/// holds its inputs' weights then a bias (stride nin_n, nhid1_n, nhid2_n).</summary>
internal unsafe struct MLFN
{
    internal NEngGlobal* nglob;
    internal int domain, nin, nhid1, nhid2, nout, outlin, pt_error_type;
    internal int nin_n, nhid1_n, nhid2_n, nn_nwts;
    internal double* weights, hid1_coefs, hid2_coefs, out_coefs;
    internal double* hid1, hid2, outputs;
}
/// <summary>Cases of nin inputs followed by nout targets (or, for classifiers, nout = 0 and one class index).</summary>
internal unsafe struct TrainingSet
{
    internal int ntrain, nin, nout, nclasses, size;
    internal double* data;
    internal int* classes;
}
internal unsafe struct SingularValueDecomp
{
    internal NEngGlobal* nglob;
    internal int ok, rows, cols;
    internal double* a, u, w, v, b, work;
}
/// <summary>A named engine signal: id, length n, then the values.</summary>
internal unsafe struct Signal
{
    internal int id, n;
    internal double* sig;
}
internal unsafe struct PrincoData { internal int nvars, bias; internal double* mean, vals, vect; }
internal unsafe struct Discrim { internal int nvars, bias, ndiscrim; internal double* mean, vals, vect; }
internal unsafe struct MiscParams
{
    internal int k_fold_flag, k_min, cv_sample_density, numprocs, outlier_reset_period, boot_count, boot_cycle_period;
    internal int boot_reset_settle_conc_num, md_count;
    internal double class_error_penalty, output_slope_penalty, boot_reset_temp, boot_reset_temp_beta, boot_reset_settle_conc;
    internal double ipso_exploratory_factor;
    internal boot_cycle_slowdown boot_cycle_slowdown;
    internal boot_sampling_type boot_samp_type;
    internal boot_combining_mat_strategy boot_cm_strategy;
}
internal enum boot_cycle_slowdown { BOOT_CYCLE_SLOWDOWN_OFF }
internal enum boot_sampling_type { RANDOM }
internal enum boot_combining_mat_strategy { ADDITION_ONLY }
internal enum annealTemperingType { LOG_DECAY }
internal enum annealWeightDensityType { GAUSSIAN }
internal unsafe struct FFT { internal int nn_n; internal double* work; }
internal unsafe struct Strings { internal int n; internal sbyte** strs; }
/// <summary>Probabilistic (classifier) or general regression net: a sigma per input over the stored cases.</summary>
internal unsafe struct PNNet
{
    internal int nin, nout, nclasses;
    internal double* sigma;
    internal TrainingSet* tdata;
}
internal unsafe struct Orthog { internal int nin, nout; internal double* weights; }
/// <summary>The trained network of the engine: its model (1 MLFN, 2 SEPVAR kernel net) and either net.</summary>
internal unsafe struct Network
{
    internal int model, nin, nout, nclasses;
    internal MLFN* mlfn;
    internal PNNet* pnn;
}
internal struct NetParams { internal int output_func, nlinks, nseg_links, feedfwd_from_inputs, act_func, contin_out; }
internal struct IpsoParams
{
    internal int particles_min, particles, particles_max, termination, density_ramp;
    internal double tempering, particle_adjust_rate, max_velocity;
    internal annealWeightDensityType weight_density;
}
internal struct AnnealParams
{
    internal int batches_per_temp, concurrent_steps, iterations_per_step, weight_density_ramp;
    internal double settle_concurrency, settle_temp, settle_jitter;
    internal annealTemperingType tempering;
    internal annealWeightDensityType weight_density;
    internal IpsoParams ipso;
}
internal unsafe struct LearnParams
{
    internal int prog_level, train_method, max_epochs, lcde_offset, lcde_degree, max_iterations, dde_sample_density;
    internal int init_method, init_tries;
    internal double max_error, learn_eta;
    internal AnnealParams* @anneal;
}
internal unsafe struct Filter { internal int wavelet, lp_count; internal double* lp_coef; void* fft_; void* hfft_; internal FFT* fft { get { return (FFT*)fft_; } } internal FFT* hfft { get { return (FFT*)hfft_; } } }
/// <summary>Command state of one engine.</summary>
internal unsafe struct ControlData { internal int progress, refine, accuracy, sigma_tries; internal double sigma_low, sigma_high, allowable_error; }
internal unsafe struct ARMA { internal int nin, nout; internal double* coefs; }
internal unsafe struct dg { void* root; }
internal unsafe struct cc { void* root; }
internal struct _GUID { uint a; ushort b, c; ulong d; }
internal unsafe struct _EXCEPTION_POINTERS { void* ExceptionRecord; void* ContextRecord; }

namespace d
{
    internal class Progress { internal enum State { Prepared, Started, Completed } }
    internal unsafe struct LanguageSupport { void* errorRoot; }
    internal class ThisModule { }
    internal class ModuleLoadException : Exception
    {
        internal ModuleLoadException(string message) : base(message) { }
        internal ModuleLoadException(string message, Exception inner) : base(message, inner) { }
    }
    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        internal Exception NestedException;
        internal ModuleLoadExceptionHandlerException(string message, Exception inner, Exception nested) : base(message, inner) { NestedException = nested; }
    }
    internal sealed class ModuleUninitializer
    {
        internal static readonly ModuleUninitializer _ModuleUninitializer = new ModuleUninitializer();
        private EventHandler _handlers;
        private ModuleUninitializer() { AppDomain.CurrentDomain.DomainUnload += Run; AppDomain.CurrentDomain.ProcessExit += Run; }
        internal void AddHandler(EventHandler handler) { lock (this) _handlers += handler; }
        private void Run(object sender, EventArgs e) { EventHandler h; lock (this) { h = _handlers; _handlers = null; } if (h != null) h(sender, e); }
    }
}
