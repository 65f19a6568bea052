using System;
using System.Collections.Generic;
using hi2txt.java.lang;

namespace hi2txt.wellano.hi2txt.model
{
	/// <summary>
	/// The location lines of one hiscore.dat entry, in file order.
	/// </summary>
	public class HiscoredatLocation
	{
		private IList<string> lines = new List<string>();

		public void add(String line)
		{
			lines.Add(line);
		}

		public bool hasLine()
		{
			return lines.Count > 0;
		}

		/// <summary>
		/// The lines joined by ';', so two entries compare as one string.
		/// </summary>
		public String get()
		{
			return String.Join(";", lines);
		}

		/// <summary>
		/// A location line is "cpu:address:length:start:end" (cpu one or two hex digits) or
		/// "@:cpu,space,address,length,start,end", every number in hex.
		/// </summary>
		public static bool validate(String rawLine)
		{
			return StringUtil.matches(rawLine, "[0-9a-fA-F]{1,2}(:[0-9a-fA-F]+){4}")
				|| StringUtil.matches(rawLine, "@:[^,]+,[^,]+(,[0-9a-fA-F]+){4}");
		}
	}
}
