/*
 * Truncates a numeric value to its integer part, taking the input or, when fields exist, the value
 * of the last field.
 */
using hi2txt.wellano.hi2txt.model;
using hi2txt.java.lang;
using hi2txt.langx.util;

using System.Collections.Generic;



using System;
using System.Globalization;
using System.Numerics;

namespace hi2txt.wellano.hi2txt.model.format
{
		internal class FormatOperationTrunc :FormatOperation
		{


			public override String apply(String input, IDictionary<string, IList<object>> pDataSeries, int pIndex,
	int pOrderedIndex, bool inputAsOperationInput) {
		String result = null;
		if (!inputAsOperationInput || !hasExplicitFields()) {
			if (input != null && input.Length > 0) {
				result = input;
			}
		}
		if (mFields != null  && ListX.size(mFields)>0) {
			    OutputField lField = ListX.get(mFields, ListX.size(mFields)-1);
				result = StringUtil.valueOf(OutputField.getValue(lField, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
		}
		// Parsing uses invariant culture, and converting the decimal to BigInteger drops the
		// fraction toward zero: '12.7' gives '12', '-3.9' gives '-3'.
		return StringUtil.valueOf(new BigInteger(Decimal.Parse(cleanForNumericTarget(result), CultureInfo.InvariantCulture)));
	}


	    }
	}
