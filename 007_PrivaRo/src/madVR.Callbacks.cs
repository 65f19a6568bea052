/*
 * Links the native renderer to managed events: the constructor hands it pointers to three
 * delegates, and the clear and OSD callbacks copy the native name and rectangles into managed
 * values before raising events.
 */
using System.Runtime.InteropServices;

namespace PrivaRo
{
    public partial class madVR
    {
        /// <summary>
        /// Creates the native renderer and hands it the three callbacks; the handles keep them alive
        /// until Shutdown.
        /// </summary>
        public unsafe madVR ()
        {
            // Each delegate is held in a local, so the instance a handle keeps alive is the same
            // one whose function pointer the native side receives.
            SetDeviceDelegate setDevice = SetDevice;
            ClearBackgroundDelegate clearBackground = ClearBackground;
            RenderOsdDelegate renderOsd = RenderOsd;
            m_pSetDevice = GCHandle.Alloc (setDevice);
            m_pClearBackground = GCHandle.Alloc (clearBackground);
            m_pRenderOsd = GCHandle.Alloc (renderOsd);
            m_madVR = CmadVR.New (Marshal.GetFunctionPointerForDelegate (setDevice),
                Marshal.GetFunctionPointerForDelegate (clearBackground), Marshal.GetFunctionPointerForDelegate (renderOsd));
        }

        private unsafe void ClearBackground (sbyte* name, long frameStart, tagRECT* fullOutputRect, tagRECT* activeVideoRect)
        {
            // The name is read from the native bytes up to the first zero.
            raise_OnClearBackground (new string (name), frameStart, ToRect (fullOutputRect), ToRect (activeVideoRect));
        }

        private unsafe void RenderOsd (sbyte* name, long frameStart, tagRECT* fullOutputRect, tagRECT* activeVideoRect)
        {
            raise_OnRenderOsd (new string (name), frameStart, ToRect (fullOutputRect), ToRect (activeVideoRect));
        }

        private static unsafe Rect ToRect (tagRECT* rect)
        {
            // Copying the four fields gives handlers a value that does not depend on the native
            // pointer after the callback returns.
            return new Rect { Left = rect->left, Top = rect->top, Right = rect->right, Bottom = rect->bottom };
        }
    }
}
