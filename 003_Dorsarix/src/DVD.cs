/*
 * Wraps a native DVD player object, held by raw pointer, and exposes its commands and
 * notifications to managed code. The constructor allocates and constructs the native object
 * through Module1. Most public methods then forward m_dvd to a matching Module1 function, while
 * GetState, GetTitle, GetChapter and the hWnd setter read or write the native memory directly at
 * fixed byte offsets. Native-facing callback methods such as DvdTime and DvdError convert native
 * pointers, timecodes and error values into managed types, then raise the matching public events,
 * whose subscribers live in private delegate fields. A static constructor initializes COM once for
 * the type and registers OnExit to uninitialize it when the process exits.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;

namespace Dorsarix.DVD;

public partial class DVD : IDisposable
{
    /// <summary>
    /// Public callback shapes use IntPtr or managed types for subscribers; each private twin
    /// carries the native pointer or struct type. All are marked Cdecl, so a delegate marshalled to
    /// a function pointer uses the cdecl calling convention.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public unsafe delegate void DisplayChangedEvent(IntPtr pDevice, IntPtr pMonitor);

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    private unsafe delegate void DisplayChangedDelegate(IDirect3DDevice9* pDevice, HMONITOR__* pMonitor);

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void DvdEjectedEvent();

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    private delegate void DvdEjectedDelegate();

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void DvdErrorEvent(Dvd_Error dvdError);

    /// <summary>
    /// Managed copy of an hours/minutes/seconds/frames timecode, filled byte by byte in DvdTime.
    /// </summary>
    public class TimeCode
    {
        public byte Hours;

        public byte Minutes;

        public byte Seconds;

        public byte Frames;

        /// <summary>
        /// All four fields start at zero, so an unfilled TimeCode reads as 00:00:00 frame 0.
        /// </summary>
        public TimeCode()
        {
            Hours = 0;
            Minutes = 0;
            Seconds = 0;
            Frames = 0;
        }
    }

    /// <summary>
    /// DvdError converts the native error with a plain cast, so these numbers must equal the native
    /// values. A native value outside 1 to 8 still reaches subscribers, as an unnamed Dvd_Error
    /// value.
    /// </summary>
    public enum Dvd_Error
    {
        IncompatibleDiscAndDecoderRegions = 8,
        IncompatibleSystemAndDecoderRegions = 7,
        MacrovisionFail = 6,
        LowParentalLevel = 5,
        InvalidDiscRegion = 4,
        InvalidDvd10Disc = 3,
        CopyProtectFail = 2,
        Unexpected = 1
    }

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    private delegate void DvdErrorDelegate(_tagDVD_ERROR dvdError);

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void DvdInsertedEvent();

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    private delegate void DvdInsertedDelegate();

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void DvdTimeEvent(TimeCode timeCode);

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    private unsafe delegate void DvdTimeDelegate(tagDVD_HMSF_TIMECODE* timeCode);

    /// <summary>
    /// The bool is marshalled as a single byte (U1) rather than the default four-byte Win32 BOOL.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void OverDvdButtonEvent([MarshalAs(UnmanagedType.U1)] bool isOverButton);

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    private delegate void OverDvdButtonDelegate([MarshalAs(UnmanagedType.U1)] bool isOverButton);

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void TextureAllocatedEvent(IntPtr pDevice, IntPtr pTexture);

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    private unsafe delegate void TextureAllocatedDelegate(IDirect3DDevice9* pDevice, IDirect3DTexture9* pTexture);

    private bool m_isDisposed = false;

    /// <summary>
    /// Native player object owned by this wrapper; every command and the offset readers pass or
    /// dereference this pointer.
    /// </summary>
    private unsafe CDVD* m_dvd;

    /// <summary>
    /// One GCHandle field exists for each native callback kind.
    /// </summary>
    private GCHandle m_pDvdInserted;

    private GCHandle m_pDvdEjected;

    private GCHandle m_pDvdTime;

    private GCHandle m_pOverDvdButton;

    private GCHandle m_pDvdError;

    private GCHandle m_pTextureAllocated;

    private GCHandle m_pDisplayChanged;

    /// <summary>
    /// Backing multicast delegates for the public events; null means no subscribers.
    /// </summary>
    private DvdInsertedEvent m_onDvdInserted;

    private DvdEjectedEvent m_onDvdEjected;

    private DvdTimeEvent m_onDvdTime;

    private OverDvdButtonEvent m_onOverDvdButton;

    private DvdErrorEvent m_onDvdError;

    private TextureAllocatedEvent m_onTextureAllocated;

    private DisplayChangedEvent m_onDisplayChanged;

    public event DvdInsertedEvent OnDvdInserted
    {
        // Synchronized on an instance accessor locks on this instance, so concurrent add and
        // remove calls cannot lose a subscriber while Combine or Remove rebuilds the delegate.
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            m_onDvdInserted = (DvdInsertedEvent)Delegate.Combine(m_onDvdInserted, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            m_onDvdInserted = (DvdInsertedEvent)Delegate.Remove(m_onDvdInserted, value);
        }
    }

    [SpecialName]
    protected void raise_OnDvdInserted()
    {
        // The field is copied to a local first, so an unsubscribe on another thread between the
        // null check and the call cannot make the invocation hit null. The same pattern is used in
        // every raise and callback method below.
        DvdInsertedEvent onDvdInserted = m_onDvdInserted;
        if (onDvdInserted != null)
        {
            onDvdInserted();
        }
    }

    public event DvdEjectedEvent OnDvdEjected
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            m_onDvdEjected = (DvdEjectedEvent)Delegate.Combine(m_onDvdEjected, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            m_onDvdEjected = (DvdEjectedEvent)Delegate.Remove(m_onDvdEjected, value);
        }
    }

    [SpecialName]
    protected void raise_OnDvdEjected()
    {
        DvdEjectedEvent onDvdEjected = m_onDvdEjected;
        if (onDvdEjected != null)
        {
            onDvdEjected();
        }
    }

    public event DvdTimeEvent OnDvdTime
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            m_onDvdTime = (DvdTimeEvent)Delegate.Combine(m_onDvdTime, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            m_onDvdTime = (DvdTimeEvent)Delegate.Remove(m_onDvdTime, value);
        }
    }

    [SpecialName]
    protected void raise_OnDvdTime(TimeCode timeCode)
    {
        DvdTimeEvent onDvdTime = m_onDvdTime;
        if (onDvdTime != null)
        {
            onDvdTime(timeCode);
        }
    }

    public event OverDvdButtonEvent OnOverDvdButton
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            m_onOverDvdButton = (OverDvdButtonEvent)Delegate.Combine(m_onOverDvdButton, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            m_onOverDvdButton = (OverDvdButtonEvent)Delegate.Remove(m_onOverDvdButton, value);
        }
    }

    [SpecialName]
    protected void raise_OnOverDvdButton([MarshalAs(UnmanagedType.U1)] bool isOverButton)
    {
        OverDvdButtonEvent onOverDvdButton = m_onOverDvdButton;
        if (onOverDvdButton != null)
        {
            onOverDvdButton(isOverButton);
        }
    }

    public event DvdErrorEvent OnDvdError
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            m_onDvdError = (DvdErrorEvent)Delegate.Combine(m_onDvdError, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            m_onDvdError = (DvdErrorEvent)Delegate.Remove(m_onDvdError, value);
        }
    }

    [SpecialName]
    protected void raise_OnDvdError(Dvd_Error dvdError)
    {
        DvdErrorEvent onDvdError = m_onDvdError;
        if (onDvdError != null)
        {
            onDvdError(dvdError);
        }
    }

    public event TextureAllocatedEvent OnTextureAllocated
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            m_onTextureAllocated = (TextureAllocatedEvent)Delegate.Combine(m_onTextureAllocated, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            m_onTextureAllocated = (TextureAllocatedEvent)Delegate.Remove(m_onTextureAllocated, value);
        }
    }

    [SpecialName]
    protected void raise_OnTextureAllocated(IntPtr pDevice, IntPtr pTexture)
    {
        TextureAllocatedEvent onTextureAllocated = m_onTextureAllocated;
        if (onTextureAllocated != null)
        {
            onTextureAllocated(pDevice, pTexture);
        }
    }

    public event DisplayChangedEvent OnDisplayChanged
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            m_onDisplayChanged = (DisplayChangedEvent)Delegate.Combine(m_onDisplayChanged, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            m_onDisplayChanged = (DisplayChangedEvent)Delegate.Remove(m_onDisplayChanged, value);
        }
    }

    [SpecialName]
    protected void raise_OnDisplayChanged(IntPtr pDevice, IntPtr pMonitor)
    {
        DisplayChangedEvent onDisplayChanged = m_onDisplayChanged;
        if (onDisplayChanged != null)
        {
            onDisplayChanged(pDevice, pMonitor);
        }
    }

    /// <summary>
    /// Runs once before the type is first used: it registers OnExit with the C runtime exit list,
    /// then initializes COM on the calling thread.
    /// </summary>
    static unsafe DVD()
    {
        Module1._onexit_m(&OnExit);
        Module1.CoInitializeEx(null, 2u);
    }

    /// <summary>
    /// Undoes the static constructor's COM initialization at exit; returning 0 satisfies the onexit
    /// callback signature.
    /// </summary>
    public static int OnExit()
    {
        Module1.CoUninitialize();
        return 0;
    }

    /// <summary>
    /// Allocates 728 bytes of native storage and hands it to Module1.Construct together with id and the
    /// current module handle; m_dvd ends up null if the allocation returned null.
    /// </summary>
    public unsafe DVD(long id)
    {
        m_isDisposed = false;
        CDVD* created;
        // A null module name yields the handle of the executable that created the process; it is
        // passed to Construct along with id.
        HINSTANCE__* moduleHandle = Module1.GetModuleHandleW(null);
        CDVD* block = (CDVD*)Module1.@new(728u);
        // constructed is set only after construction returns, so a throw from Construct leaves it false and
        // the finally block frees the raw allocation instead of leaking it.
        bool constructed = false;
        try
        {
            if (block != null)
            {
                created = Module1.Construct(block, id, moduleHandle, null);
                constructed = true;
            }
            else
            {
                // A null allocation leaves nothing to free, so constructed is still set and m_dvd
                // becomes null.
                created = null;
                constructed = true;
            }
        }
        finally
        {
            if (!constructed)
            {
                Module1.delete(block);
            }
        }
        m_dvd = created;
        WireEvents();
    }

    public unsafe int SetDirectory(string directory)
    {
        // The string is passed as a BSTR and freed as soon as the native call returns, so the native side must
        // not keep the pointer after the call.
        IntPtr bstr = Marshal.StringToBSTR(directory);
        bool succeeded = Module1.SetDirectory(m_dvd, (char*)bstr.ToPointer());
        Marshal.FreeBSTR(bstr);
        // The native bool is converted to 1 or 0 for callers that expect an int status.
        return succeeded ? 1 : 0;
    }

    public unsafe int Play()
    {
        // Returns Module1.Play's int result unchanged, unlike most commands here, which return
        // bool.
        return Module1.Play(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool GetSPAttributes()
    {
        return Module1.GetSPAttributes(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool GetVideoAttributes()
    {
        return Module1.GetVideoAttributes(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool GetAudioAttributes()
    {
        return Module1.GetAudioAttributes(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool GetDvdText()
    {
        return Module1.GetDvdText(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool PlayTime(tagDVD_HMSF_TIMECODE time)
    {
        return Module1.PlayTime(m_dvd, time);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool PlayChapterInTitle(uint ulTitle, uint ulChapter)
    {
        return Module1.PlayChapterInTitle(m_dvd, ulTitle, ulChapter);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool PlayChapter(uint ulChap)
    {
        return Module1.PlayChapter(m_dvd, ulChap);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool FrameStep()
    {
        return Module1.FrameStep(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool SetParentalLevel(uint ulLevel)
    {
        return Module1.SetParentalLevel(m_dvd, ulLevel);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool RestoreBookmark()
    {
        return Module1.RestoreBookmark(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool SaveBookmark()
    {
        return Module1.SaveBookmark(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool SetVideoWindowTitle(string pszTitle)
    {
        // Same BSTR lifetime rule as SetDirectory: the pointer is valid only during the native call.
        IntPtr bstr = Marshal.StringToBSTR(pszTitle);
        bool result = Module1.SetVideoWindowTitle(m_dvd, (char*)bstr.ToPointer());
        Marshal.FreeBSTR(bstr);
        return result;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool EnableCaptions([MarshalAs(UnmanagedType.U1)] bool bOn)
    {
        return Module1.EnableCaptions(m_dvd, bOn);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool TitleMenu()
    {
        return Module1.TitleMenu(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool ToggleFullScreen()
    {
        return Module1.ToggleFullScreen(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool RootMenu()
    {
        return Module1.RootMenu(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool Pause()
    {
        return Module1.Pause(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool FastForward()
    {
        return Module1.FastForward(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool Rewind()
    {
        return Module1.Rewind(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool Stop()
    {
        return Module1.Stop(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool PrevChapter()
    {
        return Module1.PrevChapter(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool NextChapter()
    {
        return Module1.NextChapter(m_dvd);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public unsafe bool ToggleVMR9AndRebuildGraph()
    {
        return Module1.ToggleVMR9AndRebuildGraph(m_dvd);
    }

    public unsafe uint GetParentalLevel()
    {
        return Module1.GetParentalLevel(m_dvd);
    }

    /// <summary>
    /// Reads the state directly from native memory, 640 bytes into the 728-byte object, without
    /// calling into Module1. The value is only correct while this offset matches the native layout.
    /// </summary>
    public unsafe GRAPH_STATE GetState()
    {
        return *(GRAPH_STATE*)((byte*)m_dvd + 640L);
    }

    /// <summary>
    /// Reads a 32-bit int at byte offset 20 of the native object and reinterprets it as uint.
    /// </summary>
    public unsafe uint GetTitle()
    {
        return (uint)(*(int*)((byte*)m_dvd + 20));
    }

    /// <summary>
    /// Reads a 32-bit int at byte offset 16, just before the title field at 20.
    /// </summary>
    public unsafe uint GetChapter()
    {
        return (uint)(*(int*)((byte*)m_dvd + 16));
    }

    /// <summary>
    /// Positions are passed as ratios of the window size, not pixels, so the caller divides the
    /// point by the window width and height first.
    /// </summary>
    public unsafe void SelectAtPosition(double widthRatio, double heightRatio)
    {
        Module1.SelectAtPosition(m_dvd, widthRatio, heightRatio);
    }

    public unsafe void ActivateAtPosition(double widthRatio, double heightRatio)
    {
        Module1.ActivateAtPosition(m_dvd, widthRatio, heightRatio);
    }

    /// <summary>
    /// The int-to-uint cast keeps the bit pattern, so a wParam of -1 reaches native code as
    /// 0xFFFFFFFF; lParam stays signed.
    /// </summary>
    public unsafe int OnMouseTimer(int wParam, int lParam)
    {
        return Module1.OnMouseTimer(m_dvd, (uint)wParam, lParam);
    }

    public unsafe int OnSize(int wParam, int lParam)
    {
        return Module1.OnSize(m_dvd, (uint)wParam, lParam);
    }

    public unsafe int OnKeyEvent(int wParam, int lParam)
    {
        return Module1.OnKeyEvent(m_dvd, (uint)wParam, lParam);
    }

    public unsafe int OnDvdEvent(int uMessage, int wParam, int lParam)
    {
        return Module1.OnDvdEvent(m_dvd, (uint)uMessage, (uint)wParam, lParam);
    }

    public unsafe int OnMouseEvent(int uMessage, int wParam, int lParam)
    {
        return Module1.OnMouseEvent(m_dvd, (uint)uMessage, (uint)wParam, lParam);
    }

    /// <summary>
    /// Only m_dvd is forwarded; uMessage, wParam and lParam are accepted for a uniform
    /// message-handler signature and are not passed on.
    /// </summary>
    public unsafe int OnClose(int uMessage, int wParam, int lParam)
    {
        return Module1.OnClose(m_dvd);
    }

    /// <summary>
    /// Write-only: the window handle is stored as a 32-bit int at byte offset 72 of the native
    /// object, and no getter reads it back.
    /// </summary>
    public unsafe IntPtr hWnd
    {
        set
        {
            HWND__* source = (HWND__*)value.ToPointer();
            *(int*)((byte*)m_dvd + 72L) = (int)source;
        }
    }

    /// <summary>
    /// Entry points for native notifications; each converts its arguments if needed and raises the
    /// matching event, just as the raise_ methods do.
    /// </summary>
    public void DvdInserted()
    {
        DvdInsertedEvent onDvdInserted = m_onDvdInserted;
        if (onDvdInserted != null)
        {
            onDvdInserted();
        }
    }

    public void DvdEjected()
    {
        DvdEjectedEvent onDvdEjected = m_onDvdEjected;
        if (onDvdEjected != null)
        {
            onDvdEjected();
        }
    }

    /// <summary>
    /// The four bytes of the native timecode are copied in order: byte 0 hours, 1 minutes, 2
    /// seconds, 3 frames. For example, bytes {1, 23, 45, 12} become 01:23:45 frame 12. A fresh
    /// TimeCode is built on each call, so subscribers never share one instance.
    /// </summary>
    public unsafe void DvdTime(tagDVD_HMSF_TIMECODE* hmsfTimeCode)
    {
        TimeCode timeCode = new TimeCode();
        timeCode.Hours = *(byte*)hmsfTimeCode;
        timeCode.Minutes = ((byte*)hmsfTimeCode)[1];
        timeCode.Seconds = ((byte*)hmsfTimeCode)[2];
        timeCode.Frames = ((byte*)hmsfTimeCode)[3];
        DvdTimeEvent onDvdTime = m_onDvdTime;
        if (onDvdTime != null)
        {
            onDvdTime(timeCode);
        }
    }

    public void OverDvdButton([MarshalAs(UnmanagedType.U1)] bool isOverButton)
    {
        OverDvdButtonEvent onOverDvdButton = m_onOverDvdButton;
        if (onOverDvdButton != null)
        {
            onOverDvdButton(isOverButton);
        }
    }

    /// <summary>
    /// The native value is cast straight to Dvd_Error with no range check, which relies on the
    /// matching numbering noted on the enum.
    /// </summary>
    public void DvdError(_tagDVD_ERROR dvdError)
    {
        DvdErrorEvent onDvdError = m_onDvdError;
        if (onDvdError != null)
        {
            onDvdError((Dvd_Error)dvdError);
        }
    }

    /// <summary>
    /// The native pointers are wrapped as IntPtr without any reference counting, so subscribers
    /// receive the same addresses the native side passed in.
    /// </summary>
    public unsafe void TextureAllocated(IDirect3DDevice9* pDevice, IDirect3DTexture9* pTexture)
    {
        TextureAllocatedEvent onTextureAllocated = m_onTextureAllocated;
        if (onTextureAllocated != null)
        {
            onTextureAllocated((IntPtr)pDevice, (IntPtr)pTexture);
        }
    }

    public unsafe void DisplayChanged(IDirect3DDevice9* pDevice, HMONITOR__* pMonitor)
    {
        DisplayChangedEvent onDisplayChanged = m_onDisplayChanged;
        if (onDisplayChanged != null)
        {
            onDisplayChanged((IntPtr)pDevice, (IntPtr)pMonitor);
        }
    }

    /// <summary>
    /// With disposing true, only DisposeManaged runs, then the method returns; DisposeUnmanaged
    /// runs only on the false path. The attribute lets corrupted-state exceptions from native code
    /// be caught here.
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        if (disposing)
        {
            DisposeManaged();
            return;
        }
        DisposeUnmanaged();
    }

    /// <summary>
    /// Finalization is suppressed only after Dispose(true) returns, so if it throws, the object
    /// stays registered for finalization.
    /// </summary>
    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
    }
}
