/*
 * Builds a player for one file: each callback delegate is pinned with a GCHandle before its
 * function pointer is handed to the native video object. CreateVideo must run before the four
 * setters, and StartVideo runs last.
 */
using System.Runtime.InteropServices;

namespace Dorsarix
{
	public partial class Video
	{
		/// <summary>
		/// Opens the file in a new player and starts the player's thread on the pool (see Init).
		/// </summary>
		public unsafe Video(long id, string fileName)
		{
			// The same delegate instances are pinned and converted, so each pointer stays valid
			// while its handle lives.
			PlayStateChangeDelegate playStateChange = PlayStateChange;
			TextureAllocatedDelegate textureAllocated = TextureAllocated;
			DisplayChangedDelegate displayChanged = DisplayChanged;
			ThreadEndedDelegate threadEnded = ThreadEnded;
			m_pPlayStateChange = GCHandle.Alloc(playStateChange);
			m_pTextureAllocated = GCHandle.Alloc(textureAllocated);
			m_pDisplayChanged = GCHandle.Alloc(displayChanged);
			m_pThreadEnded = GCHandle.Alloc(threadEnded);
			m_video = Module1.CreateVideo(id, fileName);
			Module1.SetVideoCallback(m_video, (void*)Marshal.GetFunctionPointerForDelegate(playStateChange));
			Module1.SetVideoValueChangeCallback(m_video, (void*)Marshal.GetFunctionPointerForDelegate(textureAllocated));
			Module1.SetVideoDisplayChangeCallback(m_video, (void*)Marshal.GetFunctionPointerForDelegate(displayChanged));
			Module1.SetVideoThreadEndedCallback(m_video, (void*)Marshal.GetFunctionPointerForDelegate(threadEnded));
			// Starting after every callback is set means the player's job never runs without them.
			m_threadNode = Module1.StartVideo(m_video);
		}
	}
}
