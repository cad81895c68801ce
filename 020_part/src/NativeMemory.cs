/*
 * P/Invoke bindings to ntdll's memcpy and memset. Memcpy comes in an IntPtr form and a raw
 * byte-pointer form, and all counts are bytes.
 */
using System;
using System.Runtime.InteropServices;

internal sealed class NativeMemory
{
    #region // methods

    [DllImport("ntdll.dll", EntryPoint = "memcpy")]
    public static extern IntPtr Memcpy(IntPtr dest, IntPtr src, int count);

    [DllImport("ntdll.dll", EntryPoint = "memcpy")]
    public static extern unsafe byte* Memcpy(byte* dest, byte* src, int count);

    [DllImport("ntdll.dll", EntryPoint = "memset")]
    public static extern IntPtr Memset(IntPtr dest, int c, int byteCount);

    #endregion
}
