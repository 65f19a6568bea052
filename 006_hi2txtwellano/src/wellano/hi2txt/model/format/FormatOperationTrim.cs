/*
 * Removes repeated occurrences of a single character from the left, right or both ends of a value,
 * as chosen by the direction attribute, which the constructor sets to right.
 */
using hi2txt.wellano.hi2txt.model;
using hi2txt.java.lang;
using hi2txt.langx.util;

using System.Collections.Generic;



using System;
using System.Linq;

namespace hi2txt.wellano.hi2txt.model.format
{
		internal class FormatOperationTrim :FormatOperation
		{
			private const char DEFAULT_TRIM_WHITESPACE = ' ';

            public FormatOperationTrim() {
				addAttribute("direction", "right");
			}

			

            public override String apply(String input, IDictionary<string, IList<object>> pDataSeries, int pIndex,
    int pOrderedIndex, bool inputAsOperationInput) {
            String result = null;
            // The input is the starting value unless it is meant as operation input and explicit
            // fields exist.
            if (!inputAsOperationInput || !hasExplicitFields()) {
                if (input != null) {
                    result = input;
                }
            }
            String trimString = null;
			if (mFields != null) {
				// Fields are read from last to first: the last supplies the trim string, and each
				// earlier one overwrites the result, so with fields A, B, C the value comes from A
				// and C gives the character.
				for (int lIndField = mFields.Count - 1; lIndField >= 0;  lIndField--) {
					OutputField lField = mFields[lIndField];
					if (trimString == null)
					{
						trimString = StringUtil.valueOf(OutputField.getValue(lField, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
					}
					else
					{
						result = StringUtil.valueOf(OutputField.getValue(lField, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
					}
				}
			}
            if (trimString == null) {
                trimString = "" + DEFAULT_TRIM_WHITESPACE;
            }
            // Only the first character of the trim string is used, and any direction other than
            // both or right trims on the left.
            String direction = getAttribute("direction");
			if (direction.Equals("both")) {
                result = trim(result, StringUtil.charAt(trimString, 0));
            } else if (direction.Equals("right")) {
                result = trimRight(result, StringUtil.charAt(trimString, 0));
            } else {
                result = trimLeft(result, StringUtil.charAt(trimString, 0));
            }
            return result;
        }

	public static String trimLeft(String str)
	{
		return trimLeft(str, DEFAULT_TRIM_WHITESPACE);
	}

	/**
	 * Get string trimmed from its "whitespaces" on the left.
	 * @param str
	 * @return
	 */
	public static String trimLeft(String str, char trimChar)
	            {
                if (str == null)
                {
                    return str;
                }
                int len = str.Length;
                int st = 0;
                // Counts leading trim characters; '__ab' with '_' gives st = 2 and returns 'ab',
                // and a string made only of trim characters becomes empty.
                while((st < len) && (StringUtil.charAt(str, st) == trimChar))
                {
                    st++;
                }
                if (st == 0)
                {
                    return str;
                }

                return str.Substring(st);
            }

		public static String trimRight(String str)
		{
			return trimRight(str, DEFAULT_TRIM_WHITESPACE);
		}

		public static String trimRight(String str, char trimChar)
		{
			if (str == null)
			{
				return str;
			}
			// Scans back from the last index; 'ab__' gives se = 1 and returns 'ab', while an empty
			// string leaves se at -1 and is returned unchanged.
			int len = str.Length - 1;
			int se = len;
			while((se >= 0) && (StringUtil.charAt(str, se) == trimChar))
			{
				se--;
			}
			if (se < len)
			{
				return StringUtil.substring(str, 0, se + 1);
			}

			return str;
		}

		public static String trim(String str, char trimChar)
		{
			return trimLeft(trimRight(str, trimChar), trimChar);
		}

    }
	}
