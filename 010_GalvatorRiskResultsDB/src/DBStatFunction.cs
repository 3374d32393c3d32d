/*
 * Wraps a simulated statistic function as a database variable, giving its computed value and
 * reading the target index and type through the underlying item's Excel cell-reference interface.
 */
using System;

using Microsoft.Office.Interop.Excel;
using Excel = Microsoft.Office.Interop.Excel;

using Galvator.DT.Simulation.Excel;

namespace Galvator.Risk.ResultsDB
{
    public class DBStatFunction : DBVariable
    {
        /// <summary>
        /// This is a direct cast, so it throws when the stored item is not a SimulatedStatFunction.
        /// </summary>
        private Galvator.Risk.Main.SimulatedStatFunction NativeResults { get { return ((Galvator.Risk.Main.SimulatedStatFunction)m_NativeResults); } }

        public int GetTargetIndex()
        {
            // The cast throws when the native item lacks IExcelCellRefFunc.
            return ((IExcelCellRefFunc)NativeResults.NativeItem).TargetIndex;
        }

        public int GetTargetType()
        {
            // The target type is returned as its integer enum value.
            return (int)((IExcelCellRefFunc)NativeResults.NativeItem).TargetType;
        }

        public Double GetValue()
        {
            return NativeResults.Value;
        }

        public DBStatFunction(Galvator.Risk.Main.SimulatedStatFunction p_NativeItem, Galvator.Risk.ResultsDB.DBModel p_Parent)
            : base(DBDataType.StatFunction, p_Parent, p_NativeItem)
        {
        }

    }
}
