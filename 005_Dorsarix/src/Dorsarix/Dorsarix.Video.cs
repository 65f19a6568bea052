/*
 * Wraps a native video object, held as m_video, and passes it to native functions for playback,
 * texture, device and locking work. Each playback or query command sends its own message id
 * through SendVideoMessage. The public PlayStateChange, TextureAllocated, DisplayChanged and
 * ThreadEnded methods have signatures that match the private cdecl delegate types. They turn raw
 * pointers into IntPtr values and raise the matching public events. ThreadEnded clears the native
 * pointers, and disposal clears the native callbacks before it frees the delegate handles and
 * posts the thread node. The two std structs pass copy requests straight to native routines.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

namespace Dorsarix
{
	public partial class Video : IDisposable
	{
		/// <summary>
		/// PlayStateChange casts the raw int from native code into this enum, so these numbers must
		/// match what that code reports; for example, 2 arrives as Paused.
		/// </summary>
		public enum PlayState
		{
			Finished = 3,
			Paused = 2,
			Stopped = 1,
			Playing = 0,
		}

		/// <summary>
		/// RenderMode casts the int from GetVideoRenderMode into this enum, so a reply of 1 reads
		/// as SampleGrabber_Buffer.
		/// </summary>
		public enum RenderModeType
		{
			VMR9 = 3,
			TextureRenderer = 2,
			SampleGrabber_Buffer = 1,
			SampleGrabber_Callback = 0
		}

		/// <summary>
		/// The private callback delegates carry raw native pointers with the cdecl convention. The
		/// public event delegates below carry IntPtr instead, so subscribers need no unsafe code.
		/// </summary>
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		private delegate void PlayStateChangeDelegate(int newState);

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		private unsafe delegate void TextureAllocatedDelegate(long id, IDirect3DDevice9* pDevice, IDirect3DTexture9* pTexture);

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		private unsafe delegate void DisplayChangedDelegate(long id, IDirect3DDevice9* pDevice, HMONITOR__* pMonitor);

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		private delegate void ThreadEndedDelegate();

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		public delegate void PlayStateChangeEvent(PlayState newState);

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		public delegate void TextureAllocatedEvent(long id, IntPtr pDevice, IntPtr pTexture);

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		public delegate void DisplayChangedEvent(long id, IntPtr pDevice, IntPtr pMonitor);

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		public delegate void DisposedEvent();

		/// <summary>
		/// Once set, later calls to CheckedDispose do nothing.
		/// </summary>
		private bool m_isDisposed;

		/// <summary>
		/// Every instance call passes this pointer to the native side, and ThreadEnded sets it back
		/// to null.
		/// </summary>
		private unsafe CVideo* m_video;

		private unsafe ThreadNode* m_threadNode;

		/// <summary>
		/// These four handles are freed together in CheckedDispose, but only after the native
		/// callbacks have been set to null.
		/// </summary>
		private GCHandle m_pPlayStateChange;

		private GCHandle m_pTextureAllocated;

		private GCHandle m_pDisplayChanged;

		private GCHandle m_pThreadEnded;

		public event PlayStateChangeEvent OnPlayStateChange;

		[SpecialName]
		protected void raise_OnPlayStateChange(PlayState value0)
		{
			// The event is copied to a local before the null check, so an unsubscribe on another
			// thread between the check and the call cannot lead to invoking null; the other raise
			// methods use the same pattern.
			PlayStateChangeEvent playStateChangeEvent = this.OnPlayStateChange;
			if (playStateChangeEvent != null)
			{
				playStateChangeEvent(value0);
			}
		}

		public event TextureAllocatedEvent OnTextureAllocated;

		[SpecialName]
		protected void raise_OnTextureAllocated(long value0, IntPtr value1, IntPtr value2)
		{
			TextureAllocatedEvent textureAllocatedEvent = this.OnTextureAllocated;
			if (textureAllocatedEvent != null)
			{
				textureAllocatedEvent(value0, value1, value2);
			}
		}

		public event DisplayChangedEvent OnDisplayChanged;

		[SpecialName]
		protected void raise_OnDisplayChanged(long value0, IntPtr value1, IntPtr value2)
		{
			DisplayChangedEvent displayChangedEvent = this.OnDisplayChanged;
			if (displayChangedEvent != null)
			{
				displayChangedEvent(value0, value1, value2);
			}
		}

		public event DisposedEvent OnDisposed;

		[SpecialName]
		protected void raise_OnDisposed()
		{
			DisposedEvent disposedEvent = this.OnDisposed;
			if (disposedEvent != null)
			{
				disposedEvent();
			}
		}

		/// <summary>
		/// These static methods act on the native thread functions and not on any one Video; Init
		/// only forwards threadCount.
		/// </summary>
		public static void Init(int threadCount)
		{
			Module1.InitThreads(threadCount);
		}

		public static void Shutdown()
		{
			Module1.ShutdownThreads();
		}

		public static void WaitAll()
		{
			Module1.WaitAllThreads();
		}

		public static void KillAll()
		{
			Module1.KillAllThreads();
		}

		public static void AbortAll()
		{
			Module1.AbortAllThreads();
		}

		public static void OutputInfo()
		{
			Module1.OutputThreadInfo();
		}

		public static void DumpMemoryLeaks()
		{
		}

		/// <summary>
		/// Runs at most once, guarded by m_isDisposed. The native callbacks are cleared before the
		/// four GCHandles are freed, so no native call can still reach a freed delegate.
		/// </summary>
		private unsafe void CheckedDispose()
		{
			if (!m_isDisposed)
			{
				// After ThreadEnded has cleared m_video, clearing the callbacks is skipped, but
				// the handles below are still freed.
				if (m_video != null)
				{
					Module1.SetVideoCallback(m_video, null);
					Module1.SetVideoValueChangeCallback(m_video, null);
					Module1.SetVideoDisplayChangeCallback(m_video, null);
					Module1.SetVideoThreadEndedCallback(m_video, null);
				}
				m_pPlayStateChange.Free();
				m_pTextureAllocated.Free();
				m_pDisplayChanged.Free();
				m_pThreadEnded.Free();
				// The node is posted only after the handles are freed; if ThreadEnded already
				// cleared the node, this does nothing.
				PostThreadNode();
				m_isDisposed = true;
			}
		}

		private unsafe void PostThreadNode()
		{
			if (m_threadNode != null)
			{
				Module1.PostThreadNode(m_threadNode);
			}
		}

		public unsafe int ResourceLoad(IntPtr pDevice)
		{
			// The IntPtr is reinterpreted as a device pointer without any check, so the caller
			// must pass a pointer to that interface.
			return Module1.VideoResourceLoad(m_video, (IDirect3DDevice9*)(void*)pDevice);
		}

		public unsafe void ResourceUnload()
		{
			Module1.VideoResourceUnload(m_video);
		}

		public unsafe int Play()
		{
			// Every playback command sends a distinct message id with zero for the other
			// arguments. Play, Pause and Stop return the native reply, while Rewind and Resume
			// discard it.
			return Module1.SendVideoMessage(m_video, 2024u, 0u, 0);
		}

		public unsafe int Pause()
		{
			return Module1.SendVideoMessage(m_video, 2025u, 0u, 0);
		}

		public unsafe int Stop()
		{
			return Module1.SendVideoMessage(m_video, 2026u, 0u, 0);
		}

		public unsafe void Rewind()
		{
			Module1.SendVideoMessage(m_video, 2027u, 0u, 0);
		}

		public unsafe void Resume()
		{
			Module1.SendVideoMessage(m_video, 2028u, 0u, 0);
		}

		public unsafe void Seek(double pos)
		{
			Module1.SendVideoMessage(m_video, 2029u, 0u, (int)pos);
		}

		public unsafe double Duration => Module1.SendVideoMessage(m_video, 2030u, 0u, 0);

		public unsafe double Position => Module1.SendVideoMessage(m_video, 2031u, 0u, 0);

		public unsafe double Rate
		{
			get
			{
				return Module1.SendVideoMessage(m_video, 2032u, 0u, 0);
			}
			set
			{
				Module1.SendVideoMessage(m_video, 2033u, 0u, (int)value);
			}
		}

		public unsafe int Volume
		{
			get
			{
				return Module1.SendVideoMessage(m_video, 2034u, 0u, 0);
			}
			set
			{
				Module1.SendVideoMessage(m_video, 2035u, 0u, value);
			}
		}

		public unsafe bool Mute
		{
			// The bool is marshalled as a single byte.
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// Any nonzero reply counts as muted, and the setter sends 1 or 0.
				return Module1.SendVideoMessage(m_video, 2036u, 0u, 0) != 0;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				Module1.SendVideoMessage(m_video, 2037u, 0u, value ? 1 : 0);
			}
		}

		public unsafe int State => Module1.SendVideoMessage(m_video, 2038u, 0u, 0);

		public unsafe bool IsPlaying
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// Any nonzero reply from the native side means the video is playing.
				return Module1.SendVideoMessage(m_video, 2039u, 0u, 0) != 0;
			}
		}

		/// <summary>
		/// Looping uses its own native getter and setter instead of SendVideoMessage, with the same
		/// nonzero-is-true rule.
		/// </summary>
		public unsafe bool IsLoop
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return Module1.GetVideoLoop(m_video) != 0;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				Module1.SetVideoLoop(m_video, value ? 1 : 0);
			}
		}

		public unsafe int VideoWidth => Module1.GetVideoWidth(m_video);

		public unsafe int VideoHeight => Module1.GetVideoHeight(m_video);

		public unsafe int TextureWidth => Module1.GetTextureWidth(m_video);

		public unsafe int TextureHeight => Module1.GetTextureHeight(m_video);

		public unsafe float Tu => Module1.GetTextureTu(m_video);

		public unsafe float Tv => Module1.GetTextureTv(m_video);

		public unsafe RenderModeType RenderMode => (RenderModeType)Module1.GetVideoRenderMode(m_video);

		public unsafe void SetDevice(IntPtr pDevice)
		{
			Module1.SetVideoDevice(m_video, (IDirect3DDevice9*)(void*)pDevice);
		}

		/// <summary>
		/// Lock and Unlock call LockVideo and UnlockVideo respectively. Keep calls to them
		/// paired.
		/// </summary>
		public unsafe void Lock()
		{
			// Lock and Unlock call no other code here, so pairing them is left to the caller.
			Module1.LockVideo(m_video);
		}

		public unsafe void Unlock()
		{
			Module1.UnlockVideo(m_video);
		}

		public unsafe int BufferToDC(IntPtr ipDC)
		{
			return Module1.VideoBufferToDC(m_video, (HDC__*)(void*)ipDC);
		}

		public void PlayStateChange(int newState)
		{
			// The enum cast does not validate its input, so a native value of 7 reaches
			// subscribers as an unnamed (PlayState)7.
			raise_OnPlayStateChange((PlayState)newState);
		}

		public unsafe void TextureAllocated(long id, IDirect3DDevice9* pDevice, IDirect3DTexture9* pTexture)
		{
			// The pointers are wrapped unchanged, so subscribers get the same addresses the native
			// side passed in.
			raise_OnTextureAllocated(id, new IntPtr(pDevice), new IntPtr(pTexture));
		}

		public unsafe void DisplayChanged(long id, IDirect3DDevice9* pDevice, HMONITOR__* pMonitor)
		{
			raise_OnDisplayChanged(id, new IntPtr(pDevice), new IntPtr(pMonitor));
		}

		public unsafe void ThreadEnded()
		{
			// Both pointers are cleared before OnDisposed is raised, so a later CheckedDispose
			// skips clearing the callbacks and PostThreadNode posts nothing.
			m_video = null;
			m_threadNode = null;
			raise_OnDisposed();
		}

		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			// When disposing is false, only the thread node is posted; the callbacks and handles
			// are left alone.
			if (disposing)
			{
				CheckedDispose();
				return;
			}
			PostThreadNode();
		}

		public void Dispose()
		{
			Dispose(true);
			// Finalization is suppressed only after Dispose(true) has finished.
			GC.SuppressFinalize(this);
		}
	}
}
namespace std
{
	[DebugInfoInPDB]
	[NativeCppClass]
	[MiscellaneousBits(64)]
	internal struct NativeBuffer
	{
		[SpecialName]
		public unsafe static void CopyFrom(NativeBuffer* target, NativeBuffer* source)
		{
			// Both pointers go to the native copy routine with target first and source second;
			// NativeStream.CopyFrom follows the same shape.
			Module1.CopyNativeBuffer(target, source);
		}
	}
	[DebugInfoInPDB]
	[MiscellaneousBits(64)]
	[NativeCppClass]
	internal struct NativeStream
	{
		[SpecialName]
		public unsafe static void CopyFrom(NativeStream* target, NativeStream* source)
		{
			Module1.CopyNativeStream(target, source);
		}
	}
}
