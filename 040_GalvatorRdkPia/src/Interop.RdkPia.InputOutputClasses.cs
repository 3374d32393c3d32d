#pragma warning disable CS1591

#pragma warning disable CS0108
namespace Galvator.RdkPia
{
    using System.Runtime.InteropServices;
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// RDKInputsClass
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    [Guid("9A5B23B6-6CA7-11D5-92DE-000102610604")]
    public class RDKInputsClass : _RDKInputs, RDKInputs, IEnumerable
    {
        
        // Methods : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKInput Add([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref System.String InputName, [In(), Out(), Optional(), MarshalAs(UnmanagedType.Struct)] ref object DefaultDistribution);

        /// <summary>
        /// Clear is dispatched with DispId 1610809349; late-bound callers reach it by that id, so
        /// the id has to stay in step with the COM type information.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        public virtual extern void Clear();

        /// <summary>
        /// DispId -4 is the standard COM id for the new-enumerator member. The custom marshaler
        /// turns the IEnumVARIANT returned by the COM object into a .NET IEnumerator, which is what
        /// lets foreach walk the inputs. FRestricted keeps the member out of type-library browsing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f" +
            "11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
    }
    
    
    /// <summary>
    /// RDKInstanceClass has no collection behaviour of its own and only exposes an indexed Inputs
    /// property, reached through set_Inputs and get_Inputs with a short index.
    /// </summary>
    [ComImport()]
    [Guid("9A5B23CE-6CA7-11D5-92DE-000102610604")]
    [ClassInterface(ClassInterfaceType.None)]
    public class RDKInstanceClass : _RDKInstance, RDKInstance
    {
        
        // Properties : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027072)]
        public virtual extern void set_Inputs([In(), Out()] ref short Index, [In(), Out(), MarshalAs(UnmanagedType.Interface)] ref RDKInput value);

