/*
 * Exposes the Windows OutputDebugString call so text can reach an attached debugger.
 */
using System.Runtime.InteropServices;

namespace SetupWizard
{
	public class Win32
	{
		[DllImport("kernel32.dll")]
		public static extern void OutputDebugString(string lpOutputString);
	}
}
