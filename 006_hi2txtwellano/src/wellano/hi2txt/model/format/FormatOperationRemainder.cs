/*
 * Folds the cleaned input and the configured field values by taking a remainder at each step. The
 * running value is divided by each field value and only the remainder part is kept. The result is
 * returned as text, or null when no number was found. When the input goes to explicit fields, the
 * first field's value starts the fold instead.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Numerics;
using hi2txt.java.lang;
using hi2txt.java.math;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationRemainder : FormatOperation {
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
				decimal value = decimal.Parse(FormatOperation.cleanForNumericTarget(StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null))), System.Globalization.CultureInfo.InvariantCulture);
				decimal opValue = DECIMAL_NULL;
				if (currentValue == DECIMAL_NULL) {
					currentValue = value;
				}
				else {
					opValue = value;
				}
				if (opValue != DECIMAL_NULL) {
					// Element 1 of the pair the divide-and-remainder helper returns replaces the
					// running value. The quotient in element 0 is dropped.
					decimal[] result = BigDecimalUtil.divideAndRemainder(currentValue, opValue);
					currentValue = result[1];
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
