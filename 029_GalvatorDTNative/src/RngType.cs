/*
 * Lists eight random number generator kinds, implicitly numbered 0 to 7 in declaration order.
 */
namespace Galvator.DT.Native
{
    public enum RngType
    {
        MersenneTwisterType,
        MRG32k3aType,
        MWCType,
        KISSType,
        LFIB4Type,
        SWBType,
        KISS_SWBType,
        RAN3IType
    }
}
