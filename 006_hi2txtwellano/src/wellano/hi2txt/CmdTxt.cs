using System.Collections.Generic;
using System.Xml;
using hi2txt.wellano.hi2txt.model.format;

namespace hi2txt.wellano.hi2txt
{
	public class CmdTxt
	{
		/// <summary>
		/// Loads a format element and registers it under its id; null when there is no element.
		/// </summary>
		public static Format addFormat(XmlNode pFormatXML, IDictionary<string, Format> pFormats, XmlNode pRoot)
		{
			if (pFormatXML == null)
			{
				return null;
			}
			Format format = new Format();
			format.loadDescription(pFormatXML, pFormats, pRoot);
			pFormats[format.getId()] = format;
			return format;
		}
	}
}
