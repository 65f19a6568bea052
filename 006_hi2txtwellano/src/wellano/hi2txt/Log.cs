/*
 * Static console logging: errors go to the error stream with an "ERROR: " prefix and are flushed
 * at once, while trace lines reach standard output only after enableTrace(true).
 */
using System;
using hi2txt.langx.io;

namespace hi2txt.wellano.hi2txt
{
	internal class Log {
	
		protected static bool mEnableTrace;

		public static void enableTrace(bool enable) {
			mEnableTrace = enable;
		}
	
		public static void err(string msg) {
			ConsoleX.ErrorWriteLine("ERROR: " + msg);
			ConsoleX.ErrorFlush();
		}
	
		public static void trace(string msg) {
			if (mEnableTrace) {
				ConsoleX.WriteLine("TRACE: " + msg);
			}
		}
	
		public static void printStackTrace(Exception ex) {
			err(ex.StackTrace);
		}
	}
}
