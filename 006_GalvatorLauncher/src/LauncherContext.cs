/*
 * Hands product, debug log and version, wrapped as ProductVersion with 0, to the WinForms base
 * context.
 */
using Galvator.DT.Core;
using Galvator.DT.CoreUI;


namespace Galvator.Launcher
{

    public class LauncherContext : WinFormsProductContext
    {
        public LauncherContext(Product p_Product, string p_Version, DebugLog p_DebugLog) 
            : base(p_Product, new ProductVersion(p_Version, 0), p_DebugLog, null)
        {
        }
    }
}
