/*
 * Moves files into and out of named data kept inside a workbook by sending an operation code to
 * one native routine. Writing can delete the source file from disk afterwards. Reading can delete
 * the stored data afterwards. DeleteStorage removes the stored data alone.
 */
using System.IO;

namespace Galvator.DT.Simulation {
    public sealed class ExcelInternalDataStorage {
        public void WriteFileIntoStorage(object Workbook, string FullyQualifiedFileName, string DataName, bool DeleteAfterCopying) {
            // Copy data into DataName
            DTOOLS_Funcs.ExcelInternalDataStorageNet(Workbook, FullyQualifiedFileName, DataName,
                                                     (short)ExcelInternalStorageOperation.Write);

            // The source file is deleted only after the native copy returns, so if that call
            // throws, the file stays on disk.
            if (DeleteAfterCopying) {
                // Now delete source file
                File.Delete(FullyQualifiedFileName);
            }
        }

        public void CreateFileFromStorage(object Workbook, string FullyQualifiedFileName, string DataName, bool DeleteAfterReading) {
            // Copy data into FullyQualifiedFileName
            DTOOLS_Funcs.ExcelInternalDataStorageNet(Workbook, FullyQualifiedFileName, DataName,
                                                     (short)ExcelInternalStorageOperation.Read);

            if (DeleteAfterReading) {
                // This removes the stored copy inside the workbook, not the file that was just
                // created.
                DeleteStorage(Workbook, DataName);
            }
        }

        public void DeleteStorage(object Workbook, string DataName) {
            // Deletion involves no file, so the file name argument is null.
            DTOOLS_Funcs.ExcelInternalDataStorageNet(Workbook, null, DataName,
                                                     (short)ExcelInternalStorageOperation.Delete);
        }

        /// <summary>
        /// The members are 0, 1 and 2 in order and are cast to short for the native call, so
        /// reordering them changes the codes that are sent.
        /// </summary>
        private enum ExcelInternalStorageOperation : short {
            Write,
            Read,
            Delete
        }
    }
}
