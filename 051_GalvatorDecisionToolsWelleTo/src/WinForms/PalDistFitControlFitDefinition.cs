/*
 * Wraps a RiskFitDefinition so that fitting depends on a link to a PalDistFitControl: both
 * constructors pass their data straight to the base, and PerformFit runs the base fit only once
 * that link is set.
 */
using Galvator;
using Galvator.DecisionTools;
using Galvator.DecisionTools.RiskCustomRuntime;

namespace Galvator.DecisionTools.WelleTo.WinForms
{
    public  class PalDistFitControlFitDefinition : RiskFitDefinition
    {
        /// <summary>
        /// Neither constructor assigns this, so it starts null.
        /// </summary>
        internal PalDistFitControl m_Parent;

        public PalDistFitControlFitDefinition(string p_Name, RiskFitDataType p_DataType, double[] p_Data, bool p_ValuesAreDates)
            : base(p_Name, p_DataType, p_Data, p_ValuesAreDates)
        {
        }

        public PalDistFitControlFitDefinition(string p_Name, RiskFitDataType p_DataType, double[,] p_PairedData, bool p_ValuesAreDates)
            : base(p_Name, p_DataType, p_PairedData, p_ValuesAreDates)
        {
        }

        public void PerformFit()
        {
            // With no parent, the call returns silently and no fit is made.
            if (m_Parent == null)
                return;

            base.PerformFit();
        }

        public override void BootstrapResampleHandler(RiskBootstrapResampleHandlerArgs args)
        {
        }

    }
}
