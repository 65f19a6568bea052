/*
 * Describes one output field loaded from an XML element and turns data-series entries into display
 * text for a given line. loadDescription reads the id, src, display level and literal text, and
 * builds a chain of Format objects through loadFormats. For each line, getValue picks a raw value
 * and passes it to format, which runs it through that chain. getNbrOfValues reports how many lines
 * the field can fill, and mustDisplay filters the field by hide and keep lists and by display
 * level.
 */
namespace hi2txt.wellano.hi2txt.model
{
	using System.Collections.Generic;
	using System.Xml;
	using XMLFactory = global::hi2txt.wellano.common.xml.XMLFactory;
	using MapUtil = global::hi2txt.wellano.common.utils.MapUtil;
	using Format = global::hi2txt.wellano.hi2txt.model.format.Format;
	using BigIntegerUtil = global::hi2txt.java.math.BigIntegerUtil;
	using StringUtil = global::hi2txt.java.lang.StringUtil;
	using XmlNodeExtensions = global::hi2txt.org.w3c.dom.XmlNodeExtensions;
	using ListX = global::hi2txt.langx.util.ListX;

	public class OutputField : OutputData
	{
		private string mId;
		private string mSrc;
		/// <summary>
		/// Display level, compared in mustDisplay with the requested level ("always", "extra" or
		/// "debug"); null lets the field show at every level.
		/// </summary>
		private string mDisplay;
		/// <summary>
		/// Literal element text; when non-empty it replaces any series lookup in getValue and
		/// counts as exactly one value in getNbrOfValues.
		/// </summary>
		private string mTextContent;
		/// <summary>
		/// Name of the XML element the field came from; getValue treats "column" differently from
		/// other types when a line index runs past the series.
		/// </summary>
		private string mType;
		private IList<Format> mFormats = new List<Format>();

        public OutputField()
        { }

		public OutputField(string pId, string pTextContent)
		{
			this.mId = pId;
			this.mTextContent = pTextContent;
		}

		public IList<Format> getFormats()
		{
			return mFormats;
		}

		public string getId()
		{
			return mId;
		}

		public string getSrc()
		{
			return mSrc;
		}

		public string getType()
		{
			return mType;
		}

		/// <summary>
		/// The hide list wins over the keep list, and an empty keep list imposes nothing. The
		/// levels nest: "always" passes only fields marked always or unmarked, "extra" drops fields
		/// marked debug, and "debug" passes every known level. For example, mDisplay "debug" with a
		/// request of "extra" returns false, and an unrecognised request returns true.
		/// </summary>
		public bool mustDisplay(string pRequestedDisplay, IList<string> pHideColumns, IList<string> pKeepColumns)
		{
			if (pHideColumns.Contains(getId()))
			{
				return false;
			}
			if (pKeepColumns.Count > 0 && !pKeepColumns.Contains(getId()))
			{
				return false;
			}

			if (pRequestedDisplay != null)
			{
				switch (pRequestedDisplay)
				{
					case "always":
						if (!string.ReferenceEquals(mDisplay, null))
						{
							return mDisplay.Equals("always");
						}
						break;
					case "extra":
						if (!string.ReferenceEquals(mDisplay, null) && !mDisplay.Equals("always"))
						{
							return mDisplay.Equals("extra");
						}
						else
						{
							return true;
						}
					case "debug":
						if (!string.ReferenceEquals(mDisplay, null) && !mDisplay.Equals("always") && !mDisplay.Equals("extra"))
						{
							return mDisplay.Equals("debug");
						}
						else
						{
							return true;
						}
				}
			}
			return true;
		}

