/*
 * Event data that carries one file name, kept in a public field exactly as passed.
 */
using System;

namespace Galvator.Risk.SRA
{
    internal class ImportEventArgs : EventArgs
    {
        public string g_FileName;

        public ImportEventArgs(string p_FileName)
        {
            g_FileName = p_FileName;
            return;
        }
    }
}