        /// <summary>
        /// The getter and the setter share DispId 1745027072 because COM models them as the get and
        /// put halves of one property. The index travels by ref with In and Out, so the COM side
        /// may write to the caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027072)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKInput get_Inputs([In(), Out()] ref short Index);
    }
    
    
    /// <summary>
    /// RDKInstancesClass
    /// </summary>
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("9A5B23D0-6CA7-11D5-92DE-000102610604")]
    public class RDKInstancesClass : _RDKInstances, RDKInstances, IEnumerable
    {
        
        // Methods : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809348)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKInstance Add();

        /// <summary>
        /// This is the same enumeration bridge as in RDKInputsClass: DispId -4 plus
        /// EnumeratorToEnumVariantMarshaler makes foreach over the instances work.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f" +
            "11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();

        /// <summary>
        /// Clear reuses DispId 1610809349 from RDKInputsClass.Clear; dispatch ids are scoped to
        /// each interface, so the repeat does not collide.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        public virtual extern void Clear();
    }
    
    
    /// <summary>
    /// RDKInterfaceClass
    /// </summary>
    [ComImport()]
    [Guid("9A5B23B4-6CA7-11D5-92DE-000102610604")]
    [ClassInterface(ClassInterfaceType.None)]
    public class RDKInterfaceClass : _RDKInterface, RDKInterface
    {
        
        // Properties : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027076)]
        public virtual extern bool get_MonitorConvergence();

        /// <summary>
        /// As with every setter here, the new value goes in by ref, so the caller has to hold it in
        /// a variable. The get and set halves are tied together by the shared DispId 1745027076.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027076)]
        public virtual extern void set_MonitorConvergence([In(), Out()] ref bool value);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027075)]
        public virtual extern bool get_DisplayRealTimeResults();

        /// <summary>
        /// By default, COM interop converts bool parameters and returns in these accessors to and
        /// from the COM VARIANT_BOOL form.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027075)]
        public virtual extern void set_DisplayRealTimeResults([In(), Out()] ref bool value);

        /// <summary>
        /// RealTimeUpdateFreq is the only int-valued property of this class; all the others are
        /// bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027074)]
        public virtual extern int get_RealTimeUpdateFreq();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027074)]
        public virtual extern void set_RealTimeUpdateFreq([In(), Out()] ref int value);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027073)]
        public virtual extern bool get_MinimizeAtSimulationStart();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027073)]
        public virtual extern void set_MinimizeAtSimulationStart([In(), Out()] ref bool value);

        /// <summary>
        /// PopupAtSimulationEnd holds DispId 1745027072, the same id that RDKInstanceClass gives
        /// Inputs and RDKResultClass gives FilterType. This is allowed because each interface
        /// numbers its own members.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027072)]
        public virtual extern bool get_PopupAtSimulationEnd();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027072)]
        public virtual extern void set_PopupAtSimulationEnd([In(), Out()] ref bool value);

        // Methods : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        public virtual extern void Start([In(), Out(), Optional(), DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref System.String resultAppPath, [In(), Out(), Optional(), DefaultParameterValue(RDKInterfaceBootMode.RDKBootNormal)] ref RDKInterfaceBootMode bootMode);

        /// <summary>
        /// When displaySavePrompt is omitted, its default value of true is sent, so a caller that
        /// wants no prompt must pass false explicitly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809351)]
        public virtual extern void ShutDown([In(), Out(), Optional(), DefaultParameterValue(true)] ref System.Boolean displaySavePrompt);
    }
    
    
    /// <summary>
    /// RDKResultClass
    /// </summary>
    [Guid("9A5B23CA-6CA7-11D5-92DE-000102610604")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class RDKResultClass : _RDKResult, RDKResult
    {
        
        // Properties : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027074)]
        public virtual extern void set_FilterMin([In(), Out()] ref double value);

        /// <summary>
        /// get_FilterMin reads the same DispId 1745027074 property that set_FilterMin writes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027074)]
        public virtual extern double get_FilterMin();

        /// <summary>
        /// FilterMax is set and read separately from FilterMin, each as a double that travels by
        /// ref into the setter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027073)]
        public virtual extern void set_FilterMax([In(), Out()] ref double value);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027073)]
        public virtual extern double get_FilterMax();

        /// <summary>
        /// FilterType takes an RDKFilterType enum value, which interop passes to COM as its
        /// underlying integer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027072)]
        public virtual extern void set_FilterType([In(), Out()] ref RDKFilterType value);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027072)]
        public virtual extern RDKFilterType get_FilterType();

        // Methods : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809353)]
        public virtual extern double[] GetData([In(), Out(), Optional(), DefaultParameterValue(true)] ref System.Boolean removeFilteredAndErrorValues);

        /// <summary>
        /// XToP takes a double by ref and returns a double; because the argument is In and Out, the
        /// COM side can overwrite the caller's X.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809354)]
        public virtual extern double XToP([In(), Out()] ref double X);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809355)]
        public virtual extern double PToX([In(), Out()] ref double p);

        /// <summary>
        /// whichInput is marshaled as a VARIANT, so the caller may pass any object that interop can
        /// wrap in one.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809356)]
        public virtual extern double Correlation([In(), Out(), MarshalAs(UnmanagedType.Struct)] ref object whichInput);

        /// <summary>
        /// Both arrays travel by ref as SAFEARRAYs, so the COM side can hand back arrays of its own
        /// size. Min and Max are optional VARIANTs that may be left out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809357)]
        public virtual extern void GetHistogramBars([In(), Out()] ref short NumBins, [In(), Out()] ref double[] barBoundaries, [In(), Out()] ref double[] barHeights, [In(), Out(), Optional(), MarshalAs(UnmanagedType.Struct)] ref object Min, [In(), Out(), Optional(), MarshalAs(UnmanagedType.Struct)] ref object Max);

        /// <summary>
        /// This has the same shape as GetHistogramBars, plus DescendingCumulative, which is sent as
        /// false when omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809358)]
        public virtual extern void GetCumulativePoints([In(), Out()] ref short NumPoints, [In(), Out()] ref double[] xValues, [In(), Out()] ref double[] pValues, [In(), Out(), Optional(), MarshalAs(UnmanagedType.Struct)] ref object Min, [In(), Out(), Optional(), MarshalAs(UnmanagedType.Struct)] ref object Max, [In(), Out(), Optional(), DefaultParameterValue(false)] ref System.Boolean DescendingCumulative);

        /// <summary>
        /// Each RDKRegressionData element is laid out sequentially with 4-byte packing and holds an
        /// interface pointer followed by two doubles, so interop can copy the array to and from the
        /// COM side element by element. inputList is an optional VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        public virtual extern double Regression([In(), Out()] ref RDKRegressionData[] regData, [In(), Out(), Optional(), MarshalAs(UnmanagedType.Struct)] ref object inputList);

        /// <summary>
        /// When omitted, the percentile bounds fall back to 0 and 1, and the ScenarioData array
        /// comes back through the same ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809360)]
        public virtual extern void Scenario([In(), Out()] ref RDKScenarioData[] ScenarioData, [In(), Out(), Optional(), DefaultParameterValue(0d)] ref double targetMinPercentile, [In(), Out(), Optional(), DefaultParameterValue(1d)] ref double targetMaxPercentile);

        /// <summary>
        /// The graph comes back as a bare IDispatch typed as object here, so callers must use late
        /// binding or cast it to a known interface to work with it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809362)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Graph([In(), Out()] ref RDKResultCurveType CurveType, [In(), Out()] ref object[] overlay);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809363)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GraphSummary();

        /// <summary>
        /// GraphTornado takes its RDKTornadoGraphType by ref and, like Graph and GraphSummary,
        /// returns an untyped IDispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809364)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GraphTornado([In(), Out()] ref RDKTornadoGraphType GraphType);
    }
    
    
    /// <summary>
    /// RDKOutputClass
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("9A5B23D6-6CA7-11D5-92DE-000102610604")]
    [ComImport()]
    public class RDKOutputClass : _RDKOutput, RDKOutput
    {
        
        // Properties : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0)]
        public virtual extern void set_Value([In(), Out()] ref double value);

        /// <summary>
        /// DispId 0 is the COM default-member id, so Value is what late-bound clients read or write
        /// when they use an output object without naming a member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0)]
        public virtual extern double get_Value();
    }
    
    
    /// <summary>
    /// The output collection adds single names through Add and named groups through AddRange. Its
    /// DispIds for Add and Clear run one higher than those in RDKInputsClass.
    /// </summary>
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("9A5B23D8-6CA7-11D5-92DE-000102610604")]
    public class RDKOutputsClass : _RDKOutputs, RDKOutputs, IEnumerable
    {
        
        // Methods : 
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RDKOutput Add([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref System.String OutputName);

        /// <summary>
        /// AddRange takes a range name and an array of output names, both by ref, and returns what
        /// the COM side builds as a VARIANT, typed as object here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object AddRange([In(), Out(), MarshalAs(UnmanagedType.BStr)] ref System.String RangeName, [In(), Out()] ref System.String[] OutputNames);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809351)]
        public virtual extern void Clear();

        /// <summary>
        /// This is the same DispId -4 enumeration bridge, making foreach over the outputs work.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f" +
            "11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
    }
}
#pragma warning restore CS0108

#pragma warning restore CS1591
