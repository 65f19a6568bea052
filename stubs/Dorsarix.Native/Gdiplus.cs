// Stand-in declarations for the GDI+ flat API types (Windows gdiplus.dll, here libgdiplus through
// Mono's "gdiplus" map). Structures the code reads have the GDI+ layout; the rest are opaque.
namespace Gdiplus
{
    internal enum Status { Ok = 0 }

    internal struct Rect { internal int X, Y, Width, Height; }

    /// <summary>libgdiplus writes more than the Windows 32 bytes here, so the block is padded to 128.</summary>
    internal unsafe struct BitmapData
    {
        internal uint Width, Height;
        internal int Stride, PixelFormat;
        internal void* Scan0;
        internal ulong Reserved;
        internal fixed byte Padding[96];
    }

    internal unsafe struct GdiplusStartupInput
    {
        internal uint GdiplusVersion;
        internal void* DebugEventCallback;
        internal int SuppressBackgroundThread, SuppressExternalCodecs;
    }

    internal unsafe struct GdiplusStartupOutput { internal void* NotificationHook, NotificationUnhook; }

    internal struct GpBitmap { }
    internal struct GpImage { }
    internal struct GpPath { }
    internal struct GpStringFormat { }
    internal struct Bitmap { }
    internal struct Image { }
    internal struct GraphicsPath { }
}
