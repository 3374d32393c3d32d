/*
 * Declares managed views of COM types so that .NET code can create a settings object, call into an
 * application object and read or write a correlation matrix through COM. No method here has a
 * managed body: each extern method and each interface member is forwarded by the runtime to the
 * underlying COM object, so all behavior lives on the COM side. Properties appear as get_/set_
 * method pairs that share one DispId, and every setter takes its value by ref, so callers pass a
 * variable rather than a literal. RDKStatistics and the two enums fix layouts and numeric values
 * so data can cross the COM boundary unchanged.
 */
namespace Galvator.RdkPia
{
    /// <summary>
    /// Because of ComImport, writing new RDKSettingsClass() makes the runtime create the COM object
    /// registered under this GUID instead of running a managed constructor. The class holds no
    /// state of its own: every member is virtual extern with InternalCall, so each call is routed
    /// to that COM object. It implements the two interfaces it lists, and casting an instance to
    /// another ComImport interface triggers a QueryInterface for that interface's GUID, which
    /// throws InvalidCastException if the object does not support it.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.ClassInterfaceAttribute((short)0)]
    [System.Runtime.InteropServices.GuidAttribute("9A5B23B2-6CA7-11D5-92DE-000102610604")]
    public class RDKSettingsClass : Galvator.RdkPia._RDKSettings, Galvator.RdkPia.RDKSettings
    {
        /// <summary>
        /// Shares DispId 1745027082 with set_AutoStopPercentageChange, which is how late-bound
        /// callers see the pair as one read/write property rather than two methods.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027082)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern double get_AutoStopPercentageChange();

        /// <summary>
        /// The In/Out ref parameter passes the value by reference in both directions, so the caller
        /// must supply a variable, and that variable may hold whatever the COM side leaves in it
        /// after the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027082)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_AutoStopPercentageChange([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref double p0);

        /// <summary>
        /// Returns a 32-bit int, so values outside the Int32 range cannot be read or written
        /// through this pair.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027081)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern int get_AutoStopCheckFreq();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027081)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_AutoStopCheckFreq([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        /// <summary>
        /// The bool crosses COM using the runtime's default COM bool marshaling, so the managed
        /// value is converted on each call rather than shared with the COM object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027080)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern bool get_AutoStop();

        /// <summary>
        /// Setting this property changes only the COM object's state; nothing in this class caches
        /// the value, so a later get_AutoStop asks the COM side again.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027080)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_AutoStop([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        /// <summary>
        /// Paired with set_NumSimulations through DispId 1745027079; the getter and setter must
        /// keep the same DispId for late binding to treat them as one property.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027079)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern int get_NumSimulations();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027079)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_NumSimulations([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        /// <summary>
        /// Same pattern as NumSimulations but under its own DispId, so the two counts are separate
        /// properties on the COM object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027078)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern int get_NumIterations();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027078)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_NumIterations([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        /// <summary>
        /// The enum is passed as its underlying numeric value, so the COM side sees only the number
        /// and any renumbering of RDKSamplingType changes what is selected.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027077)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern RDKSamplingType get_SamplingType();

        /// <summary>
        /// Taken by ref like every setter here, so an enum variable is needed; a constant must
        /// first be stored in a local.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027077)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_SamplingType([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref RDKSamplingType p0);

        /// <summary>
        /// Paired with set_UseDifferentSeedEachSimulation under DispId 1745027076; reading it
        /// reflects the COM object's current setting at the time of the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027076)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern bool get_UseDifferentSeedEachSimulation();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027076)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_UseDifferentSeedEachSimulation([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        /// <summary>
        /// Seed and UseDifferentSeedEachSimulation are independent properties with separate
        /// DispIds; this getter returns only the stored seed value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027075)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern int get_Seed();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027075)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_Seed([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        /// <summary>
        /// Paired with set_CollectDistributionSamples under DispId 1745027074.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027074)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern bool get_CollectDistributionSamples();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027074)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_CollectDistributionSamples([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        /// <summary>
        /// Paired with set_DisplayProgressBar under DispId 1745027073.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern bool get_DisplayProgressBar();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_DisplayProgressBar([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        /// <summary>
        /// The return value is marshaled from a BSTR, so the runtime copies it into a new managed
        /// string and releases the native BSTR; the caller never owns native memory.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027072)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern string get_ModelName();

        /// <summary>
        /// For a ref string marked BStr, the runtime allocates a BSTR for the call and converts
        /// whatever the COM side leaves back into a managed string, which may replace the caller's
        /// variable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027072)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void set_ModelName([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    }

