using System;
using System.Collections.Generic;
using System.IO;

using Galvator.DT.Core;

namespace Galvator.Risk.ResultsDB.Exporter
{
    /// <summary>
    /// This is a base class that will be used to export the process results to different target destinations.
    /// This does take into account any arguments such as Input and Output indexes.
    /// </summary>
    internal abstract class DBExporter
    {
        // fields
        internal readonly Main.RiskContext              m_Context;
        internal readonly Main.ResultsDBModel.ExportResultsSettings       m_ExportSettings;
        internal          IEnumerable<DBModel>   m_Models;
        private readonly ProgressUpdateHandler           m_Reporter;

        // properties
        /// <summary>
        /// Reference to a function that gets called to update progress.
        /// </summary>
        public ProgressUpdateHandler ProgressReporter => m_Reporter;

        /// <summary>
        /// Provides the file path for export.
        /// </summary>
        public string FilePath => m_ExportSettings?.FileLocation;
        
        /// <summary>
        /// Returns settings pertaining to what content is to be exported.
        /// </summary>
        public Main.ResultsDBModel.ExportResultsSettings ExportSettings => m_ExportSettings;

        /// <summary>
        /// Method to export the Result database using the data.
        /// </summary>
        /// <param name="p_SimIndexes">Simulation indexes to be exported.</param>
        public virtual void ExportData(Dictionary<int, string> p_SimIndexes)
        {
            // Base checks run in this order: path, then removal of any old file, then index
            // validation. An empty index set therefore still deletes an existing file before it
            // throws.
            if (string.IsNullOrWhiteSpace(FilePath))
            {
                throw new InvalidOperationException("The file path cannot be null or empty.");
            }
            if (File.Exists(FilePath))
            {
                try
                {
                    // An existing file is removed so the export always writes a fresh database
                    // rather than adding to an old one.
                    File.Delete(FilePath);
                }
                catch (Exception ex)
                {
                    // The I/O failure is kept as the inner exception, while the message names the
                    // path.
                    throw new InvalidOperationException($"Failed to delete the existing file at {FilePath}.", ex);
                }
            }
            if (p_SimIndexes == null || p_SimIndexes.Count == 0)
            {
                throw new ArgumentException("The simulation indexes collection cannot be null or empty.",
                    nameof(p_SimIndexes));
            }
        }

        // constructors
        protected DBExporter(Main.RiskContext p_Context, Main.ResultsDBModel.ExportResultsSettings p_ExportSettings,
            IEnumerable<DBModel> p_Models, ProgressUpdateHandler p_Reporter)
        {
            // The settings may be null. FilePath then returns null, and ExportData rejects it.
            m_ExportSettings = p_ExportSettings;
            m_Models = p_Models;
            m_Reporter = p_Reporter;
            m_Context = p_Context;
        }
    }
}
