/*
 * Describes one change made during a reimport: its source and action, the old and new index and
 * unique ID, and which columns were updated.
 */
using System;
using System.Collections.Generic;

namespace Galvator.Risk.Schedule
{
    public class ReimportChangeLog
    {
        public ReimportSource Source { get; set; }
        public ReimportAction Action { get; set; }
        public int IndexOld { get; set; }
        public int IndexNew { get; set; }
        public int UniqueIDOld { get; set; }
        public int UniqueIDNew { get; set; }
        public List<ColumnNames> UpdatedColumns { get; set; }
    }
}