    /// <summary>
    /// With ComImport and no InterfaceTypeAttribute, the runtime treats this interface as dual, so
    /// the declaration order of its members fixes the vtable slot each call uses; inserting,
    /// removing or reordering a member sends later calls to the wrong slot. The
    /// getter-before-setter order of each pair is part of that layout.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)16)]
    [System.Runtime.InteropServices.GuidAttribute("9A5B23B1-6CA7-11D5-92DE-000102610604")]
    public interface RDKSettings___v0
    {
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027082)]
        double get_AutoStopPercentageChange();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027082)]
        void set_AutoStopPercentageChange([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref double p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027081)]
        int get_AutoStopCheckFreq();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027081)]
        void set_AutoStopCheckFreq([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027080)]
        bool get_AutoStop();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027080)]
        void set_AutoStop([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027079)]
        int get_NumSimulations();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027079)]
        void set_NumSimulations([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027078)]
        int get_NumIterations();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027078)]
        void set_NumIterations([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027077)]
        Galvator.RdkPia.RDKSamplingType get_SamplingType();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027077)]
        void set_SamplingType([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref Galvator.RdkPia.RDKSamplingType p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027076)]
        bool get_UseDifferentSeedEachSimulation();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027076)]
        void set_UseDifferentSeedEachSimulation([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027075)]
        int get_Seed();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027075)]
        void set_Seed([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027074)]
        bool get_CollectDistributionSamples();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027074)]
        void set_CollectDistributionSamples([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        bool get_DisplayProgressBar();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        void set_DisplayProgressBar([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027072)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_ModelName();

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027072)]
        void set_ModelName([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// A read-only property with a getter only. Among the types shown, only this interface
        /// declares it; RDKSettingsClass has no such member, so code holding the class reaches it
        /// by casting to this interface, which queries the COM object for this GUID.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027083)]
        int SeedLastSimulation
        {
            [System.Runtime.InteropServices.DispIdAttribute((int)1745027083)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Sequential layout with Pack = 4 sets the marshaled offsets: NumDataPoints at 0, NumErrors at
    /// 4, Minimum at 8, each later double 8 bytes further, Mode at 64 and Percentiles at 72, for a
    /// total of 8 + 8 × 8 + 19 × 8 = 224 bytes. Pack = 4 adds no padding here because the two ints
    /// already bring the first double to offset 8; it would matter if a 4-byte field were inserted
    /// before a double.
    /// </summary>
    [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 4)]
    [System.Runtime.InteropServices.GuidAttribute("9A5B23A7-6CA7-11D5-92DE-000102610604")]
    public struct RDKStatistics
    {
        /// <summary>
        /// A 4-byte int, so together with NumErrors it occupies exactly the 8 bytes before the
        /// first double.
        /// </summary>
        public int NumDataPoints;

        public int NumErrors;

        /// <summary>
        /// The eight doubles from Minimum to Mode are stored inline one after another, so their
        /// order must match the layout on the COM side.
        /// </summary>
        public double Minimum;

        public double Maximum;

        public double Mean;

        public double StdDeviation;

        public double Variance;

        public double Skewness;

        public double Kurtosis;

        public double Mode;

        /// <summary>
        /// ByValArray with SizeConst 19 embeds 19 doubles (152 bytes) directly in the struct
        /// instead of a pointer. When the struct is marshaled back from native memory, the runtime
        /// creates an array of exactly 19 elements. A default-constructed RDKStatistics has
        /// Percentiles set to null until an array is assigned.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = (int)19)]
        public double[] Percentiles;
    }

    /// <summary>
    /// Values are given explicitly and cross COM as their int values, so 0 and 1 must keep their
    /// current meanings for both sides to agree.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23C5-6CA7-11D5-92DE-000102610604")]
    public enum RDKSummaryLimitType
    {
        RDKLimitTypePercentiles = 0,

        RDKLimitTypeStdDeviations = 1
    }

    /// <summary>
    /// Like RDKSummaryLimitType, only the numbers 0 and 1 travel across COM; the member names exist
    /// only on the managed side.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23C6-6CA7-11D5-92DE-000102610604")]
    public enum RDKTornadoGraphType
    {
        RDKTornadoRegression = 0,

        RDKTornadoCorrelation = 1
    }

    /// <summary>
    /// A dual interface in which declaration order defines the vtable, so it must stay as written,
    /// including set_FiltersEnabled before get_FiltersEnabled and set_ArrayBaseOption before
    /// get_ArrayBaseOption. Members marked FHidden are still callable and are only hidden from
    /// type-library browsing.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("7232CDEC-CA81-4C22-BF28-AE00FBA9BC7A")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)4304)]
    public interface _RDKApplication
    {
        /// <summary>
        /// OptionalAttribute together with DefaultParameterValue(true) lets COM-aware callers omit
        /// the argument, in which case true is passed. The method is marked hidden; Initialize
        /// takes the same parameter but has no default.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809351)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        void Init([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(true)] ref bool useInterfaceMode);

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809352)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Free();

        /// <summary>
        /// Takes no arguments and returns nothing, so its effect can only be observed through later
        /// calls on this or other COM objects.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809354)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Simulate();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809355)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool DisplayAuthorizationDialog();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809356)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ClearModel();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809357)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ClearFilters();

        /// <summary>
        /// Setter declared before getter for this property; the two share DispId 1745027073, which
        /// pairs them for late binding.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_FiltersEnabled([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool get_FiltersEnabled();

        /// <summary>
        /// FileName is passed as a BSTR by reference. modelDefOnly is optional and defaults to
        /// false when omitted, so a plain SaveFile(name) call passes false.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809358)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SaveFile([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string FileName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(false)] ref bool modelDefOnly);

        /// <summary>
        /// The object return is marshaled from a VARIANT (UnmanagedType.Struct), so the managed
        /// type the caller receives depends on what the COM side puts in it and must be checked or
        /// cast before use.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809359)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object LoadFile([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string FileName);

        /// <summary>
        /// The double is passed by reference, so even a literal test value has to be placed in a
        /// variable first; the bool result comes from the COM side alone.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809362)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool ValueIsError([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref double v);

        /// <summary>
        /// Same calling pattern as ValueIsError, with its own DispId, so the two checks are
        /// independent COM calls.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809363)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool ValueIsFiltered([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref double v);

        /// <summary>
        /// Each of this method and the next two returns one int and is marked hidden.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809367)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        int ROVersionMajorGet();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809368)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        int ROVersionMinorGet();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809369)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        int ROVersionRevisionGet();

        /// <summary>
        /// Passes a bool by reference and returns nothing; marked hidden like the other RO-prefixed
        /// members.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809370)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        void ROModeLet([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p_Val);

        /// <summary>
        /// The object is marshaled as an IDispatch pointer, so the argument must be something the
        /// runtime can expose through IDispatch.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809371)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        void ROPartnerSet([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] ref object p_Val);

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809372)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        void ROFreePartnerReference();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809373)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        int RORskLibVarsIDGet();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809374)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        void ROStopOnConvergenceIsOnSet([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p_Val);

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809375)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        void ROThereAreIterConstraintsLet([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p_Val);

        /// <summary>
        /// Unlike Init, useInterfaceMode has no default value, so every caller must pass a
        /// variable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809376)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Initialize([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool useInterfaceMode);

        /// <summary>
        /// Returns a bool from the COM side and takes no input; hidden from type-library browsing.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809381)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        bool ROIsInitialized();

        [System.Runtime.InteropServices.DispIdAttribute((int)1610809382)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        bool ROUsingInterface();

        /// <summary>
        /// ArrayBaseOption is a 16-bit short, so values must fit in -32768 to 32767 and an int has
        /// to be cast down before being stored in the variable passed by ref.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027092)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_ArrayBaseOption([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short p0);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027092)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short get_ArrayBaseOption();
    }

    /// <summary>
    /// Also a dual interface whose member order fixes its vtable. Matrix and Inputs are indexed
    /// properties: each get_/set_ pair shares a DispId and takes its index arguments first.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("9A5B23D1-6CA7-11D5-92DE-000102610604")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute((short)4304)]
    public interface _RDKCorrelation
    {
        /// <summary>
        /// Both indexes are shorts passed by ref, so a caller holding int loop counters must copy
        /// them into short variables, limiting each index to at most 32767.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        double get_Matrix([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short rowIndex, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short colIndex);

        /// <summary>
        /// The new value comes last, after the row and column indexes; this matches the
        /// indexed-property convention that keeps this setter paired with get_Matrix under DispId
        /// 1745027073.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027073)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_Matrix([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short rowIndex, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short colIndex, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref double p2);

        /// <summary>
        /// RDKInput is marshaled as a COM interface pointer, so whatever object is passed must
        /// expose that interface to the COM side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1745027072)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_Inputs([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short Index, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ref Galvator.RdkPia.RDKInput p1);

        [System.Runtime.InteropServices.DispIdAttribute((int)1745027072)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        Galvator.RdkPia.RDKInput get_Inputs([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short Index);

        /// <summary>
        /// CorrectIfNotValid is optional and defaults to false, so calling with the argument
        /// omitted passes false; the bool result is computed on the COM side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute((int)1610809352)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool CheckConsistency([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(false)] ref bool CorrectIfNotValid);
    }
}
