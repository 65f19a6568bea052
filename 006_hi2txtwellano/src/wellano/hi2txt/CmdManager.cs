/*
 * Dispatches on the first argument to check or diff, passing the whole array so the command skips
 * its own name; anything else logs an error and exits with status 1.
 */
using System;
using System.IO;
using hi2txt.wellano.hi2txtu;
using hi2txt.langx.io;

namespace hi2txt.wellano.hi2txt
{
	/// <summary>
	/// The program's start: the first argument names the command, which reads the rest.
	/// </summary>
	public class CmdManager
	{
		public static void Main(string[] args)
		{
			// With no arguments the command is null, which reaches the default case.
			string command = args.Length > 0 ? args[0] : null;
			switch (command)
			{
				case "check":
					CmdCheck.main(args);
					break;
				case "diff":
					CmdDiff.main(args);
					break;
				default:
					Log.err("unknown command '" + command + "', use 'check' or 'diff'");
					SystemX.exit(1);
					break;
			}
		}

		public static string getAbsoluteRootPath()
		{
			// The folder of the running assembly, which can differ from the working directory
			// below.
			return Path.GetDirectoryName(typeof(CmdManager).Assembly.Location);
		}

		public static string getWorkingDirPath()
		{
			return Directory.GetCurrentDirectory();
		}
	}
}
