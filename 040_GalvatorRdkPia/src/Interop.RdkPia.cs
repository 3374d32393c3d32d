/*
 * Declares managed views of a COM type library's types: a struct copied by value across the
 * boundary, a hidden dual interface for the application object, coclass wrappers whose extern
 * methods forward to the COM object, and enums whose values must match the library's. No managed
 * logic runs here. Every call goes through the runtime's COM interop, which copies ref arguments
 * both ways, converts BStr, VARIANT and SAFEARRAY values, and turns failing HRESULTs into
 * exceptions. The Guids and member layouts identify each type to the library, so they must stay in
 * step with it.
 */
namespace Galvator.RdkPia
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;
    
    /// <summary>
    /// Sequential layout with Pack=4 keeps fields in declaration order and aligns none on more than
    /// 4 bytes, so the doubles after Stats may start on a 4-byte boundary. Reordering fields,
    /// changing their types or changing the packing would shift offsets, and the native side would
    /// read the wrong bytes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack=4), Guid("9A5B23A8-6CA7-11D5-92DE-000102610604")]
    public struct RDKConvergenceData
    {
        // Fields
        public RDKStatistics Stats;
        public double MeanChange;
        public double StdDevChange;
        public double AveragePercentileChange;
        public int NumCalls;
        public int NumConsecutiveCallsConverged;
        /// <summary>
        /// Kept as a 16-bit short rather than bool, so the field stays two bytes wide.
        /// </summary>
        public short IsConverged;
    }
    
    /// <summary>
    /// With no InterfaceType attribute, a ComImport interface is treated as dual. Members therefore
    /// take vtable slots after the IDispatch methods, in declaration order, and adding, removing or
    /// reordering one shifts every later slot. FHidden hides the interface from type-library
    /// browsers.
    /// </summary>
    [ComImport, Guid("9A5B23DB-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface RDKApplication___v0
    {
        /// <summary>
        /// TypeLibFunc 0x40 is the hidden flag. Optional with a default of true lets COM-aware
        /// callers omit the argument, but it is still passed by reference, so any change the callee
        /// makes is copied back.
        /// </summary>
        [DispId(0x60020007), TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall)]
        void Init([In, Out, Optional, DefaultParameterValue(true)] ref bool useInterfaceMode);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020008)]
        void Free();
        [DispId(0x6FFF0006)]
        RDKSettings SimSettings { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0006)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6FFF0005)]
        RDKInterface Interface { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0005)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6FFF0004)]
        RDKCorrelations Correlations { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0004)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6FFF0003)]
        RDKOutputs Outputs { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0003)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6FFF0002)]
        RDKInputs Inputs { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002000A), MethodImpl(MethodImplOptions.InternalCall)]
        void Simulate();
        [DispId(0x6002000B), MethodImpl(MethodImplOptions.InternalCall)]
        bool DisplayAuthorizationDialog();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000C)]
        void ClearModel();
        [DispId(0x6002000D), MethodImpl(MethodImplOptions.InternalCall)]
        void ClearFilters();
        /// <summary>
        /// This property is split into SpecialName put and get methods sharing one DispId, because
        /// the put takes its value by ref, which a C# setter cannot express. The put is declared
        /// first, so it holds the earlier vtable slot.
        /// </summary>
        [DispId(0x6FFF0001), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_FiltersEnabled([In, Out] ref bool p0);
        [DispId(0x6FFF0001), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        bool get_FiltersEnabled();
        [DispId(0x6002000E), MethodImpl(MethodImplOptions.InternalCall)]
        void SaveFile([In, Out, MarshalAs(UnmanagedType.BStr)] ref string FileName, [In, Out, Optional, DefaultParameterValue(false)] ref bool modelDefOnly);
        [DispId(0x6002000F), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object LoadFile([In, Out, MarshalAs(UnmanagedType.BStr)] ref string FileName);
        /// <summary>
        /// The value crosses as a pointer to a double. The bool result uses the COM interface
        /// default, VARIANT_BOOL.
        /// </summary>
        [DispId(0x60020012), MethodImpl(MethodImplOptions.InternalCall)]
        bool ValueIsError([In, Out] ref double v);
        [DispId(0x60020013), MethodImpl(MethodImplOptions.InternalCall)]
        bool ValueIsFiltered([In, Out] ref double v);
        [DispId(0x6FFF0000)]
        RDKGraphDefaults GraphDefaults { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Each RO-prefixed member carries the same hidden flag as Init.
        /// </summary>
        [TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020017)]
        int ROVersionMajorGet();
        [DispId(0x60020018), TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall)]
        int ROVersionMinorGet();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020019), TypeLibFunc((short)0x40)]
        int ROVersionRevisionGet();
        [DispId(0x6002001A), TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall)]
        void ROModeLet([In, Out] ref bool p_Val);
        [TypeLibFunc((short)0x40), DispId(0x6002001B), MethodImpl(MethodImplOptions.InternalCall)]
        void ROPartnerSet([In, Out, MarshalAs(UnmanagedType.IDispatch)] ref object p_Val);
        [DispId(0x6002001C), TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall)]
        void ROFreePartnerReference();
        [TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001D)]
        int RORskLibVarsIDGet();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001E), TypeLibFunc((short)0x40)]
        void ROStopOnConvergenceIsOnSet([In, Out] ref bool p_Val);
        [DispId(0x6002001F), TypeLibFunc((short)0x40), MethodImpl(MethodImplOptions.InternalCall)]
        void ROThereAreIterConstraintsLet([In, Out] ref bool p_Val);
        [DispId(0x6FFF0015)]
        int NumItersActual { [DispId(0x6FFF0015), MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Unlike Init, useInterfaceMode has no default here, so it must always be supplied.
        /// </summary>
        [DispId(0x60020020), MethodImpl(MethodImplOptions.InternalCall)]
        void Initialize([In, Out] ref bool useInterfaceMode);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020025), TypeLibFunc((short)0x40)]
        bool ROIsInitialized();
        [DispId(0x60020026), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short)0x40)]
        bool ROUsingInterface();
        /// <summary>
        /// Another put/get pair split into SpecialName methods, with put first; the value is a
        /// 16-bit short passed by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6FFF0014)]
        void set_ArrayBaseOption([In, Out] ref short p0);
        [DispId(0x6FFF0014), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        short get_ArrayBaseOption();
    }
    
    /// <summary>
    /// ClassInterface None generates no class interface of its own. Because the class is ComImport
    /// with a Guid, new asks the runtime to create the COM object, and each extern virtual method
    /// is forwarded to that object's interfaces.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), ComImport, Guid("9A5B23D2-6CA7-11D5-92DE-000102610604")]
    public class RDKCorrelationClass : _RDKCorrelation, RDKCorrelation
    {
        // Methods
        [DispId(0x6FFF0001), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern double get_Matrix([In, Out] ref short rowIndex, [In, Out] ref short colIndex);
        /// <summary>
        /// Matrix is indexed by row and column shorts. The put adds the value as its last argument,
        /// after the indices, as COM property puts require.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0001)]
        public virtual extern void set_Matrix([In, Out] ref short rowIndex, [In, Out] ref short colIndex, [In, Out] ref double p2);
        /// <summary>
        /// Inputs is indexed by a short and carries interface pointers in both directions.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0000)]
        public virtual extern void set_Inputs([In, Out] ref short Index, [In, Out, MarshalAs(UnmanagedType.Interface)] ref RDKInput p1);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0000), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKInput get_Inputs([In, Out] ref short Index);
        /// <summary>
        /// CorrectIfNotValid defaults to false when omitted.
        /// </summary>
        [DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool CheckConsistency([In, Out, Optional, DefaultParameterValue(false)] ref bool CorrectIfNotValid);
    }
    
    /// <summary>
    /// Members take the implicit values 0, 1 and 2 in declaration order, so reordering them changes
    /// the numbers sent to COM.
    /// </summary>
    [Guid("9A5B23AF-6CA7-11D5-92DE-000102610604")]
    public enum RDKCorrectionMode
    {
        RDKCorrectAlways,
        RDKCorrectAskUser,
        RDKCorrectRaiseError
    }
    
    /// <summary>
    /// GetEnumerator uses DispId -4, the standard new-enum id. A custom marshaler wraps the
    /// returned IEnumVARIANT as an IEnumerator, so foreach over this class reads items straight
    /// from the COM enumerator.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), ComImport, Guid("9A5B23D4-6CA7-11D5-92DE-000102610604")]
    public class RDKCorrelationsClass : _RDKCorrelations, RDKCorrelations, IEnumerable
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4), TypeLibFunc((short)0x40)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Clear();
        /// <summary>
        /// Name is a BStr, Size and numInstances are shorts, and numInstances defaults to 1. The
        /// new correlation comes back as an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKCorrelation Add([In, Out, MarshalAs(UnmanagedType.BStr)] ref string Name, [In, Out] ref short Size, [In, Out, Optional, DefaultParameterValue((short)1)] ref short numInstances);
        /// <summary>
        /// Input1 and Input2 cross as VARIANTs, so any value the marshaler can place in a VARIANT
        /// is accepted here. The coefficient is a double passed by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKCorrelation AddDependency([In, Out, MarshalAs(UnmanagedType.Struct)] ref object Input1, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object Input2, [In, Out] ref double CorrelationCoeff);
    }
    
    [Guid("9A5B23B9-6CA7-11D5-92DE-000102610604")]
    public enum RDKCurveStyle
    {
        /// <summary>
        /// Values are explicit and do not follow declaration order. Automatic is -1, so any integer
        /// read back from COM may be negative.
        /// </summary>
        RDKCurveStyleAutomatic = -1,
        RDKCurveStyleBars = 2,
        RDKCurveStyleLine = 1,
        RDKCurveStylePoints = 0,
        RDKCurveStyleSolid = 3
    }
    
    /// <summary>
    /// Of the three classes here, only this one carries FCanCreate, which marks it creatable in the
    /// type library.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("9A5B23C8-6CA7-11D5-92DE-000102610604"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class RDKDistributionClass : _RDKDistribution, RDKDistribution
    {
        // Methods
        [DispId(0x6FFF0009), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern double get_Arg([In, Out] ref short ArgIndex);
        /// <summary>
        /// Arg is indexed by ArgIndex, and the put passes the new value last, after the index.
        /// </summary>
        [DispId(0x6FFF0009), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_Arg([In, Out] ref short ArgIndex, [In, Out] ref double p1);
        [DispId(0x6FFF0008), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern RDKDistributionType get_DistType();
        /// <summary>
        /// The distribution type is passed by ref, like the other put values.
        /// </summary>
        [DispId(0x6FFF0008), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_DistType([In, Out] ref RDKDistributionType p0);
        [SpecialName, DispId(0x6FFF0006), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double get_ShiftFactor();
        [DispId(0x6FFF0006), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_ShiftFactor([In, Out] ref double p0);
        [DispId(0x6FFF0005), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double get_TruncMin();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0005), SpecialName]
        public virtual extern void set_TruncMin([In, Out] ref double p0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF0004), SpecialName]
        public virtual extern double get_TruncMax();
        [SpecialName, DispId(0x6FFF0004), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_TruncMax([In, Out] ref double p0);
        /// <summary>
        /// The VARIANT result is returned as object, so its managed type depends on what the COM
        /// side stores.
        /// </summary>
        [DispId(0x60020013), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object UsesTable([In, Out] ref short xOrP);
        /// <summary>
        /// valArray is a double array passed by ref, marshaled by default as a SAFEARRAY in COM
        /// interfaces. The callee can therefore replace the array the caller passed, as
        /// GetValueTable may do.
        /// </summary>
        [DispId(0x60020014), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetValueTable([In, Out] ref short xOrP, [In, Out] ref double[] valArray);
        [DispId(0x60020015), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern short GetValueTable([In, Out] ref short xOrP, [In, Out] ref double[] valArray);
        /// <summary>
        /// PToX, XToP and XToY have only getters, making them read-only properties indexed by a
        /// double.
        /// </summary>
        [DispId(0x6FFF0003), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern double get_PToX([In, Out] ref double p);
        [DispId(0x6FFF0002), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double get_XToP([In, Out] ref double X);
        [SpecialName, DispId(0x6FFF0001), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double get_XToY([In, Out] ref double X);
        [DispId(0x6FFF0000), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_RiskFunction();
        /// <summary>
        /// RiskFunction crosses as a BStr in both directions, with the put's value by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6FFF0000)]
        public virtual extern void set_RiskFunction([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        /// <summary>
        /// distToCopy crosses as an IDispatch pointer, and the result comes back as a VARIANT.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020016)]
        public virtual extern object Copy([In, Out, MarshalAs(UnmanagedType.IDispatch)] ref object distToCopy);
        [DispId(0x60020017), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Default([In, Out] ref RDKDistributionType DistType);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020018)]
        public virtual extern double Sample();
        /// <summary>
        /// params lets callers list any number of overlays, which the runtime packs into one array
        /// before marshaling it with CurveType.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020019)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Graph([In, Out] ref RDKDistributionCurveType CurveType, [In, Out] params object[] overlays);
        /// <summary>
        /// GraphDefaults is a put/get pair carrying interface pointers, with the put in the earlier
        /// slot.
        /// </summary>
        [DispId(0x6FFF001B), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_GraphDefaults([In, Out, MarshalAs(UnmanagedType.Interface)] ref RDKGraphDefaults p0);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(0x6FFF001B)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKGraphDefaults get_GraphDefaults();
        [DispId(0x6FFF001A), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_ArrayBaseOption([In, Out] ref short p0);
        [SpecialName, DispId(0x6FFF001A), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern short get_ArrayBaseOption();
    }
    
    /// <summary>
    /// Explicit values must match the type library; Density is 0 although it is declared last.
    /// </summary>
    [Guid("9A5B23BA-6CA7-11D5-92DE-000102610604")]
    public enum RDKDistributionCurveType
    {
        RDKDistCurveTypeCumulativeAscending = 1,
        RDKDistCurveTypeCumulativeDescending = 2,
        RDKDistCurveTypeDensity = 0
    }

    /// <summary>
    /// Values rise from Off at 0 to lines with shading at 2; only the explicit numbers matter to
    /// COM, not the declaration order.
    /// </summary>
    [Guid("9A5B23BC-6CA7-11D5-92DE-000102610604")]
    public enum RDKDelimiterDisplayMode
    {
        RDKDelimitersLinesAndShading = 2,
        RDKDelimitersLinesOnly = 1,
        RDKDelimitersOff = 0
    }
}
