/*
 * Holds one simulation's results model: the workbook, the context and the name passed to the
 * constructor, plus input, output and stat-function lists that start empty and are filled through
 * the returned list references.
 */
using System.Collections.Generic;
using Excel = Microsoft.Office.Interop.Excel;
using System.Data.SQLite;

namespace Galvator.Risk.ResultsDB
{
    public partial class DBModel
    {
        private Galvator.Risk.Main.RiskContext m_Context;
        private Excel.Workbook m_Workbook;
        private string m_SimulationName;
        private List<DBInput> m_Inputs;
        private List<DBOutput> m_Outputs;
        private List<DBStatFunction> m_StatFunctions;

        public List<DBInput> Inputs
        {
            get { return m_Inputs; }
        }

        public List<DBOutput> Outputs
        {
            get { return m_Outputs; }
        }

        public List<DBStatFunction> StatFunctions
        {
            get { return m_StatFunctions; }
            // Replaces the whole list, so references taken earlier from this property keep
            // pointing at the old list.
            set { m_StatFunctions = value; }
        }

        /// <summary>
        /// Ignores p_SimIndex and returns the one name given at construction for every index.
        /// </summary>
        public string SimulationName(int p_SimIndex)
        {
            return m_SimulationName;
        }

        public Excel.Workbook Workbook
        {
            get { return m_Workbook; }
        }

        public DBModel(Galvator.Risk.Main.RiskContext p_Context, Excel.Workbook p_Workbook, string p_SimulationName)
        {
            // All three lists are created here, so the getters never return null unless
            // StatFunctions is later set to null.
            m_Inputs = new List<DBInput>();
            m_Outputs = new List<DBOutput>();
            m_StatFunctions = new List<DBStatFunction>();
            m_Context = p_Context;
            m_Workbook = p_Workbook;
            m_SimulationName = p_SimulationName;
        }
    }
}
