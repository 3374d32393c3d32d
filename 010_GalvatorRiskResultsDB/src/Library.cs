using System;
using System.Collections.Generic;
using System.Linq;

using Galvator.DT.Core;
using Galvator.Risk.Main;
using static Galvator.Risk.Main.ResultsDBModel;
using Galvator.Risk.ResultsDB.Exporter;


namespace Galvator.Risk.ResultsDB
{
    /// <summary>
    /// Provides utility functions for the Results Database utility.
    /// </summary>
    public static class Library
    {
        /// <summary>
        /// Represents the maximum number of inputs.
        /// </summary>
        public const int INT_MAX_INPUTS = 5000;

        /// <summary>
        /// Represents the maximum number of outputs.
        /// </summary>
        public const int INT_MAX_OUTPUTS = 5000;

        /// <summary>
        /// Exports the Results Database based on the specified parameters.
        /// </summary>
        /// <param name="p_ExportResultsSettings">The export settings specifying the data to be exported.</param>
        /// <param name="p_Context">The risk context containing additional information for the export.</param>
        /// <param name="p_Reporter">A reference to a function that gets called to update the progress.</param>
        /// <param name="p_SimIndexes">The simulation indices for the data to be exported.</param>
        /// <param name="p_DestinationType">The destination type for the export (default is SQLite).</param>
        public static void ExportToDB(
            ExportResultsSettings p_ExportResultsSettings, RiskContext p_Context, ProgressUpdateHandler p_Reporter, int[] p_SimIndexes, DestinationType p_DestinationType = DestinationType.SQLite)
        {
            // Model building runs first and reports its own progress, so it happens even when both
            // selections are null and the next check throws.
            var lv_MainModels = Utilities.FillUpDBData(p_ExportResultsSettings, p_Context, p_Reporter);

            // Only the first INT_MAX_INPUTS inputs are considered, matching the cap used while
            // building the models. Distinct collapses selections that share a simulation index and
            // name.
            var lv_ExportInputs = p_ExportResultsSettings.SelectedInputs?
                .Take(INT_MAX_INPUTS).Select(m => new { Index = m.SimulationIndex, m.SimulationName }).Distinct().ToArray();

            var lv_ExportOutputs = p_ExportResultsSettings.SelectedOutputs?
                .Take(INT_MAX_OUTPUTS).Select(m => new { Index = m.SimulationIndex, m.SimulationName }).Distinct().ToArray();

            // An empty selection passes this check, because only null counts as missing.
            // Statistics alone are not enough to get past it.
            if (lv_ExportInputs == null && lv_ExportOutputs == null)
            {
                throw new ArgumentException("No input, output or statistic indexes were provided for export.");
            }

            Dictionary<int, string> lv_ExportSimIndexes = new Dictionary<int, string>();
            if (lv_ExportInputs != null)
            {
                // ToDictionary throws ArgumentException if two inputs share an index but have
                // different simulation names.
                lv_ExportSimIndexes = lv_ExportInputs.ToDictionary(x => x.Index, x => x.SimulationName);
            }
            if (lv_ExportOutputs != null)
            {
                // Union compares whole key/value pairs. If an output has the same index as an
                // input but a different name, the final ToDictionary throws on the duplicate key.
                lv_ExportSimIndexes = lv_ExportSimIndexes
                    .Union(lv_ExportOutputs.ToDictionary(x => x.Index, x => x.SimulationName))
                    .ToDictionary(x => x.Key, x => x.Value);
            }

            if (p_DestinationType == DestinationType.SQLite)
            {
                var lv_Exporter = new SqliteExporter(p_Context, p_ExportResultsSettings, lv_MainModels, p_Reporter);
                // This check is always true, since the dictionary is never null here; an empty one
                // is rejected inside ExportData.
                if (lv_ExportSimIndexes != null)
                {
                    lv_Exporter.ExportData(lv_ExportSimIndexes);
                }
            }
            else
            {
                // SQLite is the only destination; any other value fails after the models have
                // already been built.
                throw new NotImplementedException($"The destination type {p_DestinationType} is not supported.");
            }
        }
    }
}