		public OutputField loadDescription(XmlNode pXML, IDictionary<string, Format> pFormats, XmlNode pRoot)
		{
			mType = XmlNodeExtensions.getNodeName(pXML);
			mId = XMLTags.readAttribute(pXML, mType, "id", mId, XMLTags.Presence.OPTIONAL);
			mSrc = XMLTags.readAttribute(pXML, mType, "src", mSrc, XMLTags.Presence.OPTIONAL);

			loadFormats(pXML, mType, pFormats, mFormats, pRoot);
			mDisplay = XMLTags.readAttribute(pXML, mType, "display", mDisplay, XMLTags.Presence.OPTIONAL);
			// InnerText gathers all descendant text, so any text inside the element makes getValue
			// ignore the data series.
			mTextContent = pXML.InnerText;
			return this;
		}

		public static bool loadFormats(XmlNode pXML, string pNodeParentName, IDictionary<string, Format> pInputFormatsDefinition, IList<Format> pOutputFormatsReference, XmlNode pRoot)
		{
			return loadFormats(pXML, pNodeParentName, pInputFormatsDefinition, pOutputFormatsReference, "format", pRoot);
		}

		/// <summary>
		/// Splits the attribute on ";" and resolves each name in turn: from the shared map, then
		/// from a format element with that id under pRoot given to CmdTxt.addFormat, and finally as
		/// an auto-format that is added to the map if its id is new. Returns false only when the
		/// attribute is present but empty. Unknown names are logged and skipped, and a null map
		/// resolves nothing.
		/// </summary>
		public static bool loadFormats(XmlNode pXML, string pNodeParentName, IDictionary<string, Format> pInputFormatsDefinition, IList<Format> pOutputFormatsReference, string pFormatTag, XmlNode pRoot)
		{
			string format = XMLFactory.getAttributeN(pXML, pFormatTag);
			if (format != null && StringUtil.isEmpty(format))
			{
				Log.err(pNodeParentName + " " + pFormatTag + " attribute is invalid (defined but empty)");
				return false;
			}
			if (format != null)
			{
				string[] fmtS = StringUtil.split(format, ";");
				foreach (string currentFmt in fmtS)
				{
					// "0x" is shorthand for the hexadecimal_string format, so "0x;x" resolves
					// hexadecimal_string and then x.
					string fmt = ("0x" == currentFmt) ? "hexadecimal_string" : currentFmt;
					bool fmtIsKnown = false;
					if (pInputFormatsDefinition != null)
					{
						Format f = MapUtil.get(pInputFormatsDefinition, fmt);
						if (f == null)
						{
							XmlNode formatXML = XMLFactory.XPath_getNode(pRoot, "format[@id=\"" + fmt + "\"]");
							 f = CmdTxt.addFormat(formatXML, pInputFormatsDefinition, pRoot);
						}
						if (f != null)
						{
							pOutputFormatsReference.Add(f);
							fmtIsKnown = true;
						}

						if (!fmtIsKnown)
						{
							f = Format.createAutoFormat(fmt);
							if (f != null)
							{
								// Dictionary.Add throws on a duplicate key, hence the check.
								if (!pInputFormatsDefinition.ContainsKey(f.getId()))
								{
									Log.trace("format defined: " + f.getId());
									pInputFormatsDefinition.Add(f.getId(), f);
								}
								pOutputFormatsReference.Add(f);
							}
							else
							{
								Log.err(pNodeParentName + " " + pFormatTag + " attribute is invalid (the specified " + pFormatTag + " '" + fmt + "' is unknown)");
							}
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// The first format receives the raw object, and each later one receives the string
		/// produced before it. With no formats, the object is converted to a string and null stays
		/// null.
		/// </summary>
		public string format(object o, IDictionary<string, IList<object>> pDataSeries, int pIndex, int pOrderedIndex)
		{
			string str = null;
			bool first = true;
			if (mFormats != null && mFormats.Count > 0)
			{
				foreach (Format f in mFormats)
				{
					str = f.format(first ? o : str, pDataSeries, pIndex, pOrderedIndex);
					first = false;
				}
			}
			else
			{
				str = (o != null) ? StringUtil.valueOf(o) : null;
			}
			return str;
		}

		/// <summary>
		/// Literal text takes precedence; otherwise the series named by src (or by id when src is
		/// null) is used. With no series data, src "index" and "unsorted_index" expose pIndex and
		/// pOrderedIndex as big integers, and a field without src inherits pParentValue.
		/// </summary>
		public static object getValue(OutputField pField, IDictionary<string, IList<object>> pDataSeries, int pIndex, int pOrderedIndex, string pParentValue)
		{
			string src = pField.getSrc();
			object value = null;
			if (pField.mTextContent != null && pField.mTextContent.Length > 0)
			{
				value = pField.mTextContent;
			}
			else
			{
				IList<object> lineDatas = null;
				if (src != null)
				{
					lineDatas = MapUtil.get(pDataSeries, src);
				}
				else
				{
					lineDatas = MapUtil.get(pDataSeries, pField.getId());
				}

				if (lineDatas == null || lineDatas.Count <= 0)
				{
					//alias _index
					if (src != null)
					{
						if (src.Equals("index"))
						{
							value = BigIntegerUtil.valueOf(pIndex);
						}
						else if (src.Equals("unsorted_index"))
						{
							value = BigIntegerUtil.valueOf(pOrderedIndex);
						}
					}
					else if (pParentValue != null)
					{
						value = pParentValue;
					}
				}
				else
				{
					if (pOrderedIndex < lineDatas.Count)
					{
						value = lineDatas[pOrderedIndex];
					}
					else
					{
						string fType = pField.getType();
						if (fType != null && !StringUtil.equals(fType, "column") && lineDatas.Count > 0)
						{
							value = lineDatas[0];
						}
						else
						{
							value = "";
						}
					}
				}
				// A field whose id is a key of the data series never yields null here; an empty
				// list or a null element becomes "".
				if (value == null && pField.getId() != null && pDataSeries.ContainsKey(pField.getId()))
				{
					value = "";
				}
			}
			return pField.format(value, pDataSeries, pIndex, pOrderedIndex);
		}

		/// <summary>
		/// Without literal text or src, takes the longest series named by any format that
		/// references more than one field, and falls back to the series keyed by id only when that
		/// finds nothing. Example: a format over a (4 values) and b (6 values) gives 6.
		/// </summary>
		public static int getNbrOfValues(OutputField pField, IDictionary<string, IList<object>> pDataSeries)
		{
			int max = 0;
			if (pField.mTextContent != null && pField.mTextContent.Length > 0)
			{
				max = 1;
			}
			else
			{
				IList<object> lineDatas = null;
				string src = pField.getSrc();
				if (src != null)
				{
					lineDatas = MapUtil.get(pDataSeries, src);
					if (lineDatas != null && ListX.size(lineDatas) > max)
					{
						max = lineDatas.Count;
					}
				}
				else
				{
					if (pField.mFormats != null)
					{
						foreach (Format format in pField.mFormats)
						{
							IList<string> fields = format.getFields();
							if (fields != null && ListX.size(fields) > 1)
							{
								foreach (string subFieldRef in fields)
								{
									lineDatas = MapUtil.get(pDataSeries, subFieldRef);
									if (lineDatas != null && ListX.size(lineDatas) > max)
									{
										max = lineDatas.Count;
									}
								}
							}
						}
					}
					if (max <= 0)
					{
						lineDatas = MapUtil.get(pDataSeries, pField.getId());
						if (lineDatas != null && ListX.size(lineDatas) > max)
						{
							max = lineDatas.Count;
						}
					}
				}
			}
			return max;
		}

		/// <summary>
		/// Uses the default culture-sensitive string.EndsWith.
		/// </summary>
		public bool isImplicitField()
		{
			return mId != null && mId.EndsWith("_tc");
		}

		public bool isScore()
		{
			string id = getId();
			return id != null && StringUtil.equalsIgnoreCase(id, "SCORE");
		}
	}
}
