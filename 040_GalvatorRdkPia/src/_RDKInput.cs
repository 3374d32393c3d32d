/*
 * Declares a COM interface, bound by GUID, through which managed code calls an unmanaged
 * component. It has two paired accessors for StressMinPercentile and StressMaxPercentile, a pair
 * of calls that define and clear a default distribution, and a long run of RISK-prefixed methods
 * that each take parameters and return a double. The runtime supplies every body because the
 * interface is ComImport and each member is InternalCall, so each call goes through the COM
 * object's interface table. Every RISK method except RISKSimTable ends with the same three
 * optional parameters, TruncMin, TruncMax and Shift. No state is kept on the managed side:
 * whatever the setters or DefineDefaultDistribution change is held by the COM object.
 */
namespace Galvator.RdkPia {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    
    /// <summary>
    /// With ComImport, member order here is the order of slots the runtime calls through.
    /// Inserting, removing or reordering members, even swapping a setter with its getter, shifts
    /// every later slot and sends calls to the wrong unmanaged method. The GUID must match an
    /// interface the COM object answers to, or casting the object to _RDKInput throws
    /// InvalidCastException.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("9A5B23CB-6CA7-11D5-92DE-000102610604")]
    [TypeLibTypeAttribute(((short)(4304)))]
    public interface _RDKInput {
        
        /// <summary>
        /// The setter and getter share one DispId, which marks them as the put and get halves of
        /// one property for late-bound callers. [In][Out] ref marshals the double both ways, so
        /// anything the COM side writes into it is visible to the caller after the call.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1745027079)]
        void set_StressMinPercentile([In] [Out] ref double value);
        
        /// <summary>
        /// Each read crosses into the COM object because nothing is cached here; no PreserveSig is
        /// declared, so a failing HRESULT surfaces as a thrown exception rather than a return
        /// value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1745027079)]
        double get_StressMinPercentile();
        
        /// <summary>
        /// Uses a DispId one below the StressMinPercentile pair; the two properties must keep
        /// distinct ids. Nothing on the managed side checks that the minimum stays below the
        /// maximum.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1745027078)]
        void set_StressMaxPercentile([In] [Out] ref double value);
        
        /// <summary>
        /// Getter half of the StressMaxPercentile pair; like the setter, it must stay in this slot
        /// position.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1745027078)]
        double get_StressMaxPercentile();

