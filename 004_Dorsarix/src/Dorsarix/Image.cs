using System;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

namespace Dorsarix
{
	/// <threadsafety instance="false"/>
	public partial class Image : IDisposable
	{
		#region Constants and enumerations
		#endregion Constants and enumerations

        #region Inner types
        #region Inner classes
        #endregion Inner classes
        #region Delegates
        #region Delegates (general)
		#endregion Delegates (general)
        #region Delegates (events)
		#endregion Delegates (events)
        #region Delegates (hooks)
        #region ImageLoadedDelegate
        /// <summary>
        /// Cdecl makes the delegate's function pointer use the calling convention the native loader
        /// expects.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private unsafe delegate void ImageLoadedDelegate(
            Int64 id,
            Byte* pBuffer,
            Int32 width,
            Int32 height,
            Int32 stride);
		#endregion ImageLoadedDelegate
        #region ThreadEndedDelegate
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate void ThreadEndedDelegate();
		#endregion ThreadEndedDelegate
		#endregion Delegates (hooks)
        #endregion Delegates
        #endregion Inner types

        #region Fields
        private bool m_isDisposed;
        private unsafe CImage* m_image;
        private unsafe ThreadNode* m_threadNode;
        /// <summary>
        /// A GCHandle keeps its delegate reachable until Free, so native code can still call
        /// through the pointer it was given.
        /// </summary>
        private GCHandle m_pImageLoaded;
        private GCHandle m_pThreadEnded;
		#endregion Fields

        #region Events
		#region OnImageLoaded
        /// <summary>
        /// The buffer arrives as IntPtr, so handlers need no unsafe code.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        public delegate void ImageLoadedEvent(
            Int64 id,
            IntPtr ipBuffer,
            Int32 width,
            Int32 height,
            Int32 stride);

		public event ImageLoadedEvent OnImageLoaded;
		#endregion OnImageLoaded
		#endregion Events

        #region Constructors and destructors
        /// <summary>
        /// Registers OnExit before Initialize, so Terminate runs at process exit; a static
        /// constructor runs once, before the type is first used.
        /// </summary>
        static unsafe Image()
        {
            Module1._onexit_m(&OnExit);
            Module1.Initialize();
		}

        public static int OnExit()
        {
            Module1.Terminate();
            return 0;
        }

        public static void Init(int threadCount)
        {
            Module1.Imgload_Init(threadCount);
        }

        public static void Shutdown()
        {
            Module1.ImgLoad_Shutdown();
		}

        public static void KillAll()
        {
            Module1.ImgLoad_KillAll();
		}

        public static void WaitAll()
        {
            Module1.ImgLoad_WaitAll();
		}

        public static void AbortAll()
        {
            Module1.ImgLoad_AbortAll();
		}

        public static void OutputInfo()
        {
            Module1.ImgLoad_OutputInfo();
		}

        public static void DumpMemoryLeaks()
        {
        }

        /// <summary>
        /// A second call returns at once because m_isDisposed is set only after every release step
        /// has run.
        /// </summary>
        private unsafe void DoDispose()
        {
            if (m_isDisposed)
                return;

            // m_image is null once ThreadEnded has run, and then the native callback setter is not
            // called.
            if (m_image != null)
                Module1.Image_SetOnImageLoadedCallback(m_image, 0);

            DoFinalize();

            // Release callback pointers once native code no longer holds them
            m_pImageLoaded.Free();
            m_pThreadEnded.Free();

            m_isDisposed = true;
        }

        /// <summary>
        /// Touches only a native pointer, so the finalizer may call it; m_threadNode is null once
        /// ThreadEnded has run.
        /// </summary>
        private unsafe void DoFinalize()
        {
            Module1.ImgLoad_ReleaseThreadNode(m_threadNode);
        }

        public unsafe int Width
        {
            get
            {
                return Module1.Image_GetWidth(m_image);
            }
        }

        public unsafe int Height
        {
            get
            {
                return Module1.Image_GetHeight(m_image);
            }
        }

        /// <summary>
        /// Bytes per row. Row y starts at y * stride, so with stride 400, row 3 starts at byte
        /// 1200.
        /// </summary>
        public unsafe int Stride
        {
            get
            {
                return Module1.Image_GetStride(m_image);
            }
        }

        public unsafe bool IsLoaded
        {
            get
            {
                // The native call returns an integer; any nonzero value means true.
                return Module1.Image_IsLoaded(m_image) != 0;
            }
        }

        public unsafe bool HasQuit
        {
            get
            {
                return Module1.Image_HasQuit(m_image) != 0;
            }
        }

        public bool IsDisposed
        {
            get
            {
                return m_isDisposed;
            }
        }
		#region Constructors
		#endregion Constructors

		#region Destructors
		#endregion Destructors
        #endregion Constructors and destructors

        #region Methods
        /// <summary>
        /// Each Lock must be matched by an Unlock on the same image.
        /// </summary>
        public unsafe void Lock()
        {
            Module1.Image_Lock(m_image);
        }

        public unsafe void Unlock()
        {
            Module1.Image_Unlock(m_image);
        }
        #region Helpers
        /// <summary>
        /// Copying the event to a local first means a handler removed on another thread after the
        /// check cannot leave a null to invoke.
        /// </summary>
        public unsafe void ImageLoaded(
            Int64 id,
            Byte* pBuffer,
            Int32 width,
            Int32 height,
            Int32 stride)
        {
            // Raise the OnImageLoaded event
            ImageLoadedEvent handler = OnImageLoaded;
            if (handler != null)
                handler(
                    id,
                    new IntPtr(pBuffer),
                    width,
                    height,
                    stride);
        }

        public unsafe void ThreadEnded()
        {
            // We set those to NULL to prevent calls to the disposing functions later (when disposing this object)
            m_image = null;
            m_threadNode = null;
        }
        #endregion Helpers
		#region Exported methods
		#region DLL exported (directly or indirectly)
        /// <summary>
        /// Releases the unmanaged resources used by the Image and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        /// <remarks>Do no access any object reference fields in this method unless called from Dispose().</remarks>
        protected virtual void Dispose([MarshalAs(UnmanagedType.I1)] bool disposing)
        {
            // Only the Dispose path frees the callback handles and clears the native callback; the
            // finalizer path releases the thread node alone.
            if (disposing)
            {
                // Release managed resources
                DoDispose();
            }
            else
            {
                DoFinalize();
            }
        }

        /// <summary>
		/// Releases all unmanaged resources for the Image, by calling Dispose(true).
		/// </summary>
        public void Dispose()
        {
            // Dispose and deallocate this object
            Dispose(true);
     
            // Remove this object from the finalization queue
            GC.SuppressFinalize(this);
		}

        /// <summary>
        /// Allows an object to try to free resource and perform other cleanup operations before it is reclaimed by garbage collection.
        /// </summary>
        ~Image()
        {
            // Finalize this object
            Dispose(false);
        }
		#endregion DLL exported (directly or indirectly)
		#region Internal
		#endregion Internal
		#endregion Exported methods
		#region Useful undocumented methods
		#endregion Useful undocumented methods
        #endregion Methods

        #region Properties
        #endregion Properties

        #region Exported events
		#endregion Exported events

        #region Useful undocumented events
		#endregion Useful undocumented events
	}
}
