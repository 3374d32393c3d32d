/*
 * Three-state flag: -1 means unspecified, apart from explicit no (0) and yes (1).
 */
namespace Galvator.DT.Native
{
    public enum TriBool
    {
        unspecified = -1,

        no = 0,
        yes = 1,
    }
}
