/*
 * Multiplies the cleaned input by every configured field value in turn and returns the product as
 * text, or null when no number was found. When the input is handed to explicit fields, the first
 * field's value starts the product instead.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationMultiply : FormatOperation {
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
				// Each field is read for the current row and parsed with invariant culture, so a
				// dot is always the decimal point.
				decimal value = decimal.Parse(FormatOperation.cleanForNumericTarget(StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null))), System.Globalization.CultureInfo.InvariantCulture);
				decimal opValue = DECIMAL_NULL;
				if (currentValue == DECIMAL_NULL) {
					currentValue = value;
				}
				else {
					opValue = value;
				}
				if (opValue != DECIMAL_NULL) {
					// Example: input 2 with fields 3 and 4 gives 2 × 3 = 6, then 24.
					// decimal.Multiply throws OverflowException beyond decimal's range.
					currentValue = decimal.Multiply(currentValue, opValue);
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