        /// <summary>
        /// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, so dist can carry
        /// numbers, strings, arrays or COM objects, and being ref it may come back changed. The
        /// result is marshaled as an interface pointer and arrives as an RDKDistribution wrapper,
        /// or as null when the COM side returns a null pointer.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809356)]
        [return: MarshalAsAttribute(UnmanagedType.Interface)]
        RDKDistribution DefineDefaultDistribution([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object dist);
        
        /// <summary>
        /// Takes no arguments and returns nothing; any failure the COM object reports is thrown as
        /// an exception, since the signature is not PreserveSig.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809357)]
        void ClearDefaultDistribution();
        
        /// <summary>
        /// Worked call: RISKBeta(ref a, ref b) omits the optional parameters, so it sends TruncMin
        /// = -1E+300, TruncMax = 1E+300 and Shift = 0. Naming one, as in Shift: 5.0, leaves the
        /// other two at those defaults. Omitting or passing values for ref parameters relies on the
        /// C# allowance for COM interop methods.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809359)]
        double RISKBeta([In] [Out] ref double A1, [In] [Out] ref double A2, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Every required parameter here is a double, so a positional call that swaps Min and Max,
        /// or A1 and A2, still compiles; named arguments guard against that.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809360)]
        double RISKBetaGeneral([In] [Out] ref double A1, [In] [Out] ref double A2, [In] [Out] ref double Min, [In] [Out] ref double Max, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Four required doubles in the order Min, Mode, Mean, Max; no managed-side check enforces
        /// any ordering among their values.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809361)]
        double RISKBetaSubj([In] [Out] ref double Min, [In] [Out] ref double Mode, [In] [Out] ref double Mean, [In] [Out] ref double Max, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// N is a short, so it marshals as a 16-bit integer. A count above 32767 cannot be
        /// expressed: (short)40000 wraps to -25536 in an unchecked context before the call is made.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809362)]
        double RISKBinomial([In] [Out] ref short N, [In] [Out] ref double p, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// v is also a short; a caller holding an int variable must cast it explicitly, because C#
        /// has no implicit int-to-short conversion for non-constant values.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809363)]
        double RISKChiSq([In] [Out] ref short v, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// ref double[] parameters on a COM interface marshal as SAFEARRAYs of doubles by default.
        /// Because they are ref, the COM side may replace either array and the caller then sees the
        /// new one. Nothing here ties the lengths of xArray and pArray together.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809364)]
        double RISKCumul([In] [Out] ref double Min, [In] [Out] ref double Max, [In] [Out] ref double[] xArray, [In] [Out] ref double[] pArray, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Same array pair as RISKCumul without Min and Max, so two required parameters plus the
        /// three optional ones.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809365)]
        double RISKDiscrete([In] [Out] ref double[] xArray, [In] [Out] ref double[] pArray, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// The only required input is one array, marshaled as a SAFEARRAY like the other array
        /// parameters.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809366)]
        double RISKDUniform([In] [Out] ref double[] xArray, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Takes a single required double, H, ahead of the shared optional trio.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809367)]
        double RISKErf([In] [Out] ref double H, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Mixes a short m with a double Beta; the short carries the same 16-bit limit as N in
        /// RISKBinomial.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809368)]
        double RISKErlang([In] [Out] ref short m, [In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// One required double, Beta; all four parameters are ref, so Beta may also be written
        /// back.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809369)]
        double RISKExpon([In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809370)]
        double RISKExtvalue([In] [Out] ref double Alpha, [In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Same two-double shape as RISKExtvalue, RISKLogistic, RISKPearson5 and RISKWeibull, so
        /// each name reaches its own slot even with identical parameters.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809371)]
        double RISKGamma([In] [Out] ref double Alpha, [In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Has exactly RISKCumul's parameter list but its own DispId and slot, so the two cannot be
        /// merged without changing the interface layout.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809372)]
        double RISKGeneral([In] [Out] ref double Min, [In] [Out] ref double Max, [In] [Out] ref double[] xArray, [In] [Out] ref double[] pArray, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809373)]
        double RISKGeomet([In] [Out] ref double p, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Takes Min and Max plus a single pArray, with no separate xArray as in RISKGeneral.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809374)]
        double RISKHistogrm([In] [Out] ref double Min, [In] [Out] ref double Max, [In] [Out] ref double[] pArray, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// All three required parameters are shorts, so each is limited to -32768 through 32767
        /// before marshaling.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809375)]
        double RISKHypergeo([In] [Out] ref short N, [In] [Out] ref short D, [In] [Out] ref short m, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Min and Max are doubles here even though the name suggests integers; no rounding happens
        /// on the managed side.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809376)]
        double RISKIntUniform([In] [Out] ref double Min, [In] [Out] ref double Max, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809377)]
        double RISKInvgauss([In] [Out] ref double Mu, [In] [Out] ref double Lambda, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809378)]
        double RISKLogistic([In] [Out] ref double Alpha, [In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Three required doubles ordered Gamma, Beta, Alpha, which differs from the Alpha-first
        /// order of the two-parameter methods, so positional calls need care.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809379)]
        double RISKLoglogistic([In] [Out] ref double Gamma, [In] [Out] ref double Beta, [In] [Out] ref double Alpha, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809380)]
        double RISKLognorm([In] [Out] ref double Mean, [In] [Out] ref double sd, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Identical parameter list to RISKLognorm and RISKNormal; only the slot and DispId
        /// distinguish them.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809381)]
        double RISKLognorm2([In] [Out] ref double Mean, [In] [Out] ref double sd, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// s is a short with the same 16-bit range limit as the other integer counts.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809382)]
        double RISKNegbin([In] [Out] ref short s, [In] [Out] ref double p, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809383)]
        double RISKNormal([In] [Out] ref double Mean, [In] [Out] ref double sd, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809384)]
        double RISKPareto([In] [Out] ref double Theta, [In] [Out] ref double a, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Parameters b and Q come in the opposite naming style to RISKPareto's Theta and a; both
        /// are plain required doubles.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809385)]
        double RISKPareto2([In] [Out] ref double b, [In] [Out] ref double Q, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809386)]
        double RISKPearson5([In] [Out] ref double Alpha, [In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Three required doubles, Alpha1, Alpha2 and Beta, then the optional trio.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809387)]
        double RISKPearson6([In] [Out] ref double Alpha1, [In] [Out] ref double Alpha2, [In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Same Min, Mode, Max shape as RISKTriang's Min, mid, Max; nothing here checks that Mode
        /// lies between the bounds.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809388)]
        double RISKPert([In] [Out] ref double Min, [In] [Out] ref double Mode, [In] [Out] ref double Max, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809389)]
        double RISKPoisson([In] [Out] ref double Lambda, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809390)]
        double RISKRayleigh([In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// The only RISK method without TruncMin, TruncMax and Shift, so every argument must be
        /// supplied.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809391)]
        double RISKSimTable([In] [Out] ref double[] valArray);
        
        /// <summary>
        /// Like RISKChiSq, takes a single short v before the optional trio.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809392)]
        double RISKStudent([In] [Out] ref short v, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809393)]
        double RISKTriang([In] [Out] ref double Min, [In] [Out] ref double mid, [In] [Out] ref double Max, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Eight parameters, the most of any member: five required doubles followed by the three
        /// optional ones.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809394)]
        double RISKTrigen([In] [Out] ref double Left, [In] [Out] ref double mid, [In] [Out] ref double Right, [In] [Out] ref double larea, [In] [Out] ref double rarea, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Two required doubles; calling RISKUniform(ref lo, ref hi) sends the same -1E+300, 1E+300
        /// and 0 defaults as RISKBeta.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809395)]
        double RISKUniform([In] [Out] ref double Min, [In] [Out] ref double Max, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
        
        /// <summary>
        /// Last slot of the interface; any member added after it must match a slot the COM object
        /// actually exposes after this one, or calls to it will fail.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [DispIdAttribute(1610809396)]
        double RISKWeibull([In] [Out] ref double Alpha, [In] [Out] ref double Beta, [In] [Out] [Optional] [DefaultParameterValue(-1E+300)] ref double TruncMin, [In] [Out] [Optional] [DefaultParameterValue(1E+300)] ref double TruncMax, [In] [Out] [Optional] [DefaultParameterValue(0)] ref double Shift);
    }
}
