/*
 * Copies bytes up to the first zero byte into a managed string.
 */
using System;

internal class Utilities
{
    public static unsafe string ConvertStringFromC(sbyte* pSource)
    {
        return new String(pSource);
    }
}
