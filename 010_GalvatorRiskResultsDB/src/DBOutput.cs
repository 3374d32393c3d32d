/*
 * Wraps a simulation result as an output-typed database variable and returns the sample array held
 * by that result.
 */
namespace Galvator.Risk.ResultsDB
{
    public class DBOutput : DBVariable
    {
        /// <summary>
        /// This is an as-cast, so it is null when the stored item is not a SimulatedOutput.
        /// </summary>
        public Galvator.Risk.Main.SimulatedOutput NativeResults { get { return (m_NativeResults as Galvator.Risk.Main.SimulatedOutput); } }

        public double[] GetSamples()
        {
            return m_NativeResults.GetSamples(false, false, false);
        }

        public DBOutput(Galvator.Risk.Main.SimulatedResult p_NativeItem, Galvator.Risk.ResultsDB.DBModel p_Parent)
            : base(DBDataType.Output, p_Parent, p_NativeItem)
        {
        }
    }

}
