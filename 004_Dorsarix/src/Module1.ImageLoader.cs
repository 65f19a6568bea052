/// <summary>
/// The native image record that a loader job fills: the file, the callbacks and, once decoded,
/// the 32-bit BGRA buffer.
/// </summary>
internal unsafe struct CImage
{
    /// <summary>
    /// Handed back unchanged as the first argument of the loaded callback.
    /// </summary>
    internal long id;
    /// <summary>
    /// An unmanaged UTF-16 copy made by Image_Create and freed at the end of LoadImage.
    /// </summary>
    internal char* fileName;
    /// <summary>
    /// Raw function-pointer values; a zero onImageLoaded means no load callback is made.
    /// </summary>
    internal long onImageLoaded, onThreadEnded;
    internal byte* buffer;
    /// <summary>
    /// isLoaded and hasQuit are 0 or 1 flags; locked is the spin-lock word of Image_Lock, 0 free
    /// and 1 held.
    /// </summary>
    internal int width, height, stride, isLoaded, hasQuit, locked;
}

internal partial class Module1
{
    /// <summary>The GDI+ start-up token that ShutdownGdiplus hands back.</summary>
    internal static ulong gdiplusToken;

    /// <summary>
    /// The pointer is held as an IntPtr and cast back inside the ProcessExit handler; the int
    /// result is dropped.
    /// </summary>
    internal static unsafe void _onexit_m(delegate*<int> function)
    {
        System.IntPtr pointer = (System.IntPtr)function;
        System.AppDomain.CurrentDomain.ProcessExit += (sender, args) => ((delegate*<int>)pointer)();
    }

    /// <summary>
    /// Asks for GDI+ version 1; when start-up fails, gdiplusToken keeps its earlier value.
    /// </summary>
    internal static unsafe void Initialize()
    {
        Gdiplus.GdiplusStartupInput input = default;
        input.GdiplusVersion = 1;
        Gdiplus.GdiplusStartupOutput output;
        ulong token;
        if (GdiplusStartup(&token, &input, &output) == Gdiplus.Status.Ok)
            gdiplusToken = token;
    }

    internal static void Terminate() => ShutdownGdiplus();

    internal static void Imgload_Init(int threadCount) => InitThreads(threadCount);
    internal static void ImgLoad_Shutdown() => ShutdownThreads();
    internal static void ImgLoad_KillAll() => KillAllThreads();
    internal static void ImgLoad_WaitAll() => WaitAllThreads();
    internal static void ImgLoad_AbortAll() => AbortAllThreads();
    internal static void ImgLoad_OutputInfo() => OutputThreadInfo();
    /// <summary>
    /// Posting the node does not free the record; it tells the job to quit and to skip the
    /// thread-ended callback.
    /// </summary>
    internal static unsafe void ImgLoad_ReleaseThreadNode(ThreadNode* node) => PostThreadNode(node);

    internal static unsafe CImage* Image_Create(long id, string fileName, System.IntPtr onImageLoaded, System.IntPtr onThreadEnded)
    {
        // malloc returns uninitialised memory, so the record is cleared before its fields are set;
        // buffer stays null and the flags 0 until a load succeeds.
        CImage* self = (CImage*)malloc((ulong)sizeof(CImage));
        *self = default;
        self->id = id;
        self->fileName = (char*)System.Runtime.InteropServices.Marshal.StringToHGlobalUni(fileName);
        self->onImageLoaded = (long)onImageLoaded;
        self->onThreadEnded = (long)onThreadEnded;
        return self;
    }

    /// <summary>Queues the decoding of the image on the pool.</summary>
    internal static unsafe ThreadNode* ImgLoad_Load(CImage* image) => QueueThreadNode(job => LoadImage(image, job));

