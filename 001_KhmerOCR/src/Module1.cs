using System;
using System.Runtime.InteropServices;

/// <summary>
/// Frees the unmanaged memory that Box allocates with Marshal.AllocHGlobal.
/// </summary>
public static class Module1
{
    public static unsafe void delete(void* pointer)
    {
        Marshal.FreeHGlobal((IntPtr)pointer);
    }
}
