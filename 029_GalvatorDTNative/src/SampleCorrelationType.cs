/*
 * Picks Pearson or Spearman correlation, stored as a 16-bit short.
 */
namespace Galvator.DT.Native
{
    public enum SampleCorrelationType : short
    {
        Pearson = 0,
        Spearman = 1,
    }
}