    /// <summary>
    /// Runs on a pool thread: decodes the file through GDI+ into a 32bpp ARGB copy, hands it to
    /// OnImageLoaded, ends the job and frees the record.
    /// </summary>
    static unsafe void LoadImage(CImage* self, PoolJob job)
    {
        Gdiplus.GpBitmap* bitmap = null;
        // Decoding is skipped when the job was told to quit before it started.
        if (!job.Quit && GdipCreateBitmapFromFile(self->fileName, &bitmap) == Gdiplus.Status.Ok)
        {
            uint width, height;
            GdipGetImageWidth((Gdiplus.GpImage*)bitmap, &width);
            GdipGetImageHeight((Gdiplus.GpImage*)bitmap, &height);
            // X and Y stay 0, so the lock covers the whole image.
            Gdiplus.Rect rect = new Gdiplus.Rect { Width = (int)width, Height = (int)height };
            Gdiplus.BitmapData data;
            // 1 = ImageLockModeRead, 0x26200A = PixelFormat32bppARGB (B, G, R, A in memory).
            if (GdipBitmapLockBits(bitmap, &rect, 1U, 0x26200A, &data) == Gdiplus.Status.Ok)
            {
                // Stride times height: with stride 400 and height 300 the copy is 120000 bytes.
                ulong size = (ulong)data.Stride * height;
                byte* buffer = (byte*)malloc(size);
                memcpy(buffer, data.Scan0, size);
                GdipBitmapUnlockBits(bitmap, &data);
                // The results are written under the lock, so a reader holding Lock sees buffer,
                // size and stride together.
                Image_Lock(self);
                self->buffer = buffer;
                self->width = (int)width;
                self->height = (int)height;
                self->stride = data.Stride;
                self->isLoaded = 1;
                Image_Unlock(self);
                // Read once, after the unlock, so clearing it with Image_SetOnImageLoadedCallback
                // before this point silences the callback.
                long callback = self->onImageLoaded;
                if (!job.Quit && callback != 0)
                    ((delegate* unmanaged[Cdecl]<long, byte*, int, int, int, void>)callback)(self->id, buffer, (int)width, (int)height, data.Stride);
            }
            GdipDisposeImage((Gdiplus.GpImage*)bitmap);
        }
        // Records whether the job had been told to quit by the time it ended.
        self->hasQuit = job.Quit ? 1 : 0;
        // EndJob calls onThreadEnded unless the owner has posted the node, then drops the node
        // from the pool table.
        EndJob(job, () => ((delegate* unmanaged[Cdecl]<void>)self->onThreadEnded)());
        // The pixels are freed once the callback has returned, so a handler must copy them before
        // returning.
        if (self->buffer != null)
            free(self->buffer);
        System.Runtime.InteropServices.Marshal.FreeHGlobal((System.IntPtr)self->fileName);
        // The record itself is gone after this, which is why ThreadEnded clears the Image's
        // pointer.
        free(self);
    }

    internal static unsafe void Image_SetOnImageLoadedCallback(CImage* self, long callback) => self->onImageLoaded = callback;
    /// <summary>
    /// These getters return 0 for a null record, which is what an Image holds after ThreadEnded.
    /// </summary>
    internal static unsafe int Image_GetWidth(CImage* self) => self == null ? 0 : self->width;
    internal static unsafe int Image_GetHeight(CImage* self) => self == null ? 0 : self->height;
    internal static unsafe int Image_GetStride(CImage* self) => self == null ? 0 : self->stride;
    internal static unsafe int Image_IsLoaded(CImage* self) => self == null ? 0 : self->isLoaded;
    internal static unsafe int Image_HasQuit(CImage* self) => self == null ? 0 : self->hasQuit;

    /// <summary>
    /// Spins until CompareExchange turns locked from 0 to 1, yielding between tries; a second Lock
    /// from the holder never returns.
    /// </summary>
    internal static unsafe void Image_Lock(CImage* self)
    {
        if (self != null)
            while (System.Threading.Interlocked.CompareExchange(ref self->locked, 1, 0) != 0)
                System.Threading.Thread.Yield();
    }

    /// <summary>
    /// A volatile write of 0 releases the lock; a null record is ignored, as in Lock.
    /// </summary>
    internal static unsafe void Image_Unlock(CImage* self)
    {
        if (self != null)
            System.Threading.Volatile.Write(ref self->locked, 0);
    }
}
