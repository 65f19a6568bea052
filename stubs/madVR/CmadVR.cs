// Stand-in for the native renderer host CmadVR of 007_PrivaRo and its Direct3D 9 types (madVR and
// Direct3D 9 can't be had here). It holds the three callbacks and, from creation to Shutdown,
// presents a frame every 40 ms, the first after 100 ms: the first frame hands on its device (SetDevice), each frame calls
// ClearBackground and RenderOsd with its name, the frame time and the window and video rectangles.
using System;
using System.Runtime.InteropServices;
using System.Threading;

public struct IDirect3DDevice9 { }

internal struct tagRECT
{
    public int left, top, right, bottom;
}

internal unsafe struct CmadVR
{
    public const string Name = "madVR";
    public const long FrameTime = 400000; // 25 frames a second, in 100 ns units
    public static readonly tagRECT FullOutputRect = new tagRECT { right = 1280, bottom = 720 };
    public static readonly tagRECT ActiveVideoRect = new tagRECT { left = 160, right = 1120, bottom = 720 };
    private static readonly IntPtr s_name = Marshal.StringToHGlobalAnsi(Name);
    private static readonly IntPtr s_device = Marshal.AllocHGlobal(16);

    private IntPtr m_setDevice, m_clearBackground, m_renderOsd;
    private IntPtr m_timer; // GCHandle of the presenting timer, zero after Shutdown
    private long m_frame;

    public static CmadVR* New(IntPtr setDevice, IntPtr clearBackground, IntPtr renderOsd)
    {
        CmadVR* madVR = (CmadVR*)Marshal.AllocHGlobal(sizeof(CmadVR));
        *madVR = new CmadVR { m_setDevice = setDevice, m_clearBackground = clearBackground, m_renderOsd = renderOsd };
        madVR->m_timer = GCHandle.ToIntPtr(GCHandle.Alloc(new Timer(Present, (IntPtr)madVR, 100, 40)));
        return madVR;
    }

    private static void Present(object state)
    {
        CmadVR* madVR = (CmadVR*)(IntPtr)state;
        tagRECT full = FullOutputRect, active = ActiveVideoRect;
        if (madVR->m_frame == 0)
            ((delegate* unmanaged[Cdecl]<IDirect3DDevice9*, void>)madVR->m_setDevice)((IDirect3DDevice9*)s_device);
        long frameStart = madVR->m_frame++ * FrameTime;
        ((delegate* unmanaged[Cdecl]<sbyte*, long, tagRECT*, tagRECT*, void>)madVR->m_clearBackground)((sbyte*)s_name, frameStart, &full, &active);
        ((delegate* unmanaged[Cdecl]<sbyte*, long, tagRECT*, tagRECT*, void>)madVR->m_renderOsd)((sbyte*)s_name, frameStart, &full, &active);
    }

    /// <summary>Stops presenting; returns once no frame is being presented.</summary>
    public void Shutdown()
    {
        if (m_timer == IntPtr.Zero) return;
        GCHandle timer = GCHandle.FromIntPtr(m_timer);
        using (var stopped = new ManualResetEvent(false))
        {
            ((Timer)timer.Target).Dispose(stopped);
            stopped.WaitOne();
        }
        timer.Free();
        m_timer = IntPtr.Zero;
    }
}

/// <summary>The native CmadVR members that madVR.cs calls.</summary>
internal static unsafe class CydaLor
{
    /// <summary>Deleting destructor: stops the renderer, then frees its block when bit 0 of flags is set.</summary>
    public static void* CmadVR_Delete(CmadVR* madVR, uint flags)
    {
        madVR->Shutdown();
        if ((flags & 1) != 0) Marshal.FreeHGlobal((IntPtr)madVR);
        return madVR;
    }

    public static void CmadVR_Shutdown(CmadVR* madVR) => madVR->Shutdown();
}
