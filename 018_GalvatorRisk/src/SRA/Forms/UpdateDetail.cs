/*
 * Immutable record of one change: the reimport source, a task's old and new unique IDs, and the
 * column that changed, all set once by the constructor.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Reporting.Export.XML;
using Galvator.Risk.Schedule;

namespace Galvator.Risk.SRA.Forms
{
    internal struct UpdateDetail
    {
        /// <summary>
        /// The old and new IDs are stored separately, so the two values may differ.
        /// </summary>
        internal readonly int TaskUniqueIDOld;
        internal readonly int TaskUniqueIDNew;
        internal readonly ColumnNames UpdatedColumn;
        internal readonly ReimportSource Source;

        /// <summary>
        /// The source comes first here, although it is declared as the last field.
        /// </summary>
        internal UpdateDetail(ReimportSource p_Source, int p_TaskUniqueIDOld, int p_TaskUniqueIDNew, ColumnNames p_UpdatedColumn)
        {
            TaskUniqueIDOld = p_TaskUniqueIDOld;
            TaskUniqueIDNew = p_TaskUniqueIDNew;
            UpdatedColumn = p_UpdatedColumn;
            Source = p_Source;
        }
    }
}
