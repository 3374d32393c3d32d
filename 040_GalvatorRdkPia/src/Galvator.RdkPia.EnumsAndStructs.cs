#pragma warning disable CS1591

namespace Galvator.RdkPia {
    
    
    /// <summary>
    /// Lock States
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23AC-6CA7-11D5-92DE-000102610604")]
    public enum RDKLockState {
        
        /// <summary>
        /// Lock States
        /// </summary>
        RDKLockStateOff = 0,
        
        /// <summary>
        /// Lock States
        /// </summary>
        RDKLockStateEV = 1,
        
        /// <summary>
        /// Lock States
        /// </summary>
        RDKLockStateTrueEV = 2,
        
        /// <summary>
        /// Lock States
        /// </summary>
        RDKLockStateValue = 3,
    }

    /// <summary>
    /// The layout must match the engine's native struct. Sequential order and 4-byte packing place
    /// the interface pointer and both doubles as the engine expects, so do not reorder or add
    /// fields.
    /// </summary>
    [System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 4)]
    [System.Runtime.InteropServices.GuidAttribute("9A5B23A9-6CA7-11D5-92DE-000102610604")]
    public struct RDKRegressionData {
        
        /// <summary>
        /// Input associated with this regression data
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public RDKInput Input;

        /// <summary>
        /// Regression equation coefficient
        /// </summary>
        public double EquationCoeff;

        /// <summary>
        /// Regression standard beta coefficient
        /// </summary>
        public double StandardBCoeff;
    }

    /// <summary>
    /// Same layout rule as RDKRegressionData. Field order, the Pack=4 setting and the
    /// interface-typed Input must stay as they are, since the engine writes arrays of these in
    /// place.
    /// </summary>
    [System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 4)]
    [System.Runtime.InteropServices.GuidAttribute("9A5B23AA-6CA7-11D5-92DE-000102610604")]
    public struct RDKScenarioData {
        
        /// <summary>
        /// Input associated with this scenario data
        /// </summary>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public RDKInput Input;

        /// <summary>
        /// Significance value
        /// </summary>
        public double Significance;

        /// <summary>
        /// Median value of input subset
        /// </summary>
        public double SubsetMedian;

        /// <summary>
        /// Input subset percentile
        /// </summary>
        public double SubsetMedianPercentile;
    }

    /// <summary>
    /// Boot mode for the runtime
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23AB-6CA7-11D5-92DE-000102610604")]
    public enum RDKInterfaceBootMode {
        
        /// <summary>
        /// Boot mode for the runtime
        /// </summary>
        RDKBootNormal = 1,
        
        /// <summary>
        /// Boot mode for the runtime
        /// </summary>
        RDKBootMinimized = 2,
        
        /// <summary>
        /// Boot mode for the runtime
        /// </summary>
        RDKBootMaximized = 3,
    }

    /// <summary>
    /// Line Styles
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23C1-6CA7-11D5-92DE-000102610604")]
    public enum RDKLineStyle {
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleAutomatic = -1,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleRegular = 0,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleDash = 1,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleDot = 2,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleDashDot = 3,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleDashDotDot = 4,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleThick1 = 5,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleThick2 = 6,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleThick3 = 7,
        
        /// <summary>
        /// Line Styles
        /// </summary>
        RDKLineStyleThick4 = 8,
    }
    
    /// <summary>
    /// Point Styles
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23C2-6CA7-11D5-92DE-000102610604")]
    public enum RDKPointStyle {
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleAutomatic = -1,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleCross = 0,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleX = 1,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleUpTriangle = 2,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleFilledUpTriangle = 3,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleDownTriangle = 4,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleFilledDownTriangle = 5,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleSquare = 6,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleFilledSquare = 7,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleDiamond = 8,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleFilledDiamond = 9,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleSquareX = 10,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleDiamondX = 11,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStlyeCircle = 12,
        
        /// <summary>
        /// Point Styles
        /// </summary>
        RDKPointStyleFilledCircle = 13,
    }
    
    /// <summary>
    /// Curve types for SAProject results
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23BB-6CA7-11D5-92DE-000102610604")]
    public enum RDKResultCurveType {
        
        /// <summary>
        /// Curve types for SAProject results
        /// </summary>
        RDKResultCurveTypeHistogram = 0,
        
        /// <summary>
        /// Curve types for SAProject results
        /// </summary>
        RDKResultCurveTypeCumulativeAscending = 1,
        
        /// <summary>
        /// Curve types for SAProject results
        /// </summary>
        RDKResultCurveTypeCumulativeDescending = 2,
    }
    
    /// <summary>
    /// Sampling types
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23AE-6CA7-11D5-92DE-000102610604")]
    public enum RDKSamplingType {
        
        /// <summary>
        /// Sampling types
        /// </summary>
        RDKSamplingTypeTrueExpectedValue = 0,
        
        /// <summary>
        /// Sampling types
        /// </summary>
        RDKSamplingTypeExpectedValue = 1,
        
        /// <summary>
        /// Sampling types
        /// </summary>
        RDKSamplingTypeMonteCarlo = 2,
        
        /// <summary>
        /// Sampling types
        /// </summary>
        RDKSamplingTypeLatinHypercube = 3,
    }
    
    /// <summary>
    /// Scale Factor types
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9A5B23C4-6CA7-11D5-92DE-000102610604")]
    public enum RDKScaleFactorType {
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorNone = 0,
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorNumeric = 1,
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorThousands = 2,
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorThousandths = 3,
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorMillions = 4,
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorMillionths = 5,
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorBillions = 6,
        
        /// <summary>
        /// Scale Factor types
        /// </summary>
        RDKScaleFactorBillionths = 7,
    }
}
