/*
 * Returns the smallest number among the cleaned input and the configured field values, as text, or
 * null when none was found. The first available number seeds the running minimum. Each later field
 * value replaces it only if it is strictly smaller.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationMin : FormatOperation {
	public override String apply(String input, IDictionary<String, IList<Object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
		String ret = null;
		if (input != null && input.Length > 0) {
			input = FormatOperation.cleanForNumericTarget(input);
		}
		decimal currentValue = DECIMAL_NULL;
		if (! inputAsOperationInput || ! hasExplicitFields()) {
			if (input != null && input.Length > 0) {
				currentValue = decimal.Parse(input, System.Globalization.CultureInfo.InvariantCulture);
			}
		}
		if (mFields != null) {
			foreach (OutputField field in mFields) {
				// Values are cleaned and parsed with invariant culture. A value that still is not
				// a number makes decimal.Parse throw a FormatException.
				decimal value = decimal.Parse(FormatOperation.cleanForNumericTarget(StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null))), System.Globalization.CultureInfo.InvariantCulture);
				decimal opValue = DECIMAL_NULL;
				if (currentValue == DECIMAL_NULL) {
					currentValue = value;
				}
				else {
					opValue = value;
				}
				// Example: input 5 with fields 2 and 4 goes 5, then 2, and stays 2 because 4 is
				// not smaller. Equal values keep the earlier one.
				if (opValue != DECIMAL_NULL && opValue.CompareTo(currentValue) < 0) {
					currentValue = opValue;
				}
			}
		}
		if (currentValue != DECIMAL_NULL) {
			ret = StringUtil.valueOf(currentValue);
		}
		return ret;
	}
}
}
