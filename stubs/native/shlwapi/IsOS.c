/* Stands in for shlwapi.dll IsOS (ordinal 437, mapped by name in the dllmap): no Windows edition runs here. */
#define OS_WINDOWS 0
#define OS_NT 1

/* Every query names a Windows edition or feature (server, professional, 64-bit Windows, ...); none of them
   is present on this system, so the answer is FALSE for all of them. */
int IsOS(int os)
{
    (void)os;
    return 0;
}
