using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galvator.RdkPia
{
    /// <summary>
    /// The interface provides methods for working with the RDKCorrelations collection.
    /// </summary>
    [ComImport]
    [Guid("9A5B23D3-6CA7-11D5-92DE-000102610604")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FNonExtensible)]
    public interface _RDKCorrelations : IEnumerable
    {
        /// <summary>
        /// Returns an enumerator for iterating the Correlations collection.
        /// </summary>
        /// <returns>The enumerator over the collection.</returns>
        [DispId(-4)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();

        /// <summary>
        /// Removes all correlation definitions (RDKCorrelation objects).
        /// </summary>
        [DispId(1610809348)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Clear();

        /// <summary>
        /// Doda korelacijsko določitev (RDKCorrelation objekti) kolekciji Korelacije.
        /// </summary>
        /// <param name="Name">A user-defined name used to identify the correlation.</param>
        /// <param name="Size">Number of correlation coefficients to be supplied.</param>
        /// <param name="numInstances">The number of instances of the specified correlation. This parameter is optional, and the default value is 1.</param>
        /// <returns>A reference to the new RDKCorrelation object.</returns>
        [DispId(1610809350)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        RDKCorrelation Add([In][Out][MarshalAs(UnmanagedType.BStr)] ref string Name, [In][Out] ref short Size, [In][Out][Optional][DefaultParameterValue((short)1)] ref short numInstances);

        /// <summary>
        /// Doda določitev korelacije (RDKCorrelation object) kolekciji Korelacije za izbrano dvojico porazdelitev.
        /// </summary>
        /// <param name="Input1">Prva porazdelitev.</param>
        /// <param name="Input2">Druga porazdelitev.</param>
        /// <param name="CorrelationCoeff">Koeficient korelacije.</param>
        /// <returns>Nova določitev korelacije (RDKCorrelation object).</returns>
        [DispId(1610809351)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        RDKCorrelation AddDependency([In][Out][MarshalAs(UnmanagedType.Struct)] ref object Input1, [In][Out][MarshalAs(UnmanagedType.Struct)] ref object Input2, [In][Out] ref double CorrelationCoeff);
    }
}
