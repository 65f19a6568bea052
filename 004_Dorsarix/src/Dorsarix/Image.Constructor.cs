using System;
using System.Runtime.InteropServices;

namespace Dorsarix
{
	public partial class Image
	{
		/// <summary>
		/// Creates the native image and queues its load on the pool (see Init). The handler is
		/// attached before the load starts, so a fast load cannot be missed.
		/// </summary>
		public unsafe Image(long id, string fileName, ImageLoadedEvent onImageLoaded)
		{
			OnImageLoaded += onImageLoaded;
			ImageLoadedDelegate imageLoaded = ImageLoaded;
			ThreadEndedDelegate threadEnded = ThreadEnded;
			m_pImageLoaded = GCHandle.Alloc(imageLoaded);
			m_pThreadEnded = GCHandle.Alloc(threadEnded);
			m_image = Module1.Image_Create(id, fileName, Marshal.GetFunctionPointerForDelegate(imageLoaded), Marshal.GetFunctionPointerForDelegate(threadEnded));
			m_threadNode = Module1.ImgLoad_Load(m_image);
		}
	}
}
