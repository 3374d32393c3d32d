/*
 * Declares a managed proxy for a COM class, so that .NET code can create the object and call into
 * it. No member has a managed body: each is extern with InternalCall, and the runtime forwards
 * every call to the COM server by its DispId. The class exposes two read-write percentile
 * properties, a pair of calls that set and clear a default distribution passed as a VARIANT, and a
 * long run of RISK-prefixed functions. Each RISK function takes its parameters by reference and
 * returns a double. All of them except RISKSimTable end with the same optional TruncMin, TruncMax
 * and Shift, and because every parameter is ref with In and Out, the server may write back into
 * the caller's variables.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
  /// <summary>
  /// With ComImport and Guid, calling new RDKInputClass() makes the runtime create the COM object
  /// registered under this CLSID instead of running managed code. ClassInterfaceType.None means no
  /// class interface is generated, so the members are reached through the implemented _RDKInput and
  /// RDKInput interfaces. No member is PreserveSig, so a failing HRESULT from the server is raised
  /// as an exception rather than returned.
  /// </summary>
  [ComImport]
  [Guid("9A5B23CC-6CA7-11D5-92DE-000102610604")]
  [ClassInterface(ClassInterfaceType.None)]
  public class RDKInputClass : _RDKInput, RDKInput
  {
    /// <summary>
    /// Has no managed backing field, so the value lives in the COM object and every read or write
    /// crosses into the server.
    /// </summary>
    [DispId(1745027079)]
    public virtual extern double StressMinPercentile
    {
      // The getter and setter carry the property's own DispId, which is how a dispatch property
      // pairs its get and put under one identifier.
      [DispId(1745027079)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      get;
      [DispId(1745027079)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      set;
    }

    /// <summary>
    /// Nothing on the managed side compares this with StressMinPercentile, so setting one here
    /// never adjusts or rejects the other.
    /// </summary>
    [DispId(1745027078)]
    public virtual extern double StressMaxPercentile
    {
      [DispId(1745027078)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      get;
      [DispId(1745027078)]
      [MethodImpl(MethodImplOptions.InternalCall)]
      set;
    }

    /// <summary>
    /// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, so it can hold a
    /// number, string, array or object reference. Because it is ref with In and Out, the caller's
    /// variable holds whatever the server left in it after the call. The interface pointer the
    /// server returns is wrapped and handed back as RDKDistribution.
    /// </summary>
    [DispId(1610809356)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Interface)]
    public virtual extern RDKDistribution DefineDefaultDistribution([MarshalAs(UnmanagedType.Struct), In, Out] ref object dist);

    /// <summary>
    /// Takes no arguments and returns nothing. Any effect it has on the distribution set through
    /// DefineDefaultDistribution happens entirely inside the server.
    /// </summary>
    [DispId(1610809357)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern void ClearDefaultDistribution();

    /// <summary>
    /// Shows the pattern most RISK methods follow: required distribution arguments first, then the
    /// optional trio. An omitted trailing argument takes its DefaultParameterValue, so RISKBeta(ref
    /// a1, ref a2) is sent with TruncMin -1E+300, TruncMax 1E+300 and Shift 0.0.
    /// </summary>
    [DispId(1610809359)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBeta([In, Out] ref double A1, [In, Out] ref double A2, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// Min and Max come before the optional trio and are positional. Since all of them are doubles,
    /// swapping Min and Max at a call site still compiles and is sent exactly as written.
    /// </summary>
    [DispId(1610809360)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBetaGeneral([In, Out] ref double A1, [In, Out] ref double A2, [In, Out] ref double Min, [In, Out] ref double Max, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// Takes four required doubles in the order Min, Mode, Mean, Max; the compiler cannot catch a
    /// misordering among them.
    /// </summary>
    [DispId(1610809361)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBetaSubj([In, Out] ref double Min, [In, Out] ref double Mode, [In, Out] ref double Mean, [In, Out] ref double Max, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// N is a 16-bit short, so counts above 32767 cannot be passed. An int must be cast, and in an
    /// unchecked context 40000 wraps to -25536 before it reaches the server.
    /// </summary>
    [DispId(1610809362)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBinomial([In, Out] ref short N, [In, Out] ref double p, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// v is a short as well, with the same 32767 ceiling and wrap-on-cast behaviour as
    /// RISKBinomial's N.
    /// </summary>
    [DispId(1610809363)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKChiSq([In, Out] ref short v, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// The arrays go by ref, so the server may hand back a different array and the caller's xArray
    /// or pArray reference can change after the call. Nothing on the managed side checks that the
    /// two arrays have equal length.
    /// </summary>
    [DispId(1610809364)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKCumul([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// Uses the same xArray and pArray pairing as RISKCumul without Min and Max. Any length or sum
    /// check on the pair is left to the server.
    /// </summary>
    [DispId(1610809365)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKDiscrete([In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// Takes a single value array ahead of the optional trio. As with the other array methods, the
    /// ref means the caller's array reference may be replaced.
    /// </summary>
    [DispId(1610809366)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKDUniform([In, Out] ref double[] xArray, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809367)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKErf([In, Out] ref double H, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// m is a short while Beta is a double, so m shares the 32767 limit of the other short
    /// parameters.
    /// </summary>
    [DispId(1610809368)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKErlang([In, Out] ref short m, [In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809369)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKExpon([In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809370)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKExtvalue([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809371)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKGamma([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809372)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKGeneral([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809373)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKGeomet([In, Out] ref double p, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// Only probabilities are passed here, bounded by Min and Max, with no x-value array as in
    /// RISKCumul or RISKGeneral.
    /// </summary>
    [DispId(1610809374)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKHistogrm([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] pArray, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// All three required parameters are shorts. An int value over 32767 for any of N, D or m must
    /// be narrowed by the caller and can wrap.
    /// </summary>
    [DispId(1610809375)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKHypergeo([In, Out] ref short N, [In, Out] ref short D, [In, Out] ref short m, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809376)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKIntUniform([In, Out] ref double Min, [In, Out] ref double Max, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809377)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKInvgauss([In, Out] ref double Mu, [In, Out] ref double Lambda, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809378)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKLogistic([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809379)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKLoglogistic([In, Out] ref double Gamma, [In, Out] ref double Beta, [In, Out] ref double Alpha, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// RISKLognorm and RISKLognorm2 have identical parameter lists and differ only in DispId, so
    /// the compiler cannot flag a call to the wrong one.
    /// </summary>
    [DispId(1610809380)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKLognorm([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809381)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKLognorm2([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// s is a short with the same range limit as the other count parameters, while p stays a
    /// double.
    /// </summary>
    [DispId(1610809382)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKNegbin([In, Out] ref short s, [In, Out] ref double p, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809383)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKNormal([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809384)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPareto([In, Out] ref double Theta, [In, Out] ref double a, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809385)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPareto2([In, Out] ref double b, [In, Out] ref double Q, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809386)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPearson5([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809387)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPearson6([In, Out] ref double Alpha1, [In, Out] ref double Alpha2, [In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809388)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPert([In, Out] ref double Min, [In, Out] ref double Mode, [In, Out] ref double Max, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809389)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPoisson([In, Out] ref double Lambda, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809390)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKRayleigh([In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// The only RISK method without TruncMin, TruncMax and Shift; it takes just one array by ref
    /// and returns a double.
    /// </summary>
    [DispId(1610809391)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKSimTable([In, Out] ref double[] valArray);

    /// <summary>
    /// v is a short, matching RISKChiSq's parameter type and its range limit.
    /// </summary>
    [DispId(1610809392)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKStudent([In, Out] ref short v, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809393)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKTriang([In, Out] ref double Min, [In, Out] ref double mid, [In, Out] ref double Max, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// Requires five doubles before the optional trio, the most required arguments of any member
    /// here. All five share one type, so their order is the caller's responsibility.
    /// </summary>
    [DispId(1610809394)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKTrigen([In, Out] ref double Left, [In, Out] ref double mid, [In, Out] ref double Right, [In, Out] ref double larea, [In, Out] ref double rarea, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    [DispId(1610809395)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKUniform([In, Out] ref double Min, [In, Out] ref double Max, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);

    /// <summary>
    /// Its signature matches RISKGamma, RISKLogistic and RISKExtvalue exactly, two doubles then the
    /// trio, so choosing the wrong method compiles silently and only the DispId sent differs.
    /// </summary>
    [DispId(1610809396)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKWeibull([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, DefaultParameterValue(-1E+300), In, Out] ref double TruncMin, [Optional, DefaultParameterValue(1E+300), In, Out] ref double TruncMax, [Optional, DefaultParameterValue(0.0), In, Out] ref double Shift);
  }
}
