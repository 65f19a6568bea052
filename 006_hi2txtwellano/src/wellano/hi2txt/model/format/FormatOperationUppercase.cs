/*
 * Upper-cases a value taken from the input or from the fields, returning null when neither yields
 * one.
 */
using hi2txt.wellano.hi2txt.model;
using hi2txt.java.lang;
using hi2txt.langx.util;

using System.Collections.Generic;



using System;

namespace hi2txt.wellano.hi2txt.model.format
{
		internal class FormatOperationUppercase :FormatOperation
		{

			public override String apply(String input, IDictionary<string, IList<object>> pDataSeries, int pIndex,
    int pOrderedIndex, bool inputAsOperationInput) {
			String result = null;
			String temp = null;
			if (!inputAsOperationInput || !hasExplicitFields()) {
				if (input != null) {
					temp = input;
				}
			}
			if (mFields != null) {
				// Each field overwrites temp, so with several fields only the last one's value is
				// upper-cased.
				foreach (OutputField lField in mFields) {
					temp = StringUtil.valueOf(OutputField.getValue(lField, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
				}
			}
			if (temp != null) {
				temp = StringUtil.toUpperCase(temp);
			}
			if (temp != null) {
				result = temp;
			}
			return result;
		}


		}
	}
