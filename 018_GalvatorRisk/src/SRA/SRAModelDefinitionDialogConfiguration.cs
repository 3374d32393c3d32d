/*
 * Holds the model definition dialog's display mode, fixed at construction because the property has
 * no setter.
 */
namespace Galvator.Risk.SRA
{
    public class SRAModelDefinitionDialogConfiguration
    {
        public SRAModelDefinitionDialogConfiguration(SRAModelDefinitionDialogDisplayMode p_DisplayMode)
        {
            DisplayMode = p_DisplayMode;
        }

        public SRAModelDefinitionDialogDisplayMode DisplayMode { get; }
    }
}
