/*
 * Declares a managed view of a COM interface so .NET code can call 38 numeric functions on a COM
 * object, each returning one double. The runtime supplies every method body. A call on an object
 * cast to this interface is forwarded to the COM object, either through its vtable or, for
 * late-bound callers, through IDispatch using the listed DispId. Every parameter is passed by
 * reference in both directions, so the COM side may write new values back into the caller's
 * variables. All but one method end with the same three optional doubles, whose defaults the
 * compiler fills in when a caller leaves them out.
 */
namespace Galvator.RdkPia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

/// <summary>
/// The Guid must match the interface identifier the COM object answers to in QueryInterface; on a
/// mismatch, casting the object to this interface throws InvalidCastException. The flags mark the
/// interface as dual (reachable by vtable and by IDispatch), derived from IDispatch, closed to
/// extension at run time and hidden from type library browsers. With no InterfaceType attribute,
/// the runtime treats it as dual, and declaration order fixes each method's vtable slot. Members
/// must therefore not be reordered, inserted or removed.
/// </summary>
[ComImport, Guid("9A5B23A5-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface _RDKGlobal
{
    /// <summary>
    /// A body-less InternalCall method is implemented by the runtime rather than by managed code.
    /// C# lets callers drop the ref keyword on COM interface calls and omit the trailing optional
    /// arguments. For example, RISKBeta(a, b) sends TruncMin = -1e+300, TruncMax = 1e+300 and Shift
    /// = 0.0, each held in a compiler temporary, so anything the callee writes back to them is
    /// discarded.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030007)]
    double RISKBeta([In, Out] ref double A1, [In, Out] ref double A2, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// Four doubles are required before the optional trio, and all share one type. Swapping Min and
    /// Max in a positional call still compiles but sends different values, so named arguments are
    /// the simpler way to keep them straight.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030008)]
    double RISKBetaGeneral([In, Out] ref double A1, [In, Out] ref double A2, [In, Out] ref double Min, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// Min, Mode, Mean and Max must arrive in exactly this order. Nothing in the types catches a
    /// positional mix-up among the four.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030009)]
    double RISKBetaSubj([In, Out] ref double Min, [In, Out] ref double Mode, [In, Out] ref double Mean, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// N is a short, the 16-bit COM integer, so only -32768 to 32767 fit. An unchecked cast from a
    /// larger int wraps silently; for example, 40000 becomes 40000 - 65536 = -25536, so counts
    /// should be range-checked before conversion.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000a)]
    double RISKBinomial([In, Out] ref short N, [In, Out] ref double p, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// The same 16-bit limit applies here and to every other short parameter: RISKErlang's m,
    /// RISKHypergeo's three counts, RISKNegbin's s and RISKStudent's v.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000b)]
    double RISKChiSq([In, Out] ref short v, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// The arrays are ref double[], so the COM side may store a different array into the caller's
    /// variable. Code holding a second reference to the original array should not assume the two
    /// still match after the call.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000c)]
    double RISKCumul([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// Nothing in this declaration ties the lengths of xArray and pArray together. The managed side
    /// sends whatever two arrays it is given.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000d)]
    double RISKDiscrete([In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000e)]
    double RISKDUniform([In, Out] ref double[] xArray, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003000f)]
    double RISKErf([In, Out] ref double H, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030010)]
    double RISKErlang([In, Out] ref short m, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030011)]
    double RISKExpon([In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030012)]
    double RISKExtvalue([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030013)]
    double RISKGamma([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030014)]
    double RISKGeneral([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] xArray, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030015)]
    double RISKGeomet([In, Out] ref double p, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030016)]
    double RISKHistogrm([In, Out] ref double Min, [In, Out] ref double Max, [In, Out] ref double[] pArray, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// Three shorts come in a row, and any two can be swapped without a compile error because their
    /// types match. All three share the 16-bit range.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030017)]
    double RISKHypergeo([In, Out] ref short N, [In, Out] ref short D, [In, Out] ref short m, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030018)]
    double RISKIntUniform([In, Out] ref double Min, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030019)]
    double RISKInvgauss([In, Out] ref double Mu, [In, Out] ref double Lambda, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001a)]
    double RISKLogistic([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001b)]
    double RISKLoglogistic([In, Out] ref double Gamma, [In, Out] ref double Beta, [In, Out] ref double Alpha, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001c)]
    double RISKLognorm([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// RISKLognorm2 has the same parameter list as RISKLognorm, so the compiler cannot flag a call
    /// made to the wrong one. Only the DispId and vtable slot tell them apart.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001d)]
    double RISKLognorm2([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001e)]
    double RISKNegbin([In, Out] ref short s, [In, Out] ref double p, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001f)]
    double RISKNormal([In, Out] ref double Mean, [In, Out] ref double sd, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030020)]
    double RISKPareto([In, Out] ref double Theta, [In, Out] ref double a, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030021)]
    double RISKPareto2([In, Out] ref double b, [In, Out] ref double Q, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030022)]
    double RISKPearson5([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030023)]
    double RISKPearson6([In, Out] ref double Alpha1, [In, Out] ref double Alpha2, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030024)]
    double RISKPert([In, Out] ref double Min, [In, Out] ref double Mode, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030025)]
    double RISKPoisson([In, Out] ref double Lambda, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030026)]
    double RISKRayleigh([In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// RISKSimTable is the only member without TruncMin, TruncMax and Shift. Its single array is
    /// therefore the whole argument list, and nothing is filled in by default.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030027)]
    double RISKSimTable([In, Out] ref double[] valArray);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030028)]
    double RISKStudent([In, Out] ref short v, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030029)]
    double RISKTriang([In, Out] ref double Min, [In, Out] ref double mid, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// RISKTrigen takes the most arguments: five required doubles plus the optional trio, eight in
    /// all.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002a)]
    double RISKTrigen([In, Out] ref double Left, [In, Out] ref double mid, [In, Out] ref double Right, [In, Out] ref double larea, [In, Out] ref double rarea, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// Worked call: with double lo = 0, hi = 10, RISKUniform(ref lo, ref hi) sends 0, 10, -1e+300,
    /// 1e+300 and 0.0 and returns the double computed on the COM side. Afterward, lo and hi hold
    /// whatever the callee left in them, which need not still be 0 and 10.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002b)]
    double RISKUniform([In, Out] ref double Min, [In, Out] ref double Max, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
    /// <summary>
    /// The DispIds rise by one per declaration, from 0x60030007 on RISKBeta to 0x6003002c here,
    /// giving 38 values. Each must equal the identifier the COM object reports for that name, or
    /// late-bound calls reach a different function or fail.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002c)]
    double RISKWeibull([In, Out] ref double Alpha, [In, Out] ref double Beta, [Optional, In, Out, DefaultParameterValue(-1e+300)] ref double TruncMin, [Optional, In, Out, DefaultParameterValue(1e+300)] ref double TruncMax, [Optional, In, Out, DefaultParameterValue(0.0)] ref double Shift);
}
