using System;

namespace Galvator.DT.Native
{
    /// <summary>
    /// The native engine's process-wide start and end, which every add-in start calls first and
    /// every shutdown calls last.
    /// </summary>
    public static class Library
    {
        public static void Initialize()
        {
            RSKLIB_Funcs.RsklibInitLibrary2Net();
        }

        public static void Free()
        {
            RSKLIB_Funcs.RsklibFreeLibrary2Net();
        }

        public static void WriteLogLine(bool onlyIfDetailed, string line)
        {
            RSKLIB_Funcs.WriteLogLineNet(onlyIfDetailed, line);
        }

        public static int GetOptQuestUsageCount()
        {
            return RSKLIB_Funcs.RSK8_GetOptQuestUsageCountNet();
        }
    }
}
