namespace Galvator.DT.Simulation
{
    /// <summary>
    /// Simulation types (Excel/PCR).
    /// </summary>
    public enum ResultsFileType
    {
        /// <summary>
        /// Excel simulation.
        /// </summary>
        Excel = 0,

        /// <summary>
        /// PCR simulation.
        /// </summary>
        PCR = 1
    }

    /// <summary>
    /// How to save samples.
    /// </summary>
    public enum SaveInputSamplesMode
    {
        /// <summary>
        /// Never save samples.
        /// </summary>
        SaveNoSamples = 0,

        /// <summary>
        /// Save samples if collect samples for input mode set.
        /// </summary>
        SaveCollectSamples = 1,

        /// <summary>
        /// Save all samples.
        /// </summary>
        SaveAllSamples = 2
    }

    /// <summary>
    /// Kind of item a set of samples belongs to.
    /// </summary>
    public enum SampleDataType : short
    {
        /// <summary>
        /// Any kind.
        /// </summary>
        DontCare = -1,

        /// <summary>
        /// Input samples.
        /// </summary>
        Input = 0,

        /// <summary>
        /// Output samples.
        /// </summary>
        Output = 1,

        /// <summary>
        /// Cell ref function target samples.
        /// </summary>
        CellRefFuncTarget = 2,

        /// <summary>
        /// Database result samples.
        /// </summary>
        DatabaseResults = 3
    }

    /// <summary>
    /// Defines the mode of a cell ref function.
    /// </summary>
    enum XtoPorPtoX : short
    {
        /// <summary>
        /// A cell ref function with a 'cell' argument
        /// </summary>
        XToP = 0,

        /// <summary>
        /// A cell reference function with a value p and a target argument. This
        /// is both an input and an output
        /// </summary>
        PToX = 1
    }
}
