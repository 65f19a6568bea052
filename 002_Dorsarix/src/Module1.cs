using System;
using System.Runtime.InteropServices;

/// <summary>
/// The runtime support calls DriveInfo.cs makes.
/// </summary>
internal static unsafe class Module1
{
    public static void _onexit_m(Func<int> function)
    {
        AppDomain.CurrentDomain.ProcessExit += (sender, e) => function();
    }

    /// <summary>Deleting destructor: releases the native drive list, then frees its block when bit 0 of flags is set.</summary>
    public static void* __delDtor(CDriveInfo* driveInfo, uint flags)
    {
        driveInfo->Release();
        if ((flags & 1) != 0) Marshal.FreeHGlobal((IntPtr)driveInfo);
        return driveInfo;
    }
}
