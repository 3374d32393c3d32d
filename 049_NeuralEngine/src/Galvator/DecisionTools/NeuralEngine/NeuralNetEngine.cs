/*
 * Turns table columns into named unmanaged signals, gathers them into training and test sets
 * through text commands, trains one network on the training set, and then runs, scores, saves or
 * restores that network. Signals live in _signals by name. INPUT, OUTPUT and CLASS commands choose
 * the signals and the class label that the next CUMULATE appends to a set. TrainNetwork builds
 * either a multilayer feedforward net trained by conjugate gradients or a kernel net with one
 * sigma per input, and stores it with its name. Predict, TestNetwork and SAVE NETWORK act only
 * when the given name matches that stored name. Dispose frees all native blocks once.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralEngine
{
    /// <summary>
    /// The engine's command interpreter, signals, training and test sets, and the training of its
    /// two network models: MLFN (conjugate gradients with Module1's gradient kernels) and SEPVAR
    /// (a kernel net with one sigma per input: PNN for classes, GRNN for numbers).
    /// </summary>
    public unsafe partial class NeuralNetEngine
    {
        /// <summary>
        /// Maps each signal name to an unmanaged Signal block. Lookup ignores case, so "num_in_1"
        /// and "NUM_IN_1" are the same signal. The dictionary owns each block: SetSignal frees it
        /// on replacement and Dispose frees the rest.
        /// </summary>
        private readonly Dictionary<string, IntPtr> _signals = new Dictionary<string, IntPtr>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Signal names added by INPUT, in order. This order sets the column order of each case in
        /// a set and the order in which Predict feeds inputs to the net. A name added twice gives
        /// two columns.
        /// </summary>
        private readonly List<string> _inputList = new List<string>();
        /// <summary>
        /// Target signals for CUMULATE. When this list is empty, cases are labelled with
        /// _currentClass instead.
        /// </summary>
        private readonly List<string> _outputList = new List<string>();
        /// <summary>
        /// Class labels in the order they were first named. A label's position is the class number
        /// stored with each case.
        /// </summary>
        private readonly List<string> _classNames = new List<string>();
        private readonly List<string> _outputNames = new List<string>();
        /// <summary>
        /// Index into _classNames chosen by CLASS. It is -1 before any CLASS command and after
        /// CLEAR CLASSES, and while it is -1 a set without outputs cannot be cumulated.
        /// </summary>
        private int _currentClass = -1;
        /// <summary>
        /// Native sets that CUMULATE grows and FreeSet releases. Null means the set has no cases
        /// yet.
        /// </summary>
        private TrainingSet* _trainingSet;
        private TrainingSet* _testSet;
        /// <summary>
        /// The only network. TrainNetwork and ReadNetwork replace it, and FreeNetwork releases it.
        /// </summary>
        private Network* _network;
        /// <summary>
        /// Commands that use the network must give this name, compared without regard to case.
        /// </summary>
        private string _networkName;
        /// <summary>
        /// 1 selects MLFN and 2 selects SEPVAR. Only the NETWORK MODEL command changes it.
        /// </summary>
        private int _model = 1;
        /// <summary>
        /// Hidden layer sizes. With the default of 0 for layer 1, CreateMlfn wires the inputs
        /// straight to the outputs.
        /// </summary>
        private int _mlfnHid1, _mlfnHid2;
        /// <summary>
        /// True only while a trainer runs. The finally block in TrainNetwork clears it even when
        /// training throws.
        /// </summary>
        private bool _training;
        private double _lastTestError = double.NaN;

        public NeuralNetEngine()
        {
            // Module1.malloc does not clear memory, so nglob is zeroed before AllocEngineRoot and
            // SetEngine read or fill it.
            nglob = (NEngGlobal*)Module1.malloc((uint)sizeof(NEngGlobal));
            Zero(nglob, sizeof(NEngGlobal));
            Module1.AllocEngineRoot((cc*)nglob);
            Module1.SetEngine((cc*)nglob, this);
            // Every engine starts from the same seed, so the same data and commands give the same
            // random weight starts.
            Module1.SeedRandom(nglob, 12345);
            cbuf = (ControlData*)Module1.malloc((uint)sizeof(ControlData));
            // Defaults: progress on, a sigma grid of 30 values from 0.01 to 15, and 3 refinement
            // passes.
            cbuf->progress = 1;
            cbuf->sigma_low = 0.01;
            cbuf->sigma_high = 15.0;
            cbuf->sigma_tries = 30;
            cbuf->accuracy = 3;
            _stopCheckEventArgs = new StopCheckEventArgs();
        }

        ~NeuralNetEngine()
        {
            // Frees native memory even when Dispose is never called.
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            // The native state is already gone, so the finalizer has nothing left to do.
            GC.SuppressFinalize(this);
        }

        /// <summary>Frees the native state once; later calls do nothing.</summary>
        private void Dispose(bool disposing)
        {
            if (DisposeCalled)
                return;
            DisposeCalled = true;
            // FreeSignal releases the values array and then the block itself.
            foreach (IntPtr s in _signals.Values)
                FreeSignal((Signal*)s);
            _signals.Clear();
            FreeSet(ref _trainingSet);
            FreeSet(ref _testSet);
            // FreeNetwork also releases a kernel net's own copy of its cases, which is separate
            // from _trainingSet.
            FreeNetwork();
            if (cbuf != null)
                Module1.free(cbuf);
            cbuf = null;
            if (nglob != null)
            {
                // FreeEngineRoot runs before nglob itself is freed, because it receives nglob.
                Module1.FreeEngineRoot((cc*)nglob);
                Module1.free(nglob);
            }
            nglob = null;
        }

        private void CheckNotDisposed()
        {
            // Every public entry calls this first. It throws even when errors are otherwise
            // returned as -1.
            if (DisposeCalled)
                throw new Exception(new NNDKErrorMessages().NeuralNetEngine__DisposedOf);
        }

        /// <summary>Reports an engine error: thrown once ThrowExceptionsOnErrors was called, otherwise returned as -1.</summary>
        private int Fail(string message)
        {
            if (_throwExceptionsOnErrors)
                throw new Exception(message);
            // Callers that return bool or double call this only for its throw and ignore the -1.
            return -1;
        }

        #region Signals

        private Signal* SignalNameToPointer(string name)
        {
            IntPtr p;
            // This throws rather than calling Fail, so a missing name throws even in return-code
            // mode.
            if (!_signals.TryGetValue(name, out p))
                throw new Exception(new NNDKErrorMessages().NeuralNetEngine__NamedSignalMissing);
            return (Signal*)p;
        }

        private static void FreeSignal(Signal* s)
        {
            if (s->sig != null)
                Module1.free(s->sig);
            Module1.free(s);
        }

        /// <summary>Stores values as the named signal, replacing one of the same name.</summary>
        private void SetSignal(string name, double[] values)
        {
            IntPtr old;
            // The old block is freed before the new one is allocated under the same key.
            if (_signals.TryGetValue(name, out old))
                FreeSignal((Signal*)old);
            Signal* s = (Signal*)Module1.malloc((uint)sizeof(Signal));
            // The id is the count before this name is added; a replacement gets the current count.
            s->id = _signals.Count;
            s->n = values.Length;
            // Math.Max(1, ...) gives an empty signal a valid one-element block with n = 0.
            s->sig = (double*)Module1.malloc((uint)(Math.Max(1, values.Length) * sizeof(double)));
            Marshal.Copy(values, 0, (IntPtr)s->sig, values.Length);
            _signals[name] = (IntPtr)s;
            // SignalHook is told about every new block, including replacements.
            Module1.SignalHook(nglob, s, null, s->id);
        }

        public void SignalOut(string SigName, ref double[] Values, int Start)
        {
            CheckNotDisposed();
            if (SigName == null || SigName.Length == 0 || Values == null || Start < 0)
                throw new Exception(new NNDKErrorMessages().NeuralNetEngine_SignalOut_BadParams);
            Signal* s = SignalNameToPointer(SigName);
            // The whole signal must fit from Start on. For example, with n = 5 and Values.Length =
            // 8, Start = 3 fits exactly and Start = 4 throws.
            if (Values.Length - Start < s->n)
                throw new Exception(new NNDKErrorMessages().NeuralNetEngine_SignalOut_ArrayTooSmall);
            Marshal.Copy((IntPtr)s->sig, Values, Start, s->n);
        }

        /// <summary>The processed rows of a numeric variable as a signal, standardized if asked.
        /// Index -1 names the dependent (output) signal.</summary>
        public string ConvertNumericVariableToSignal(int index, double[] data, int start, int stop, bool[] toProcess, int toProcessCount,
            bool standardize, double mean, double stdDev)
        {
            CheckNotDisposed();
            double[] values = new double[toProcessCount];
            int n = 0;
            // Rows start..stop are inclusive, and toProcess is indexed from start. With start =
            // 10, stop = 13 and toProcess = {T, F, T, T}, rows 10, 12 and 13 are kept. The loop
            // also stops once toProcessCount values are collected, and any unfilled slots stay 0.
            for (int i = start; i <= stop && n < toProcessCount; i++)
                if (toProcess[i - start])
                    values[n++] = Standardize(data[i], standardize, mean, stdDev);
            // The name is returned so the caller can pass it to INPUT or OUTPUT. Unlike the other
            // converters, this one does not add the signal to the input list.
            string name = index < 0 ? "NUM_OUT" : "NUM_IN_" + index.ToString(CultureInfo.InvariantCulture);
            SetSignal(name, values);
            return name;
        }

        /// <summary>One input signal per category of the variable: onValue where the row holds that category, offValue elsewhere.</summary>
        public void ConvertCategoryVariableToInputs(int index, string[] data, string[] categories, int start, int stop, bool[] toProcess,
            int toProcessCount, double onValue, double offValue, CultureInfo culture)
        {
            CheckNotDisposed();
            // Builds one-hot columns, each one registered as an input. With categories {"red",
            // "blue"}, onValue 1 and offValue 0, a row holding "Blue" gives CAT_IN_i_0 = 0 and
            // CAT_IN_i_1 = 1.
            for (int c = 0; c < categories.Length; c++)
            {
                double[] values = new double[toProcessCount];
                int n = 0;
                for (int i = start; i <= stop && n < toProcessCount; i++)
                    if (toProcess[i - start])
                        values[n++] = SameCategory(data[i], categories[c], culture) ? onValue : offValue;
                AddInput(CategoryInputName(index, c), values);
            }
        }

        /// <summary>The rows of the given dependent category only, as one input signal.</summary>
        public void ConvertNumericVariableToInputForDependentVariableCategory(int index, double[] data, int start, int stop, bool[] toProcess,
            string[] dependentData, string category, int categoryIndex, int casesInCategory, bool standardize, double mean, double stdDev,
            CultureInfo culture)
        {
            CheckNotDisposed();
            List<double> values = new List<double>(casesInCategory);
            // Only rows whose dependent value matches category are kept, so the signal length is
            // that category's case count.
            for (int i = start; i <= stop; i++)
                if (toProcess[i - start] && SameCategory(dependentData[i], category, culture))
                    values.Add(Standardize(data[i], standardize, mean, stdDev));
            // The name does not include the category, so a call for the next category replaces the
            // previous signal. Every call also appends the name to the input list.
            AddInput("NUM_IN_" + index.ToString(CultureInfo.InvariantCulture), values.ToArray());
        }

        public void ConvertCategoryVariableToInputsForDependentVariableCategory(int index, string[] data, string[] categories, int start, int stop,
            bool[] toProcess, string[] dependentData, string category, int categoryIndex, int casesInCategory, double onValue, double offValue,
            CultureInfo culture)
        {
            CheckNotDisposed();
            // Same one-hot coding as ConvertCategoryVariableToInputs, restricted to rows of one
            // dependent category.
            for (int c = 0; c < categories.Length; c++)
            {
                List<double> values = new List<double>(casesInCategory);
                for (int i = start; i <= stop; i++)
                    if (toProcess[i - start] && SameCategory(dependentData[i], category, culture))
                        values.Add(SameCategory(data[i], categories[c], culture) ? onValue : offValue);
                AddInput(CategoryInputName(index, c), values.ToArray());
            }
        }

        private static string CategoryInputName(int index, int category)
        {
            return "CAT_IN_" + index.ToString(CultureInfo.InvariantCulture) + "_" + category.ToString(CultureInfo.InvariantCulture);
        }

        private void AddInput(string name, double[] values)
        {
            // Registers the signal through ExecuteCommand, so the name check and error handling
            // match a user's INPUT command.
            SetSignal(name, values);
            ExecuteCommand("INPUT = " + name);
        }

        private static bool SameCategory(string a, string b, CultureInfo culture)
        {
            // A null row value never matches. Case is ignored under the given culture, or the
            // invariant culture when none is given.
            return a != null && string.Compare(a, b, true, culture ?? CultureInfo.InvariantCulture) == 0;
        }

        private static double Standardize(double value, bool standardize, double mean, double stdDev)
        {
            if (!standardize)
                return value;
            // A zero or negative stdDev only centres the value. For example, 7 with mean 5 and sd
            // 2 gives 1, and with sd 0 gives 2.
            return stdDev > 0.0 ? (value - mean) / stdDev : value - mean;
        }

        #endregion

        #region Commands

        /// <summary>
        /// Runs one engine command ("KEYWORD = value" or a bare keyword). Returns 0, or -1 for an
        /// error when errors are not thrown.
        /// </summary>
        public int ExecuteCommand(string command)
        {
            CheckNotDisposed();
            string key = command, value = "";
            // The command splits at the first '='; a bare keyword gets an empty value. The value
            // keeps its case and is trimmed.
            int eq = command.IndexOf('=');
            if (eq >= 0)
            {
                key = command.Substring(0, eq);
                value = command.Substring(eq + 1).Trim();
            }
            // The key is upper-cased and each run of spaces or tabs becomes one space, so "  mlfn
            // hid 1 " matches "MLFN HID 1".
            key = string.Join(" ", key.ToUpperInvariant().Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries));
            switch (key)
            {
                case "PROGRESS OFF": cbuf->progress = 0; return 0;
                case "PROGRESS ON": cbuf->progress = 1; return 0;
                case "INPUT":
                    // The signal must already exist when INPUT is given; it is looked up again by
                    // name at CUMULATE and PREDICT.
                    if (!_signals.ContainsKey(value))
                        return Fail(new NNDKErrorMessages().NeuralNetEngine__NamedSignalMissing + ": " + value);
                    _inputList.Add(value);
                    return 0;
                case "OUTPUT":
                    if (!_signals.ContainsKey(value))
                        return Fail(new NNDKErrorMessages().NeuralNetEngine__NamedSignalMissing + ": " + value);
                    _outputList.Add(value);
                    return 0;
                case "CLASS":
                    // CLASS reuses a known label, ignoring case, or appends a new one. Cases
                    // cumulated afterwards carry this index.
                    _currentClass = _classNames.FindIndex(c => string.Equals(c, value, StringComparison.OrdinalIgnoreCase));
                    if (_currentClass < 0)
                    {
                        _classNames.Add(value);
                        _currentClass = _classNames.Count - 1;
                    }
                    return 0;
                case "PRIOR":
                    // N: the class's cases are taken as they come (their counts act as the priors).
                    return value.Equals("N", StringComparison.OrdinalIgnoreCase) ? 0 : Fail("Unsupported prior: " + value);
                case "CLEAR INPUT LIST": _inputList.Clear(); return 0;
                case "CLEAR OUTPUT LIST": _outputList.Clear(); return 0;
                case "CLEAR TRAINING SET": FreeSet(ref _trainingSet); return 0;
                case "CLEAR TEST SET": FreeSet(ref _testSet); return 0;
                case "CLEAR CLASSES": _classNames.Clear(); _currentClass = -1; return 0;
                // CUMULATE appends the current input and output or class selection to the set.
                // CLEAR lines free it.
                case "CUMULATE TRAINING SET": return Cumulate(ref _trainingSet);
                case "CUMULATE TEST SET": return Cumulate(ref _testSet);
                case "NETWORK MODEL":
                    if (value.Equals("MLFN", StringComparison.OrdinalIgnoreCase)) _model = 1;
                    else if (value.Equals("SEPVAR", StringComparison.OrdinalIgnoreCase)) _model = 2;
                    else return Fail("Unknown network model: " + value);
                    return 0;
                case "MLFN HID 1": return ParseInt(value, out _mlfnHid1);
                case "MLFN HID 2": return ParseInt(value, out _mlfnHid2);
                case "SIGMA LOW": return ParseDouble(value, out cbuf->sigma_low);
                case "SIGMA HIGH": return ParseDouble(value, out cbuf->sigma_high);
                case "SIGMA TRIES": return ParseInt(value, out cbuf->sigma_tries);
                case "ACCURACY": return ParseInt(value, out cbuf->accuracy);
                case "REFINE": return ParseInt(value, out cbuf->refine);
                case "ALLOWABLE ERROR": return ParseDouble(value, out cbuf->allowable_error);
                case "NAME":
                    _outputNames.Clear();
                    // NAME lists the signals Predict writes, split at commas and trimmed: "A, B"
                    // gives "A" and "B".
                    foreach (string n in value.Split(','))
                        _outputNames.Add(n.Trim());
                    return 0;
                case "NETWORK PREDICT": return Predict(value);
                case "SAVE NETWORK": return SaveOrRestore(value, " TO ", true);
                case "RESTORE NETWORK": return SaveOrRestore(value, " FROM ", false);
            }
            // Any key not matched above fails and reports the whole command.
            return Fail("Unknown engine command: " + command);
        }

        private int ParseInt(string value, out int result)
        {
            return int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out result) ? 0 : Fail("Bad number: " + value);
        }

        private int ParseDouble(string value, out double result)
        {
            return double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out result) ? 0 : Fail("Bad number: " + value);
        }

        /// <summary>Appends one case per row of the input signals, with the output signals or the current class as target.</summary>
        private int Cumulate(ref TrainingSet* set)
        {
            // At least one input signal is required.
            if (_inputList.Count == 0)
                return Fail("No inputs for the set");
            // With no OUTPUT signals the set is a classification set, and each case is labelled
            // with the current class.
            bool byClass = _outputList.Count == 0;
            if (byClass && _currentClass < 0)
                return Fail("No outputs or class for the set");
            int nin = _inputList.Count, nout = byClass ? 0 : _outputList.Count;
            // The row count comes from the first input. SignalValue throws if a later signal is
            // shorter.
            int rows = SignalPointer(_inputList[0])->n;
            // The first call fixes the layout, and later calls must keep the same input and output
            // counts. For example, 3 inputs and 1 output give size 4, and case r sits at
            // data[(ntrain + r) * 4].
            if (set == null)
            {
                set = (TrainingSet*)Module1.malloc((uint)sizeof(TrainingSet));
                Zero(set, sizeof(TrainingSet));
                set->nin = nin;
                set->nout = nout;
                set->size = nin + nout;
            }
            else if (set->nin != nin || set->nout != nout)
                return Fail("The set's inputs or outputs changed");
            int total = set->ntrain + rows;
            // Grows the block to hold the old and new cases. Math.Max(1, ...) keeps the size
            // non-zero when there are no rows.
            set->data = (double*)Module1.realloc(set->data, (uint)(Math.Max(1, total * set->size) * sizeof(double)));
            if (byClass)
            {
                set->classes = (int*)Module1.realloc(set->classes, (uint)(Math.Max(1, total) * sizeof(int)));
                // nclasses grows to cover every label named so far. Cumulating A's rows and then
                // B's rows gives nclasses 2, with labels 0 and then 1.
                set->nclasses = Math.Max(set->nclasses, _classNames.Count);
            }
            for (int r = 0; r < rows; r++)
            {
                double* c = set->data + (long)(set->ntrain + r) * set->size;
                for (int j = 0; j < nin; j++)
                    c[j] = SignalValue(_inputList[j], r);
                for (int j = 0; j < nout; j++)
                    c[nin + j] = SignalValue(_outputList[j], r);
                if (byClass)
                    set->classes[set->ntrain + r] = _currentClass;
            }
            set->ntrain = total;
            return 0;
        }

        private Signal* SignalPointer(string name)
        {
            return SignalNameToPointer(name);
        }

        private double SignalValue(string name, int row)
        {
            Signal* s = SignalNameToPointer(name);
            // A row past the signal's end throws instead of calling Fail.
            if (row >= s->n)
                throw new Exception(new NNDKErrorMessages().NeuralNetEngine_SignalIn_BadParams + ": " + name);
            return s->sig[row];
        }

        private static void FreeSet(ref TrainingSet* set)
        {
            if (set != null)
                Module1.DestroyTrainingSet(set, 1);
            // The caller's pointer is nulled, so freeing the same set again does nothing.
            set = null;
        }

        #endregion

        #region Network

        private void FreeNetwork()
        {
            if (_network == null)
                return;
            // hid1_coefs, hid2_coefs and out_coefs point into weights, so only the weights block
            // is freed for them.
            if (_network->mlfn != null)
            {
                MLFN* m = _network->mlfn;
                Module1.free(m->weights);
                Module1.free(m->hid1);
                Module1.free(m->hid2);
                Module1.free(m->outputs);
                Module1.free(m);
            }
            if (_network->pnn != null)
            {
                PNNet* p = _network->pnn;
                Module1.free(p->sigma);
                // The kernel net holds its own set from CopySet or ReadNetwork, separate from the
                // engine's sets.
                FreeSet(ref p->tdata);
                Module1.free(p);
            }
            Module1.free(_network);
            _network = null;
        }

        /// <summary>Builds an MLFN of nin inputs, nhid1/nhid2 hidden and nout outputs (real domain).</summary>
        private MLFN* CreateMlfn(int nin, int nhid1, int nhid2, int nout, int outlin)
        {
            MLFN* m = (MLFN*)Module1.malloc((uint)sizeof(MLFN));
            Zero(m, sizeof(MLFN));
            m->nglob = nglob;
            m->domain = 1;
            m->nin = nin;
            m->nhid1 = nhid1;
            // A second hidden layer exists only when there is a first.
            m->nhid2 = nhid1 == 0 ? 0 : nhid2;
            m->nout = nout;
            m->outlin = outlin;
            m->pt_error_type = 1;
            // Each _n count adds 1 for the bias term feeding the next layer.
            m->nin_n = nin + 1;
            m->nhid1_n = m->nhid1 + 1;
            m->nhid2_n = m->nhid2 + 1;
            // For example, nin 4, nhid1 3, nhid2 0 and nout 2 give w1 = 3 * 5 = 15, w2 = 0, and wo
            // = 2 * 4 = 8, which is 23 weights.
            int w1 = m->nhid1 * m->nin_n, w2 = m->nhid2 * m->nhid1_n;
            int wo = nout * (m->nhid1 == 0 ? m->nin_n : (m->nhid2 == 0 ? m->nhid1_n : m->nhid2_n));
            m->nn_nwts = w1 + w2 + wo;
            m->weights = (double*)Module1.malloc((uint)(m->nn_nwts * sizeof(double)));
            // The three coefficient pointers are views into the one weights block: layer 1, then
            // layer 2, then the output layer.
            m->hid1_coefs = m->weights;
            m->hid2_coefs = m->weights + w1;
            m->out_coefs = m->weights + w1 + w2;
            // Each activation array has one extra slot.
            m->hid1 = (double*)Module1.malloc((uint)((m->nhid1 + 1) * sizeof(double)));
            m->hid2 = (double*)Module1.malloc((uint)((m->nhid2 + 1) * sizeof(double)));
            m->outputs = (double*)Module1.malloc((uint)((nout + 1) * sizeof(double)));
            return m;
        }

        /// <summary>
        /// Trains the named network on the training set with the current model. Returns false when
        /// the set cannot train it (too few cases) or training stopped before a usable net existed.
        /// </summary>
        public bool TrainNetwork(string NetName)
        {
            CheckNotDisposed();
            // With no set, Fail runs (and throws in exception mode), and otherwise the method
            // returns false.
            if (_trainingSet == null)
            {
                Fail("No training set");
                return false;
            }
            // The old net is freed first, so a rejected or failed training leaves no network.
            FreeNetwork();
            _network = (Network*)Module1.malloc((uint)sizeof(Network));
            Zero(_network, sizeof(Network));
            _network->model = _model;
            _network->nin = _trainingSet->nin;
            _network->nout = _trainingSet->nout;
            _network->nclasses = _trainingSet->nclasses;
            sbyte* error = stackalloc sbyte[256];
            // A non-zero result rejects the set. The method returns false without calling Fail,
            // and the message written to error is not passed on.
            if (Module1.CheckTrainingData(nglob, _trainingSet, _network, error) != 0)
            {
                FreeNetwork();
                return false;
            }
            // The name is set before training so the net can be addressed as soon as training
            // returns.
            _networkName = NetName;
            _training = true;
            bool usable;
            try
            {
                usable = _model == 1 ? TrainMlfn() : TrainKernelNet();
            }
            finally
            {
                _training = false;
            }
            if (!usable)
                FreeNetwork();
            return usable;
        }

        /// <summary>
        /// Conjugate-gradient training from the best of several random starts; each iteration is a
        /// trial. A stall restarts from a perturbation of the best weights. The best weights are kept.
        /// </summary>
        private bool TrainMlfn()
        {
            LearnParams lp;
            NetParams np;
            MiscParams mp;
            AnnealParams ap;
            // lp.anneal points at the local ap before SetDefaultParams fills all the parameter
            // blocks. These are stack locals that last only for this call.
            lp.@anneal = &ap;
            Module1.SetDefaultParams(nglob, &np, &lp, &mp);
            // A classifier gets one output per class with non-linear outputs (outlin 0). Numeric
            // targets get nout linear outputs.
            int nout = _trainingSet->nclasses > 0 ? _trainingSet->nclasses : _trainingSet->nout;
            MLFN* net = CreateMlfn(_trainingSet->nin, _mlfnHid1, _mlfnHid2, nout, _trainingSet->nclasses > 0 ? 0 : 1);
            _network->mlfn = net;
            _network->nout = nout;
            int n = net->nn_nwts;
            // Six weight-sized vectors come first, then two work areas of nout + nhid1 + nhid2 + 1
            // values each. The fixed block pins the array so the pointers stay valid.
            double[] buffers = new double[6 * n + 2 * (nout + net->nhid1 + net->nhid2) + 2];
            fixed (double* b = buffers)
            {
                double* best = b, grad = b + n, prev = b + 2 * n, dir = b + 3 * n, start = b + 4 * n, trial = b + 5 * n;
                double* work1 = b + 6 * n, work2 = work1 + nout + net->nhid1 + net->nhid2 + 1;
                double bestErr = double.MaxValue;
                // Tries 5 * init_tries random starts (at least 5) and keeps the one with the
                // lowest error.
                for (int t = 0; t < Math.Max(1, lp.init_tries) * 5; t++)
                {
                    RandomWeights(net);
                    double e = Module1.MlfnError(net, _trainingSet, work1);
                    if (e < bestErr)
                    {
                        bestErr = e;
                        Copy(net->weights, best, n);
                    }
                }
                Copy(best, net->weights, n);
                double err = Module1.ComputeGradient(net, _trainingSet, work1, work2, grad);
                // The first search direction is the gradient itself.
                Copy(grad, dir, n);
                int stall = 0;
                for (int iter = 1; iter <= lp.max_iterations; iter++)
                {
                    Copy(net->weights, start, n);
                    double newErr = LineSearch(net, start, dir, trial, err, work1);
                    if (newErr < bestErr)
                    {
                        bestErr = newErr;
                        Copy(net->weights, best, n);
                    }
                    // stall counts iterations that improve by less than 1e-10 * (1 + err); with
                    // err 2.0 the threshold is 3e-10. Any larger improvement resets it.
                    stall = (err - newErr) < 1e-10 * (1.0 + err) ? stall + 1 : 0;
                    Copy(grad, prev, n);
                    err = Module1.ComputeGradient(net, _trainingSet, work1, work2, grad);
                    double gamma = Module1.ConjugateGamma(nglob, n, prev, grad);
                    // A negative gamma, or every n-th iteration (23, 46, ... for n = 23), resets
                    // the direction to the plain gradient.
                    if (gamma < 0.0 || iter % n == 0)
                        gamma = 0.0;
                    for (int i = 0; i < n; i++)
                        dir[i] = grad[i] + gamma * dir[i];
                    if (stall >= 3)
                    {
                        // Stalled: jump to a random neighbour of the best weights and start over.
                        Module1.Perturb(nglob, n, best, net->weights, 0.5, 1);
                        err = Module1.ComputeGradient(net, _trainingSet, work1, work2, grad);
                        Copy(grad, dir, n);
                        stall = 0;
                    }
                    // Stops when a handler asks or bestErr reaches ALLOWABLE ERROR. bestErr is
                    // tracked across perturbation restarts.
                    if (ReportProgress(bestErr, iter, true) || bestErr <= cbuf->allowable_error)
                        break;
                }
                // The net ends with the best weights seen, not the last ones tried.
                Copy(best, net->weights, n);
            }
            return true;
        }

        /// <summary>Minimizes the error along dir from start (weights end at the minimum found).</summary>
        private double LineSearch(MLFN* net, double* start, double* dir, double* trial, double err0, double* work)
        {
            int n = net->nn_nwts;
            // Improving steps double the step. The first failure after an improvement ends the
            // search, and failures before any improvement shrink the step by 0.3. For example,
            // with err0 1.0: step 1 gives 1.2, step 0.3 gives 0.9, step 0.6 gives 0.85, step 1.2
            // gives 0.95, so the best step is 0.6.
            double step = 1.0, bestStep = 0.0, bestErr = err0;
            // Shrink until the step improves, then double while it keeps improving.
            for (int k = 0; k < 40; k++)
            {
                for (int i = 0; i < n; i++)
                    net->weights[i] = start[i] + step * dir[i];
                double e = Module1.MlfnError(net, _trainingSet, work);
                if (e < bestErr)
                {
                    bestErr = e;
                    bestStep = step;
                    step *= 2.0;
                }
                else if (bestStep > 0.0)
                    break;
                else
                    step *= 0.3;
            }
            // The loop leaves the weights at its last trial, so they are reset to the best point.
            // If nothing improved within 40 tries, bestStep is 0 and the weights return to start.
            for (int i = 0; i < n; i++)
                net->weights[i] = start[i] + bestStep * dir[i];
            return bestErr;
        }

        private void RandomWeights(MLFN* net)
        {
            for (int i = 0; i < net->nn_nwts; i++)
                net->weights[i] = (Module1.UniformRandom(nglob) - 0.5) * 2.0;
        }

        private static void Zero(void* p, int bytes)
        {
            // Module1.malloc does not clear memory. Structs are zeroed so fields that are never
            // set read as 0 or null.
            for (int i = 0; i < bytes; i++)
                ((byte*)p)[i] = 0;
        }

        private static void Copy(double* from, double* to, int n)
        {
            // The source comes first and the destination second.
            for (int i = 0; i < n; i++)
                to[i] = from[i];
        }

        /// <summary>
        /// SEPVAR training: the best common sigma on a log grid from SIGMA LOW to SIGMA HIGH, then
        /// ACCURACY passes that scale each input's own sigma; the leave-one-out error is the score.
        /// </summary>
        private bool TrainKernelNet()
        {
            int nin = _trainingSet->nin;
            PNNet* pnn = (PNNet*)Module1.malloc((uint)sizeof(PNNet));
            Zero(pnn, sizeof(PNNet));
            pnn->nin = nin;
            pnn->nout = _trainingSet->nout;
            pnn->nclasses = _trainingSet->nclasses;
            // One sigma per input.
            pnn->sigma = (double*)Module1.malloc((uint)(nin * sizeof(double)));
            // During the search tdata is the engine's own set; it is replaced by a copy below.
            pnn->tdata = _trainingSet;
            _network->pnn = pnn;
            int trials = 0;
            double bestErr = double.MaxValue, bestSigma = cbuf->sigma_low;
            // At least 2 tries, so the divisor tries - 1 in the exponent is never zero.
            int tries = Math.Max(2, cbuf->sigma_tries);
            bool stopped = false;
            for (int t = 0; t < tries && !stopped; t++)
            {
                // The grid is geometric. With the defaults (0.01 to 15, 30 tries), t = 0 gives
                // 0.01, t = 29 gives 15, and each step multiplies sigma by about 1.29.
                double s = cbuf->sigma_low * Math.Pow(cbuf->sigma_high / cbuf->sigma_low, t / (double)(tries - 1));
                for (int j = 0; j < nin; j++)
                    pnn->sigma[j] = s;
                double e = Module1.ComputeError(pnn, _trainingSet);
                if (e < bestErr)
                {
                    bestErr = e;
                    bestSigma = s;
                }
                // Progress is reported as not yet usable here. If a handler stops the search, the
                // best grid sigma so far is still applied below.
                stopped = ReportProgress(bestErr, ++trials, false);
            }
            for (int j = 0; j < nin; j++)
                pnn->sigma[j] = bestSigma;
            // Each pass tries each input's sigma times 0.5, 0.8, 1.25 and 2, starting from its
            // kept value. A change is kept only if it beats the best error overall. For example,
            // sigma 0.4 with best 0.2: x1.25 gives 0.18 and is kept; x2 then gives 0.19, which is
            // not below 0.18, so it is not kept.
            double[] factors = { 0.5, 0.8, 1.25, 2.0 };
            for (int pass = 0; pass < cbuf->accuracy && !stopped; pass++)
                for (int j = 0; j < nin && !stopped; j++)
                {
                    double keep = pnn->sigma[j], bestHere = keep;
                    foreach (double f in factors)
                    {
                        pnn->sigma[j] = keep * f;
                        double e = Module1.ComputeError(pnn, _trainingSet);
                        if (e < bestErr)
                        {
                            bestErr = e;
                            bestHere = pnn->sigma[j];
                        }
                    }
                    // The input's sigma is set to the best value found; all factor trials are
                    // measured from keep.
                    pnn->sigma[j] = bestHere;
                    stopped = ReportProgress(bestErr, ++trials, true);
                }
            // The net keeps its own copy of the cases; the engine's training set may be cleared later.
            pnn->tdata = CopySet(_trainingSet);
            return true;
        }

        private static TrainingSet* CopySet(TrainingSet* from)
        {
            TrainingSet* to = (TrainingSet*)Module1.malloc((uint)sizeof(TrainingSet));
            *to = *from;
            long values = (long)from->ntrain * from->size;
            to->data = (double*)Module1.malloc((uint)(Math.Max(1, values) * sizeof(double)));
            Buffer.MemoryCopy(from->data, to->data, values * sizeof(double), values * sizeof(double));
            to->classes = null;
            if (from->classes != null)
            {
                to->classes = (int*)Module1.malloc((uint)(Math.Max(1, from->ntrain) * sizeof(int)));
                Buffer.MemoryCopy(from->classes, to->classes, from->ntrain * sizeof(int), from->ntrain * sizeof(int));
            }
            return to;
        }

        /// <summary>Hands the state to StopCheck handlers (through Module1.UserStopRequested); true asks to stop.</summary>
        private bool ReportProgress(double mse, double trials, bool usable)
        {
            // The shared event args carry the latest error, the trial count and whether the net is
            // usable if stopped now.
            _stopCheckEventArgs.Mse = mse;
            _stopCheckEventArgs.TrialCount = trials;
            _stopCheckEventArgs.CanStopAndGetUsableNet = usable;
            return Module1.UserStopRequested(nglob) != 0;
        }

        internal bool RaiseStopCheckIfTraining()
        {
            // Outside training, returns false without raising StopCheck.
            if (!_training)
                return false;
            // StopTraining is reset so an earlier answer does not carry over. A handler sets it to
            // true to stop.
            _stopCheckEventArgs.StopTraining = false;
            raise_StopCheck(this, _stopCheckEventArgs);
            return _stopCheckEventArgs.StopTraining;
        }

        /// <summary>Runs the net on one case; outputs gets nout values (class probabilities for classifiers).</summary>
        private void RunNetwork(double* input, double* outputs)
        {
            if (_network->model == 1)
            {
                MLFN* m = _network->mlfn;
                // Trial fills m->outputs from the input case.
                Module1.Trial(m, input);
                if (_network->nclasses > 0)
                {
                    // tanh outputs (-1..1) to probabilities summing to one
                    double sum = 0.0;
                    for (int k = 0; k < m->nout; k++)
                        sum += outputs[k] = (m->outputs[k] + 1.0) * 0.5 + 1e-12;
                    for (int k = 0; k < m->nout; k++)
                        outputs[k] /= sum;
                }
                else
                    for (int k = 0; k < m->nout; k++)
                        outputs[k] = m->outputs[k];
            }
            else
                Module1.KernelNetOutputs(_network->pnn, input, -1, outputs);
        }

        private int OutputCount
        {
            // A classifier has one output per class; otherwise there is one per numeric target.
            get { return _network->nclasses > 0 ? _network->nclasses : _network->nout; }
        }

        /// <summary>NETWORK PREDICT = rows name: runs the net on the input signals into the signals named by NAME.</summary>
        private int Predict(string value)
        {
            // The value is a row count and a net name, for example "120 MyNet". Any extra words
            // are ignored.
            string[] parts = value.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            int rows;
            if (parts.Length < 2 || !int.TryParse(parts[0], NumberStyles.Integer, CultureInfo.InvariantCulture, out rows))
                return Fail("Bad NETWORK PREDICT: " + value);
            if (_network == null || !string.Equals(parts[1], _networkName, StringComparison.OrdinalIgnoreCase))
                return Fail("Network missing: " + parts[1]);
            if (_inputList.Count != _network->nin)
                return Fail("Input list does not match the network");
            int nout = OutputCount;
            // NAME must list at least one signal per output; any extra names are ignored.
            if (_outputNames.Count < nout)
                return Fail("NAME gives fewer signals than the network has outputs");
            double[][] results = new double[nout][];
            for (int k = 0; k < nout; k++)
                results[k] = new double[rows];
            // Each row reads the input signals in input-list order. A signal shorter than rows
            // throws.
            double* x = stackalloc double[_network->nin];
            double* o = stackalloc double[nout];
            for (int r = 0; r < rows; r++)
            {
                for (int j = 0; j < _network->nin; j++)
                    x[j] = SignalValue(_inputList[j], r);
                RunNetwork(x, o);
                for (int k = 0; k < nout; k++)
                    results[k][r] = o[k];
            }
            // Output signals are written only after every row has run, so a throw partway through
            // leaves the earlier output signals as they were.
            for (int k = 0; k < nout; k++)
                SetSignal(_outputNames[k], results[k]);
            return 0;
        }

        /// <summary>Mean squared error (classifiers: misclassified fraction) of the named net on the test set.</summary>
        public double TestNetwork(string NetName)
        {
            CheckNotDisposed();
            // On a mismatch, Fail runs and NaN is returned when errors are not thrown.
            if (_network == null || _testSet == null || !string.Equals(NetName, _networkName, StringComparison.OrdinalIgnoreCase))
            {
                Fail("No network or test set: " + NetName);
                return double.NaN;
            }
            int nout = OutputCount;
            double* o = stackalloc double[nout];
            double err = 0.0;
            for (int i = 0; i < _testSet->ntrain; i++)
            {
                // A case's inputs start the row and its targets follow at offset nin, matching
                // Cumulate's layout.
                double* c = _testSet->data + (long)i * _testSet->size;
                RunNetwork(c, o);
                if (_network->nclasses > 0)
                {
                    int best = 0;
                    // Picks the largest output; ties go to the lowest class index. Each wrong pick
                    // adds 1.
                    for (int k = 1; k < nout; k++)
                        if (o[k] > o[best])
                            best = k;
                    err += best == _testSet->classes[i] ? 0.0 : 1.0;
                }
                else
                    for (int k = 0; k < nout; k++)
                        err += (c[_testSet->nin + k] - o[k]) * (c[_testSet->nin + k] - o[k]) / nout;
            }
            // The total is divided by the case count. An empty test set gives 0.
            _lastTestError = err / Math.Max(1, _testSet->ntrain);
            return _lastTestError;
        }

        #endregion

        #region Save and restore

        private const int FileMagic = 0x54454e4e; // "NNET"

        private int SaveOrRestore(string value, string separator, bool save)
        {
            // The separator is searched for in an upper-cased copy, so "to" matches " TO ". "MyNet
            // TO c:\nets\a.net" gives the name "MyNet" and the file "c:\nets\a.net".
            int at = value.ToUpperInvariant().IndexOf(separator, StringComparison.Ordinal);
            if (at < 0)
                return Fail("Bad network file command: " + value);
            string name = value.Substring(0, at).Trim(), file = value.Substring(at + separator.Length).Trim();
            // The C runtime here takes the platform's separators; callers write Windows paths.
            IntPtr path = Marshal.StringToHGlobalAnsi(file.Replace('\\', System.IO.Path.DirectorySeparatorChar));
            // Binary modes, so the raw ints and doubles are written and read byte for byte.
            IntPtr mode = Marshal.StringToHGlobalAnsi(save ? "wb" : "rb");
            _iobuf* fp = Module1.fopen((sbyte*)path, (sbyte*)mode);
            // The unmanaged strings are freed right after fopen, whether or not it succeeded.
            Marshal.FreeHGlobal(path);
            Marshal.FreeHGlobal(mode);
            if (fp == null)
                return Fail("Cannot open network file " + file);
            int rc;
            // The file is closed even when ReadInt throws on a short file; the exception then
            // passes by Fail.
            try
            {
                rc = save ? WriteNetwork(name, fp) : ReadNetwork(name, fp);
            }
            finally
            {
                Module1.fclose(fp);
            }
            // Any non-zero result from writing or reading becomes one Fail naming the file.
            return rc == 0 ? 0 : Fail("Error in network file " + file);
        }

        private static void WriteInts(_iobuf* fp, params int[] values)
        {
            // Writes all the ints in one fwrite of 4-byte items. The count written is not checked
            // here.
            fixed (int* v = values)
                Module1.fwrite(v, 4U, (uint)values.Length, fp);
        }

        private static int ReadInt(_iobuf* fp)
        {
            int v = 0;
            // A short read throws instead of returning an error code.
            if (Module1.fread(&v, 4U, 1U, fp) != 1U)
                throw new Exception("Network file is cut short");
            return v;
        }

        private int WriteNetwork(string name, _iobuf* fp)
        {
            // A missing net or a different name returns 1, which SaveOrRestore turns into a Fail.
            if (_network == null || !string.Equals(name, _networkName, StringComparison.OrdinalIgnoreCase))
                return 1;
            // The header is five ints: the FileMagic value, model, nin, nout and nclasses.
            // ReadNetwork reads them back in the same order.
            WriteInts(fp, FileMagic, _network->model, _network->nin, _network->nout, _network->nclasses);
            if (_network->model == 1)
            {
                MLFN* m = _network->mlfn;
                // For an MLFN, the layer sizes and outlin follow the header, then the weights in
                // WriteWeights' format.
                WriteInts(fp, m->nhid1, m->nhid2, m->outlin);
                return Module1.WriteWeights(m, fp);
            }
            PNNet* p = _network->pnn;
            TrainingSet* t = p->tdata;
            // For a kernel net, the file holds the nin sigmas, five set counts, the case values
            // and, for classifiers, one class int per case.
            Module1.fwrite(p->sigma, 8U, (uint)p->nin, fp);
            WriteInts(fp, t->ntrain, t->nin, t->nout, t->nclasses, t->size);
            Module1.fwrite(t->data, 8U, (uint)(t->ntrain * t->size), fp);
            if (t->nclasses > 0)
                Module1.fwrite(t->classes, 4U, (uint)t->ntrain, fp);
            return Module1.ferror(fp) == 0 ? 0 : 1;
        }

        private int ReadNetwork(string name, _iobuf* fp)
        {
            // A wrong first int returns 1 before the current net is touched.
            if (ReadInt(fp) != FileMagic)
                return 1;
            // From here on the previous net is gone, whatever the rest of the file holds.
            FreeNetwork();
            _network = (Network*)Module1.malloc((uint)sizeof(Network));
            Zero(_network, sizeof(Network));
            _network->model = ReadInt(fp);
            _network->nin = ReadInt(fp);
            _network->nout = ReadInt(fp);
            _network->nclasses = ReadInt(fp);
            // The file holds no name; the net takes the name given in the command.
            _networkName = name;
            if (_network->model == 1)
            {
                int h1 = ReadInt(fp), h2 = ReadInt(fp), outlin = ReadInt(fp);
                // nout is the saved net's output count (the class count for classifiers), so
                // CreateMlfn rebuilds the same weight layout before ReadWeights fills it.
                _network->mlfn = CreateMlfn(_network->nin, h1, h2, _network->nout, outlin);
                return Module1.ReadWeights(_network->mlfn, fp);
            }
            PNNet* p = (PNNet*)Module1.malloc((uint)sizeof(PNNet));
            Zero(p, sizeof(PNNet));
            _network->pnn = p;
            p->nin = _network->nin;
            p->nout = _network->nout;
            p->nclasses = _network->nclasses;
            p->sigma = (double*)Module1.malloc((uint)(p->nin * sizeof(double)));
            // Individual fread counts here are not checked; ferror at the end turns a read error
            // into 2.
            Module1.fread(p->sigma, 8U, (uint)p->nin, fp);
            TrainingSet* t = (TrainingSet*)Module1.malloc((uint)sizeof(TrainingSet));
            Zero(t, sizeof(TrainingSet));
            p->tdata = t;
            t->ntrain = ReadInt(fp);
            t->nin = ReadInt(fp);
            t->nout = ReadInt(fp);
            t->nclasses = ReadInt(fp);
            t->size = ReadInt(fp);
            // The data block is sized from the counts just read, with Math.Max(1, ...) keeping an
            // empty set valid.
            t->data = (double*)Module1.malloc((uint)(Math.Max(1, t->ntrain * t->size) * sizeof(double)));
            Module1.fread(t->data, 8U, (uint)(t->ntrain * t->size), fp);
            if (t->nclasses > 0)
            {
                t->classes = (int*)Module1.malloc((uint)(Math.Max(1, t->ntrain) * sizeof(int)));
                Module1.fread(t->classes, 4U, (uint)t->ntrain, fp);
            }
            return Module1.ferror(fp) == 0 ? 0 : 2;
        }

        #endregion
    }
}
