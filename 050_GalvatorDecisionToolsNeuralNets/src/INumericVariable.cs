using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("3CA66722-D4A8-4DC5-B4A1-B83AFE6496C7")]
    public interface INumericVariable
    {
        // can only be changed internally not by the user
        string Name
        {
            get;
        }
        int DataIndexStart
        {
            get;
            set;
        }
        int DataIndexStop
        {
            get;
            set;
        }
        // notice Data[] does not have "ref'ing" get and set
        // this is for call using DISPPARAMS structure only
        void COM_DataGet(ref double[] data);
        /// <summary>
        /// Arrays go by ref only for the DISPPARAMS calling path.
        /// </summary>
        void COM_DataSet(ref double[] data);
        /// <summary>
        /// When true, the mean and deviation set below are used even though standardization is off.
        /// </summary>
        bool OverrideFalseStandardizationSetting{ get; set;}
        double StandardizationMean { get; set; }
        double StandardizationStdDeviation { get; set; }
        /// <summary>
        /// Statistics taken from the training data.
        /// </summary>
        NumericVariableStatistics TrainingStatistics { get; }
        double LinearRegressionCoefficient { get; } 
    }

}
