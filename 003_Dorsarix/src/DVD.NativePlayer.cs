using System;
using System.Runtime.InteropServices;

namespace Dorsarix.DVD;

public partial class DVD
{
    /// <summary>The number of video and subpicture decoders the native player can use.</summary>
    public unsafe int GetVideoSPDecoderCount => Module1.GetVideoSPDecoderCount(m_dvd);

    public unsafe string GetVideoSPDecoderName(int index) => Module1.GetVideoSPDecoderName(m_dvd, index);

    /// <summary>
    /// Hands the native player one function pointer per event it raises. The GCHandles keep the
    /// delegates alive until Dispose, since the native side holds only the pointers.
    /// </summary>
    private unsafe void WireEvents()
    {
        m_pDvdInserted = GCHandle.Alloc(new DvdInsertedDelegate(DvdInserted));
        m_pDvdEjected = GCHandle.Alloc(new DvdEjectedDelegate(DvdEjected));
        m_pDvdTime = GCHandle.Alloc(new DvdTimeDelegate(DvdTime));
        m_pOverDvdButton = GCHandle.Alloc(new OverDvdButtonDelegate(OverDvdButton));
        m_pDvdError = GCHandle.Alloc(new DvdErrorDelegate(DvdError));
        m_pTextureAllocated = GCHandle.Alloc(new TextureAllocatedDelegate(TextureAllocated));
        m_pDisplayChanged = GCHandle.Alloc(new DisplayChangedDelegate(DisplayChanged));
        GCHandle[] handles = { m_pDvdInserted, m_pDvdEjected, m_pDvdTime, m_pOverDvdButton, m_pDvdError, m_pTextureAllocated, m_pDisplayChanged };
        Module1.SetEventCallbacks(m_dvd, Array.ConvertAll(handles, handle => Marshal.GetFunctionPointerForDelegate((Delegate)handle.Target)));
    }

    private void DisposeManaged()
    {
        if (m_isDisposed)
        {
            return;
        }
        // The native player goes first, so no callback arrives once the delegates are released.
        DisposeUnmanaged();
        foreach (GCHandle handle in new[] { m_pDvdInserted, m_pDvdEjected, m_pDvdTime, m_pOverDvdButton, m_pDvdError, m_pTextureAllocated, m_pDisplayChanged })
        {
            if (handle.IsAllocated)
            {
                handle.Free();
            }
        }
        m_isDisposed = true;
    }

    private unsafe void DisposeUnmanaged()
    {
        if (m_dvd != null)
        {
            Module1.__delDtor(m_dvd, 1u);
            m_dvd = null;
        }
    }
}
