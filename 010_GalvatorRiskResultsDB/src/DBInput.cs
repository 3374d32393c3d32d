/*
 * Wraps a simulation result as an input-typed database variable and returns the sample array held
 * by that result.
 */
namespace Galvator.Risk.ResultsDB
{
    public class DBInput : DBVariable
    {
        /// <summary>
        /// This is an as-cast, so it is null when the stored item is not a SimulatedInput.
        /// </summary>
        public Galvator.Risk.Main.SimulatedInput NativeResults { get { return (m_NativeResults as Galvator.Risk.Main.SimulatedInput); } }

        public double[] GetSamples()
        {
            return NativeResults.GetSamples(false, false, false);
        }

        public DBInput(Galvator.Risk.Main.SimulatedResult p_NativeItem, Galvator.Risk.ResultsDB.DBModel p_Parent)
            : base(DBDataType.Input, p_Parent, p_NativeItem)
        {
        }
    }
}
