/*
 * Wraps a native madVR renderer object, held as a raw pointer, and exposes its callbacks as .NET
 * events. The first use of the type initializes COM on that thread and hooks process exit to
 * uninitialize it. The native-facing delegate types take raw pointers, while the matching public
 * events carry managed strings and rectangles, and the raise_ methods fire those events. Teardown
 * goes through Shutdown, which stops the native renderer before freeing the callback handles, and
 * Dispose, which deletes the native object.
 */
using System;
using System.Runtime.InteropServices;

namespace PrivaRo
{
    public partial class madVR : IDisposable
    {
        #region DllImport static constructor

        [DllImport ("ole32.dll")]
        static extern int CoInitialize (IntPtr reserved);

        [DllImport ("ole32.dll")]
        static extern void CoUninitialize ();

        /// <summary>
        /// Runs once per AppDomain, before the first member access, so COM is initialized only on
        /// the thread that first touches the type.
        /// </summary>
        static madVR ()
        {
            AppDomain.CurrentDomain.ProcessExit += (sender, e) => madVR.OnExit ();
            CoInitialize (IntPtr.Zero);
        }
        #endregion


        private bool m_isDisposed;
        /// <summary>
        /// Owned native object, deleted by ReleaseNative when it is non-null.
        /// </summary>
        private unsafe CmadVR* m_madVR;

        private GCHandle m_pSetDevice;
        private GCHandle m_pClearBackground;
        private GCHandle m_pRenderOsd;


        #region Constructors/Destructors

        public static unsafe int OnExit ()
        {
            CoUninitialize ();
            return 0;
        }

        /// <summary>
        /// The m_isDisposed flag makes repeated Dispose calls delete the native object only once.
        /// </summary>
        private void DisposeManaged ()
        {
            if (m_isDisposed)
                return;

            ReleaseNative ();

            m_isDisposed = true;
        }

        private unsafe void ReleaseNative ()
        {
            if (m_madVR != null)
            {
                CydaLor.CmadVR_Delete (m_madVR, 1u);
            }
        }
        #endregion

        #region Member functions

        /// <summary>
        /// After this, the handles no longer keep the callback delegates alive; they are freed
        /// only once the native renderer has shut down and can no longer call them.
        /// </summary>
        public unsafe void Shutdown ()
        {
            CydaLor.CmadVR_Shutdown (m_madVR);
            m_pSetDevice.Free ();
            m_pClearBackground.Free ();
            m_pRenderOsd.Free ();
        }

        /// <summary>
        /// Passes the device pointer on as an IntPtr, so subscribers need no unsafe code.
        /// </summary>
        public unsafe void SetDevice (IDirect3DDevice9* pDevice)
        {
            raise_OnSetDevice ((IntPtr)pDevice);
        }

        /// <summary>
        /// When disposing is true, cleanup goes through the guarded DisposeManaged. When it is
        /// false, ReleaseNative is called directly, without checking or setting the disposed flag.
        /// </summary>
        protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                DisposeManaged ();
            }
            else
            {
                ReleaseNative ();
            }
        }

        public void Dispose ()
        {
            Dispose (true);
            // Tells the GC to skip finalization, because native cleanup has already run.
            GC.SuppressFinalize (this);
        }
        #endregion

        #region Member variables

        [UnmanagedFunctionPointer (CallingConvention.Cdecl)]
        public delegate void SetDeviceEvent (IntPtr pDevice);

        public event SetDeviceEvent OnSetDevice;

        protected void raise_OnSetDevice (IntPtr pDevice)
        {
            // Copying the delegate to a local means that an unsubscribe on another thread, between
            // the null check and the call, cannot cause a NullReferenceException.
            var handler = OnSetDevice;
            if (handler != null)
                handler (pDevice);
        }

        /// <summary>
        /// Mirrors the native callback with the raw device pointer. Cdecl makes a function pointer
        /// built from this delegate use the C calling convention.
        /// </summary>
        [UnmanagedFunctionPointer (CallingConvention.Cdecl)]
        private unsafe delegate void SetDeviceDelegate (IDirect3DDevice9* pDevice);


        [UnmanagedFunctionPointer (CallingConvention.Cdecl)]
        public delegate void ClearBackgroundEvent (string name, long frameStart, Rect fullOutputRect, Rect activeVideoRect);

        public event ClearBackgroundEvent OnClearBackground;

        protected void raise_OnClearBackground (string name, long frameStart, Rect fullOutputRect, Rect activeVideoRect)
        {
            var handler = OnClearBackground;
            if (handler != null)
                handler (name, frameStart, fullOutputRect, activeVideoRect);
        }

        /// <summary>
        /// Native form of the background callback: the name is a byte string and the rectangles
        /// arrive by pointer, whereas ClearBackgroundEvent receives a string and Rect values.
        /// </summary>
        [UnmanagedFunctionPointer (CallingConvention.Cdecl)]
        private unsafe delegate void ClearBackgroundDelegate (sbyte* name, long frameStart, tagRECT* fullOutputRect, tagRECT* activeVideoRect);


        [UnmanagedFunctionPointer (CallingConvention.Cdecl)]
        public delegate void RenderOsdEvent (string name, long frameStart, Rect fullOutputRect, Rect activeVideoRect);

        public event RenderOsdEvent OnRenderOsd;

        protected void raise_OnRenderOsd (string name, long frameStart, Rect fullOutputRect, Rect activeVideoRect)
        {
            var handler = OnRenderOsd;
            if (handler != null)
                handler (name, frameStart, fullOutputRect, activeVideoRect);
        }

        /// <summary>
        /// Same native shape as ClearBackgroundDelegate, used for the on-screen display callback.
        /// </summary>
        [UnmanagedFunctionPointer (CallingConvention.Cdecl)]
        private unsafe delegate void RenderOsdDelegate (sbyte* name, long frameStart, tagRECT* fullOutputRect, tagRECT* activeVideoRect);
        #endregion
    }
}
