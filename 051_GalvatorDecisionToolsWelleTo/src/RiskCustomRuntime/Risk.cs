using System;
using Galvator.DT.Graphing;

namespace Galvator.DecisionTools.RiskCustomRuntime
{
    /// <summary>
    /// Start and end of the custom runtime: the graph library, which starts the distribution engine (FitLib), is
    /// started by each LibraryInitialize and released by the matching LibraryDispose (it counts the calls).
    /// </summary>
    public static class Risk
    {
        private static int s_StartCount;

        public static void LibraryInitialize()
        {
            lock (typeof(Risk))
            {
                try
                {
                    GraphLibrary.InitializeLibrary();
                }
                catch (System.IO.FileNotFoundException exc)
                {
                    throw new RiskExceptionFailureToLoadComponent("The distribution engine is missing: " + exc.Message);
                }
                s_StartCount++;
            }
        }

        public static void LibraryDispose()
        {
            lock (typeof(Risk))
            {
                if (s_StartCount == 0) return;
                s_StartCount--;
                GraphLibrary.FreeLibrary();
            }
        }
    }
}
