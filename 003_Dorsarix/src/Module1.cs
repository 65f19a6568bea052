/*
 * Routes each native call the DVD class makes to a DvdNavigator object, found from the CDVD
 * pointer through DvdNavigator.Of once Construct has bound one with DvdNavigator.Create. Memory
 * comes from the unmanaged heap through @new, which zero-fills it, and goes back through delete,
 * which __delDtor calls only when bit 0 of its flags is set. Calls about windows, COM, full screen
 * and the renderer return fixed values without touching the navigator. Construct must run before
 * any call that goes through Of.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>
/// The native calls DVD.cs makes. The runtime support calls are done here; the player's own calls go
/// to the native player object, here the stand-in navigator of stubs/DvdNavigator.
/// </summary>
internal static unsafe class Module1
{
    public static void _onexit_m(delegate*<int> function)
    {
        // The pointer is held as an IntPtr and cast back inside the handler, which runs when the
        // process exits; the int it returns is discarded.
        IntPtr onExit = (IntPtr)function;
        AppDomain.CurrentDomain.ProcessExit += (sender, e) => ((delegate*<int>)onExit)();
    }

    /// <summary>There is no COM under Mono; the apartment needs no start-up here.</summary>
    public static int CoInitializeEx(void* reserved, uint coInit) => 0;

    /// <summary>
    /// Does nothing, matching CoInitializeEx, which starts nothing.
    /// </summary>
    public static void CoUninitialize() { }

    /// <summary>
    /// The module name is ignored; any name gives the instance handle of the module that holds
    /// Module1.
    /// </summary>
    public static HINSTANCE__* GetModuleHandleW(char* moduleName) => (HINSTANCE__*)Marshal.GetHINSTANCE(typeof(Module1).Module);

    /// <summary>
    /// AllocHGlobal does not clear memory, so a managed array of size zero bytes is copied over the
    /// block to make a fresh block read as all zero.
    /// </summary>
    public static void* @new(uint size)
    {
        IntPtr block = Marshal.AllocHGlobal((int)size);
        Marshal.Copy(new byte[size], 0, block, (int)size);
        return (void*)block;
    }

    public static void delete(void* block) => Marshal.FreeHGlobal((IntPtr)block);

    /// <summary>
    /// The id, instance and reserved arguments are ignored; the navigator is bound to the dvd block
    /// itself.
    /// </summary>
    public static CDVD* Construct(CDVD* dvd, long id, HINSTANCE__* instance, void* reserved)
    {
        DvdNavigator.Create(dvd);
        return dvd;
    }

    /// <summary>Deleting destructor: closes the player, then frees its block when bit 0 of flags is set.</summary>
    public static void __delDtor(CDVD* dvd, uint flags)
    {
        // Close runs before the block is freed, because Of finds the navigator by this pointer.
        DvdNavigator.Of(dvd).Close();
        if ((flags & 1) != 0) delete(dvd);
    }

    /// <summary>
    /// The array replaces any earlier one, and the pointers keep the order the caller passes them
    /// in.
    /// </summary>
    public static void SetEventCallbacks(CDVD* dvd, IntPtr[] callbacks) => DvdNavigator.Of(dvd).Callbacks = callbacks;

    /// <summary>
    /// The decoder list is shared by every player, so the dvd argument is unused.
    /// </summary>
    public static int GetVideoSPDecoderCount(CDVD* dvd) => DvdNavigator.VideoSPDecoders.Length;

    /// <summary>
    /// An index outside the list throws IndexOutOfRangeException from the array access.
    /// </summary>
    public static string GetVideoSPDecoderName(CDVD* dvd, int index) => DvdNavigator.VideoSPDecoders[index];

    /// <summary>
    /// Copies the null-terminated wide string into a managed string before handing it on.
    /// </summary>
    public static bool SetDirectory(CDVD* dvd, char* directory) => DvdNavigator.Of(dvd).SetDirectory(new string(directory));

    public static int Play(CDVD* dvd) => DvdNavigator.Of(dvd).Play();

    /// <summary>
    /// This query and the three below it report only whether a disc is present.
    /// </summary>
    public static bool GetSPAttributes(CDVD* dvd) => DvdNavigator.Of(dvd).HasDisc();

    public static bool GetVideoAttributes(CDVD* dvd) => DvdNavigator.Of(dvd).HasDisc();

    public static bool GetAudioAttributes(CDVD* dvd) => DvdNavigator.Of(dvd).HasDisc();

    public static bool GetDvdText(CDVD* dvd) => DvdNavigator.Of(dvd).HasDisc();

    public static bool PlayTime(CDVD* dvd, tagDVD_HMSF_TIMECODE time) => DvdNavigator.Of(dvd).PlayTime(time);

    public static bool PlayChapterInTitle(CDVD* dvd, uint title, uint chapter) => DvdNavigator.Of(dvd).PlayChapterInTitle(title, chapter);

    public static bool PlayChapter(CDVD* dvd, uint chapter) => DvdNavigator.Of(dvd).PlayChapter(chapter);

    public static bool FrameStep(CDVD* dvd) => DvdNavigator.Of(dvd).FrameStep();

    public static bool SetParentalLevel(CDVD* dvd, uint level) => DvdNavigator.Of(dvd).SetParentalLevel(level);

    public static uint GetParentalLevel(CDVD* dvd) => DvdNavigator.Of(dvd).GetParentalLevel();

    public static bool RestoreBookmark(CDVD* dvd) => DvdNavigator.Of(dvd).RestoreBookmark();

    public static bool SaveBookmark(CDVD* dvd) => DvdNavigator.Of(dvd).SaveBookmark();

    /// <summary>
    /// Always succeeds without storing the title.
    /// </summary>
    public static bool SetVideoWindowTitle(CDVD* dvd, char* title) => true;

    public static bool EnableCaptions(CDVD* dvd, bool on) => DvdNavigator.Of(dvd).HasDisc();

    /// <summary>
    /// Menu(false) selects the title menu; RootMenu passes true.
    /// </summary>
    public static bool TitleMenu(CDVD* dvd) => DvdNavigator.Of(dvd).Menu(false);

    /// <summary>There is no video window or renderer to switch.</summary>
    public static bool ToggleFullScreen(CDVD* dvd) => false;

    public static bool RootMenu(CDVD* dvd) => DvdNavigator.Of(dvd).Menu(true);

    public static bool Pause(CDVD* dvd) => DvdNavigator.Of(dvd).Pause();

    /// <summary>
    /// FastForward and Rewind both call the same Scan with no direction, so they act alike.
    /// </summary>
    public static bool FastForward(CDVD* dvd) => DvdNavigator.Of(dvd).Scan();

    public static bool Rewind(CDVD* dvd) => DvdNavigator.Of(dvd).Scan();

    public static bool Stop(CDVD* dvd) => DvdNavigator.Of(dvd).Stop();

    public static bool PrevChapter(CDVD* dvd) => DvdNavigator.Of(dvd).PrevChapter();

    public static bool NextChapter(CDVD* dvd) => DvdNavigator.Of(dvd).NextChapter();

    /// <summary>
    /// Always false; no graph is rebuilt.
    /// </summary>
    public static bool ToggleVMR9AndRebuildGraph(CDVD* dvd) => false;

    /// <summary>Menu buttons are not drawn, so a position selects or activates nothing.</summary>
    public static void SelectAtPosition(CDVD* dvd, double widthRatio, double heightRatio) { }

    public static void ActivateAtPosition(CDVD* dvd, double widthRatio, double heightRatio) { }

    /// <summary>The window messages have no video window to act on; 0 is the handled result.</summary>
    public static int OnMouseTimer(CDVD* dvd, uint wParam, int lParam) => 0;

    public static int OnSize(CDVD* dvd, uint wParam, int lParam) => 0;

    public static int OnKeyEvent(CDVD* dvd, uint wParam, int lParam) => 0;

    public static int OnDvdEvent(CDVD* dvd, uint message, uint wParam, int lParam) => 0;

    public static int OnMouseEvent(CDVD* dvd, uint message, uint wParam, int lParam) => 0;

    /// <summary>
    /// Stops playback and reports 0; the navigator stays open until __delDtor closes it.
    /// </summary>
    public static int OnClose(CDVD* dvd)
    {
        DvdNavigator.Of(dvd).Stop();
        return 0;
    }
}
