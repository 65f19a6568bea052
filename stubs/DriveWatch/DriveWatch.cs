// Stand-in for the front end's drive watchers (010): disc arrival and virtual drive detection
// come from Windows device messages, which are not had here. Nothing reads a result from them.
using System;

namespace Dorsarix.FrontEnd
{
    public static class CDROM
    {
        public static void Initialize(IntPtr hWnd) { }
        public static void Shutdown() { }
    }

    public static class VirtualDrive
    {
        public static void Initialize() { }
    }
}
