using System.Collections.Generic;
using hi2txt.wellano.hi2txt.model.format;
using hi2txt.java.lang;

namespace hi2txt.wellano.hi2txt
{
	public class InputData
	{
		/// <summary>
		/// Applies each format in turn, the first to the value itself; no format gives the value
		/// as text.
		/// </summary>
		public static string format(object pValue, IList<Format> pFormats)
		{
			object result = pValue;
			foreach (Format format in pFormats)
			{
				result = format.format(result, null, -1, -1);
			}
			return result == null ? null : StringUtil.valueOf(result);
		}
	}
}
