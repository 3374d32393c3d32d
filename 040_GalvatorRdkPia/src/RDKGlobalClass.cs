/*
 * Exposes a COM coclass to .NET, so managed code can call the server's numeric functions through
 * ordinary method calls. Every method is an extern with no managed body, and the runtime forwards
 * each call to the COM object. Each method returns a double. Every parameter is passed by
 * reference and marshalled both in and out. All but one method end with the same three optional
 * doubles, TruncMin, TruncMax and Shift. The methods share no managed state and need no particular
 * call order.
 */
namespace Galvator.RdkPia
{
  using System;
  using System.Runtime.CompilerServices;
  using System.Runtime.InteropServices;

  /// <summary>
  /// ComImport with this Guid makes `new RDKGlobalClass()` create the COM object registered under
  /// that CLSID instead of a managed object. ClassInterfaceType.None means no class interface is
  /// generated, so the members are reached through the _RDKGlobal and RDKGlobal interfaces it
  /// implements. The TypeLib flags mark the coclass as an application object, as creatable, and as
  /// having a predeclared instance.
  /// </summary>
  [ClassInterface(ClassInterfaceType.None), Guid("9A5B23A6-6CA7-11D5-92DE-000102610604"), ComImport, TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId)]
  public class RDKGlobalClass : _RDKGlobal, RDKGlobal
  {
    /// <summary>
    /// InternalCall with extern hands the call to the runtime's COM interop layer, which invokes
    /// the server through its interface. The DispId matters only to late-bound IDispatch callers.
    /// For example, calling RISKBeta(ref a, ref b) and omitting the rest sends TruncMin = -1E+300,
    /// TruncMax = 1E+300 and Shift = 0.0, taken from DefaultParameterValue. Because the parameters
    /// are [In, Out] by ref, the server may write new values back into a and b.
    /// </summary>
    [DispId(0x60030007)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBeta([In, Out] ref double A1, [In, Out] ref double A2, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// The four required doubles are matched by position only. A call that swaps Min and Max still
    /// compiles, and nothing on the managed side checks their order.
    /// </summary>
    [DispId(0x60030008)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBetaGeneral([In, Out] ref double A1, [In, Out] ref double A2, [In, Out] ref double Min, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Min, Mode, Mean and Max are all doubles, so a call that passes them in the wrong order still
    /// compiles.
    /// </summary>
    [DispId(0x60030009)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBetaSubj([In, Out] ref double Min, [In, Out] ref double Mode, [In, Out] ref double Mean, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// N is a 16-bit short, so it holds only -32768 to 32767. Converting an int needs an explicit
    /// cast, and in an unchecked context (short)40000 wraps to -25536 before the call is made.
    /// </summary>
    [DispId(0x6003000a)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKBinomial([In, Out] ref short N, [In, Out] ref double p, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// v is a short, so the same 16-bit range limit and cast rule apply as for N in RISKBinomial.
    /// </summary>
    [DispId(0x6003000b)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKChiSq([In, Out] ref short v, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// The arrays are passed by ref, so the server can hand back a different array, and the
    /// caller's variable may point to a new array after the call. Min and Max come before the
    /// arrays, and the three optional doubles come after them.
    /// </summary>
    [DispId(0x6003000c)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKCumul([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Nothing in this wrapper checks that xArray and pArray have the same length. Any such check
    /// can only happen inside the COM server.
    /// </summary>
    [DispId(0x6003000d)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKDiscrete([In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Only xArray is required here; TruncMin, TruncMax and Shift again default to -1E+300, 1E+300
    /// and 0.0.
    /// </summary>
    [DispId(0x6003000e)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKDUniform([In, Out] ref double[] xArray, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x6003000f)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKErf([In, Out] ref double H, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// m is a short while Beta is a double, so the integer argument has the 16-bit limit and the
    /// other does not.
    /// </summary>
    [DispId(0x60030010)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKErlang([In, Out] ref short m, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030011)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKExpon([In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030012)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKExtvalue([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030013)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKGamma([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// The signature matches RISKCumul exactly. The two differ only in dispatch identity,
    /// 0x60030014 here against 0x6003000c, so a call routed to the wrong DispId would still marshal
    /// without error.
    /// </summary>
    [DispId(0x60030014)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKGeneral([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030015)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKGeomet([In, Out] ref double p, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Takes a single pArray between Min and Max. Its length is not checked here.
    /// </summary>
    [DispId(0x60030016)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKHistogrm([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// All three required arguments are shorts, so N, D and m each have the 16-bit limit.
    /// </summary>
    [DispId(0x60030017)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKHypergeo([In, Out] ref short N, [In, Out] ref short D, [In, Out] ref short m, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030018)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKIntUniform([In, Out] ref double Min, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030019)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKInvgauss([In, Out] ref double Mu, [In, Out] ref double Lambda, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Listing the attributes in a different order has no effect; the DispId and InternalCall mean
    /// the same as on the other methods.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001a)]
    public virtual extern double RISKLogistic([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Takes Gamma, Beta and Alpha in that order, which differs from the Alpha-first order of
    /// RISKGamma and RISKWeibull. Callers mapping argument lists between these methods must follow
    /// each signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001b)]
    public virtual extern double RISKLoglogistic([In, Out] ref double Gamma, [In, Out] ref double Beta, [In, Out] ref double Alpha, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// RISKLognorm and RISKLognorm2 have the same parameter list. Only the DispId, 0x6003001c here
    /// and 0x6003001d on the next method, tells them apart.
    /// </summary>
    [DispId(0x6003001c)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKLognorm([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x6003001d)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKLognorm2([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// s is a short and p is a double, so the same cast and range rule applies to s as to the other
    /// integer arguments.
    /// </summary>
    [DispId(0x6003001e)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKNegbin([In, Out] ref short s, [In, Out] ref double p, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Takes the same Mean and sd pair as the two RISKLognorm methods, and returns its double from
    /// the COM server.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001f)]
    public virtual extern double RISKNormal([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030020)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPareto([In, Out] ref double Theta, [In, Out] ref double a, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// b and Q are both doubles, so their order is enforced by position alone.
    /// </summary>
    [DispId(0x60030021)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPareto2([In, Out] ref double b, [In, Out] ref double Q, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030022)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPearson5([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Alpha1, Alpha2 and Beta are three positional doubles that come before the shared optional
    /// tail.
    /// </summary>
    [DispId(0x60030023)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPearson6([In, Out] ref double Alpha1, [In, Out] ref double Alpha2, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Min, Mode and Max are all doubles, so a call that passes them in the wrong order still
    /// compiles.
    /// </summary>
    [DispId(0x60030024)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPert([In, Out] ref double Min, [In, Out] ref double Mode, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030025)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKPoisson([In, Out] ref double Lambda, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030026)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKRayleigh([In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// The only method with no TruncMin, TruncMax or Shift tail. valArray is its one argument, and
    /// it is passed by ref like the other arrays.
    /// </summary>
    [DispId(0x60030027)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKSimTable([In, Out] ref double[] valArray);
    /// <summary>
    /// v is a short, like the argument of RISKChiSq, so the same 16-bit limit applies.
    /// </summary>
    [DispId(0x60030028)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKStudent([In, Out] ref short v, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    [DispId(0x60030029)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKTriang([In, Out] ref double Min, [In, Out] ref double mid, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// The longest call here, with five required doubles and three optional ones, eight arguments
    /// in all. larea and rarea come after Left, mid and Right.
    /// </summary>
    [DispId(0x6003002a)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKTrigen([In, Out] ref double Left, [In, Out] ref double mid, [In, Out] ref double Right, [In, Out] ref double larea, [In, Out] ref double rarea, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Min and Max are doubles. The argument list has the same shape as RISKIntUniform but uses
    /// DispId 0x6003002b.
    /// </summary>
    [DispId(0x6003002b)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKUniform([In, Out] ref double Min, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
    /// <summary>
    /// Its DispId, 0x6003002c, is the last in the run. Taken in declaration order, the ids rise by
    /// one from 0x60030007, covering 38 methods.
    /// </summary>
    [DispId(0x6003002c)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    public virtual extern double RISKWeibull([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue((double) -1E+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue((double) 1E+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue((double) 0.0)] ref double Shift);
  }
}
