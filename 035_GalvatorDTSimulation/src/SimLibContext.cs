/*
 * Abstract native context for simulation work, hidden from editor browsing. It forwards
 * results-file loading, saving and size estimation to the native library through its handle, and
 * only derived classes can load.
 */
using System.ComponentModel;
using Galvator.DT.Native;

namespace Galvator.DT.Simulation {
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class SimLibContext : LibContext {
        protected SimLibContext(int hVars) : base(hVars) { }
        protected SimLibContext() { }

        protected void LoadResultsFile(string fileName) {
            RSKLIB_Funcs.LoadReviewFileNetH(this.safeHandle,
                                            fileName);
        }

        public void SaveResultsFile(string fileName) {
            RSKLIB_Funcs.SaveReviewFileNetH(this.safeHandle,
                                            fileName);
        }

        public long EstimateResultsFileSize() {
            return RSKLIB_Funcs.EstimateReviewFileSizeNetH(this.safeHandle);
        }

        /// <summary>
        /// Logging goes through Library, not through this context's handle.
        /// </summary>
        public void WriteLogLine(bool onlyIfDetailed, string line) {
            Library.WriteLogLine(onlyIfDetailed, line);
        }
    }
}
