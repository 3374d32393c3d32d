namespace Galvator.DecisionTools.WelleTo
{
    internal partial class Utilities
    {
        /// <summary>
        /// The Galvator system directory (HKLM "System Directory"), without a trailing backslash; DT Core reads it.
        /// </summary>
        internal static string GetGalvatorSystemDirectory()
        {
            return Galvator.DT.Core.ProductInfo.GalvatorSystemDirectory;
        }
    }
}
