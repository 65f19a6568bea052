/*
 * Models a table as a map from field id to OutputField, plus table settings read from XML: sort
 * field, order and formats, a line-ignore rule, a line limit and a display level. getMaxLines
 * derives the line count from the fields. getSortedIterationOrder turns that count into an order
 * of line indices, sorting by the sort field's formatted values through IndexValueComparator.
 * isIgnored decides for each line whether it is skipped, and its array overload decides this for
 * the whole table.
 */
namespace hi2txt.wellano.hi2txt.model
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Xml;
	using XMLFactory = global::hi2txt.wellano.common.xml.XMLFactory;
	using MapUtil = global::hi2txt.wellano.common.utils.MapUtil;
	using Format = global::hi2txt.wellano.hi2txt.model.format.Format;
	using StringUtil = global::hi2txt.java.lang.StringUtil;
	using Collections = global::hi2txt.java.util.Collections;
	using ListX = global::hi2txt.langx.util.ListX;

	public class OutputTable : Dictionary<string, OutputField>, OutputData
	{
		/// <summary>
		/// Pairs a line's original index with its raw sort value; the value goes through the sort
		/// formats again on every comparison.
		/// </summary>
		private class IndexValue
		{
			private int mIndex;
			private object mValue;

			public IndexValue(int index, object value)
			{
				mIndex = index;
				mValue = value;
			}

			public decimal getValueAsDecimal(IList<Format> formats)
			{
				return decimal.Parse(InputData.format(mValue, formats), System.Globalization.CultureInfo.InvariantCulture);
			}

			public string getValueAsString(IList<Format> formats)
			{
				return InputData.format(mValue, formats);
			}

			public int getIndex()
			{
				return mIndex;
			}
		}

		private class IndexValueComparator : IComparer<OutputTable.IndexValue>
		{
			public const short ORDER_ASC = 0x0000;
			public const short ORDER_DESC = 0x0001;

			/// <summary>
			/// Stays ORDER_ASC (0) until setOrder is called.
			/// </summary>
			protected short mOrder;

			protected IList<Format> mFormats;

			public IndexValueComparator(IList<Format> formats)
			{
				mFormats = formats;
			}

			/// <summary>
			/// Compares values as invariant-culture decimals and breaks ties by original index, so
			/// equal values keep line order. If either value fails to parse, that pair is compared
			/// as invariant-culture strings with no index tie-break. Descending negates the whole
			/// result, so ties come out in reverse line order. Example: "9" sorts before "10" as
			/// numbers, while "10" against "abc" compares as text.
			/// </summary>
			public int Compare(OutputTable.IndexValue i1, OutputTable.IndexValue i2)
			{
				int r = 0;
				try
				{
					r = i1.getValueAsDecimal(mFormats).CompareTo(i2.getValueAsDecimal(mFormats));
					if (r == 0)
					{
						r = i1.getIndex().CompareTo(i2.getIndex());
					}
				}
				catch (System.FormatException)
				{
					r = string.Compare(i1.getValueAsString(mFormats), i2.getValueAsString(mFormats), StringComparison.InvariantCulture);
				}
				if (mOrder == ORDER_DESC)
				{
					return - r;
				}
				else
				{
					return r;
				}
			}

			public OutputTable.IndexValueComparator setOrder(short order)
			{
				this.mOrder = order;
				return this;
			}
		}

		protected string mId;
		protected string mSort;
		protected string mSortOrder;
		protected IList<Format> mSortFormats = new List<Format>();
		protected string mIgnore;
		protected string mIgnoreValue;
		protected string mIgnoreOperator;
		protected string mDisplay;
		/// <summary>
		/// -1 means no limit on printed lines.
		/// </summary>
		protected int mMaxNbrOfLines = -1;

		public OutputTable()
		{
		}

		public OutputTable loadDescription(XmlNode pXML, IDictionary<string, Format> pFormats, XmlNode pRoot)
		{
			mId = XMLTags.readAttribute(pXML, "table", "id", mId, XMLTags.Presence.OPTIONAL);
			mSort = XMLTags.readAttribute(pXML, "table", "sort", mSort, XMLTags.Presence.OPTIONAL);
			mSortOrder = XMLTags.readAttribute(pXML, "table", "sort-order", mSortOrder, XMLTags.Presence.OPTIONAL);
			// An invalid value is logged but kept; sorting treats anything other than "desc" as
			// ascending.
			if (mSortOrder != null && !(mSortOrder.Equals("asc") || mSortOrder.Equals("desc")))
			{
				Log.err("table sort-order attribute must be 'asc' or 'desc'");
			}
			OutputField.loadFormats(pXML, "table", pFormats, mSortFormats, "sort-format", pRoot);

			string lineIgnore = XMLFactory.getAttributeN(pXML, "line-ignore");
			if (!string.IsNullOrEmpty(lineIgnore))
			{
				// Splits at the last colon, so "a:b:0" gives field "a:b" and value "0". With no
				// colon the value is "", and under the default "==" operator this ignores lines
				// where the field is empty.
				int i = lineIgnore.LastIndexOf(":", StringComparison.Ordinal);
				if (i >= 0)
				{
					mIgnoreValue = lineIgnore.Substring(i + 1);
					mIgnore = StringUtil.substring(lineIgnore, 0, i);
				}
				else
				{
					mIgnoreValue = "";
					mIgnore = lineIgnore;
				}
			}
			mIgnoreOperator = XMLTags.readAttribute(pXML, "table", "line-ignore-operator", mIgnoreOperator, XMLTags.Presence.OPTIONAL);
			mMaxNbrOfLines = XMLTags.readAttributeAsInteger(pXML, "table", "lines-max", mMaxNbrOfLines, XMLTags.Presence.OPTIONAL);
			mDisplay = XMLTags.readAttribute(pXML, "table", "display", mDisplay, XMLTags.Presence.OPTIONAL);
			return this;
		}

		public bool mustDisplay(string pRequestedDisplay)
		{
			if (pRequestedDisplay != null)
			{
				switch (pRequestedDisplay)
				{
					case "always":
						if (mDisplay != null)
						{
							return StringUtil.equals(mDisplay, "always");
						}
						break;
					case "extra":
						if (mDisplay != null && !StringUtil.equals(mDisplay, "always"))
						{
							return StringUtil.equals(mDisplay, "extra");
						}
						else
						{
							return true;
						}
					case "debug":
						if (mDisplay != null && !StringUtil.equals(mDisplay, "always") && !StringUtil.equals(mDisplay, "extra"))
						{
							return StringUtil.equals(mDisplay, "debug");
						}
						else
						{
							return true;
						}
				}
			}
			return true;
		}

		public bool isIgnored(IDictionary<string, IList<object>> pDataSeries, int pLineIndex, int pOrderedLineIndex, string pParentValue, int pNumberOfLineAlreadyPrinted, IList<string> pKeepColumns, IList<string> pKeepValues, bool pKeepFirst)
		{
			if (mMaxNbrOfLines >= 0 && pNumberOfLineAlreadyPrinted >= mMaxNbrOfLines)
			{
				return true;
			}
			if (pLineIndex == 0)
			{
				if (pKeepFirst)
				{
					return false;
				}
			}

			// Each entry reads "field:value". A line is ignored as soon as one named field's value
			// differs from its expected value ignoring case. Entries that split into fewer than
			// two parts, or that name a field missing from this table, are skipped.
			if (pKeepValues != null)
			{
				foreach (string kv in pKeepValues)
				{
					string[] k_v = StringUtil.split(kv, ":");
					if (k_v.Length > 1)
					{
						string keepKey = k_v[0];
						string keepValue = k_v[1];
						OutputField keepF = MapUtil.get(this, keepKey);
						if (keepF != null)
						{
							object fvalue = OutputField.getValue(keepF, pDataSeries, pLineIndex, pOrderedLineIndex, pParentValue);
							fvalue = fvalue == null ? "" : fvalue;
							string str = StringUtil.valueOf(fvalue);
							if (!StringUtil.equalsIgnoreCase(str, keepValue))
							{
								return true;
							}
						}
					}
				}
			}

			if (mIgnore != null)
			{
				OutputField f = MapUtil.get(this, mIgnore);
				if (f != null)
				{
					object fvalue = OutputField.getValue(f, pDataSeries, pLineIndex, pOrderedLineIndex, pParentValue);
					// A missing value compares as "".
					fvalue = fvalue == null ? "" : fvalue;
					if (mIgnoreValue != null)
					{
						string ignOp = mIgnoreOperator;
						if (ignOp == null || ignOp.Length <= 0)
						{
							ignOp = "==";
						}
						if (ignOp != null)
						{
							switch (ignOp)
							{
								// Ordering operators compare as invariant-culture decimals, and a
								// non-numeric side on either end keeps the line. "==" and "!="
								// compare exact strings, and an unrecognised operator falls
								// through and keeps the line.
								case "<":
									try
									{
										decimal val1 = decimal.Parse(StringUtil.valueOf(fvalue), System.Globalization.CultureInfo.InvariantCulture);
										return val1.CompareTo(decimal.Parse(StringUtil.valueOf(mIgnoreValue), System.Globalization.CultureInfo.InvariantCulture)) < 0;
									}
									catch (System.FormatException)
									{
										return false;
									}
								case "==":
									return StringUtil.valueOf(fvalue).Equals(mIgnoreValue);
								case ">":
									try
									{
										decimal val1 = decimal.Parse(StringUtil.valueOf(fvalue), CultureInfo.InvariantCulture);
										return val1.CompareTo(decimal.Parse(StringUtil.valueOf(mIgnoreValue), CultureInfo.InvariantCulture)) > 0;
									}
									catch (System.FormatException)
									{
										return false;
									}
								case ">=":
									try
									{
										decimal val1 = decimal.Parse(StringUtil.valueOf(fvalue), CultureInfo.InvariantCulture);
										return val1.CompareTo(decimal.Parse(StringUtil.valueOf(mIgnoreValue), CultureInfo.InvariantCulture)) >= 0;
									}
									catch (System.FormatException)
									{
										return false;
									}
								case "<=":
									try
									{
										decimal val1 = decimal.Parse(StringUtil.valueOf(fvalue), CultureInfo.InvariantCulture);
										return val1.CompareTo(decimal.Parse(StringUtil.valueOf(mIgnoreValue), CultureInfo.InvariantCulture)) <= 0;
									}
									catch (System.FormatException)
									{
										return false;
									}
								case "!=":
									return !StringUtil.valueOf(fvalue).Equals(mIgnoreValue);
							}
						}
					}
				}
			}
			return false;
		}

		public string getId()
		{
			return mId;
		}

		/// <summary>
		/// Returns true only when every position 0..length-1 is ignored, which includes an empty
		/// array. It passes positions rather than the stored indices, with no parent value and a
		/// printed count of 0.
		/// </summary>
		public bool isIgnored(IDictionary<string, IList<object>> pDataSeries, int[] linesOrder, IList<string> pKeepColumns, IList<string> pKeepValues, bool pKeepFirst)
		{
			for (int lineIndex = 0; lineIndex < linesOrder.Length; lineIndex++)
			{
				if (!isIgnored(pDataSeries, lineIndex, lineIndex, null, 0, pKeepColumns, pKeepValues, pKeepFirst))
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Takes the largest getNbrOfValues over all fields. A field reporting 0 falls back to the
		/// lengths of every series its formats reference, including single-field formats. Example:
		/// fields reporting 3 and 0, where the second formats a 5-value series, give 5.
		/// </summary>
		public int getMaxLines(IDictionary<string, IList<object>> pDataSeries)
		{
			int max = 0;
			foreach (string key in Keys)
			{
				OutputField f = this[key];
				int nbrOfValues = OutputField.getNbrOfValues(f, pDataSeries);
				if (nbrOfValues > 0)
				{
					if (nbrOfValues > max)
					{
						max = nbrOfValues;
					}
				}
				else
				{
					IList<Format> formats = f.getFormats();
					foreach (Format format in formats)
					{
						IList<string> fields = format.getFields();
						if (fields != null)
						{
							foreach (string subFieldRef in fields)
							{
								IList<object> lineDatas = MapUtil.get(pDataSeries, subFieldRef);
								if (lineDatas != null && lineDatas.Count > max)
								{
									max = lineDatas.Count;
								}
							}
						}
					}
				}
			}
			return max;
		}

		/// <summary>
		/// Position j of the result holds the original line index to output j-th. Sorting needs a
		/// sort attribute naming a field of this table and at least two lines; otherwise the
		/// identity order 0..n-1 is returned. Example: ascending sort values 5, 20, 3 give [2, 0,
		/// 1].
		/// </summary>
		public int[] getSortedIterationOrder(IDictionary<string, IList<object>> pDataSeries)
		{
			int[] returnOrder = null;
			int nbrOfLines = getMaxLines(pDataSeries);
			if (mSort != null && nbrOfLines > 1)
			{
				OutputField sortField = MapUtil.get(this, mSort);
				if (sortField != null)
				{
					List<IndexValue> datasToSort = new global::hi2txt.java.util.ArrayList<IndexValue>();
					for (int lineIndex = 0; lineIndex < nbrOfLines; lineIndex++)
					{
						object sortOn = OutputField.getValue(sortField, pDataSeries, lineIndex, lineIndex, null);
						// Null sort values are replaced by 0 before formatting and comparison.
						ListX.add(datasToSort, new IndexValue(lineIndex, (sortOn != null) ? sortOn : 0));
					}

					short sortOrder = ( mSortOrder != null && mSortOrder.Equals("desc") ) ? IndexValueComparator.ORDER_DESC : IndexValueComparator.ORDER_ASC;
					Collections.sort<IndexValue>( datasToSort, new IndexValueComparator(mSortFormats).setOrder( sortOrder ) );

					returnOrder = new int[datasToSort.Count];
					for (int j = 0; j < datasToSort.Count; j++)
					{
						returnOrder[j] = datasToSort[j].getIndex();
					}
					return returnOrder;
				}
			}
			returnOrder = new int[nbrOfLines];
			for (int j = 0; j < nbrOfLines; j++)
			{
				returnOrder[j] = j;
			}
			return returnOrder;
		}
	}
}
