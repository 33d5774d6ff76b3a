// Stand-in for the Intel IPP start-up module (ippStaticInit picks the CPU-specific IPP code).
// The managed clsIPP stand-ins need no dispatch, so there is nothing to set up.
public static class Module1
{
    public static void ippStaticInit()
    {
    }
}
