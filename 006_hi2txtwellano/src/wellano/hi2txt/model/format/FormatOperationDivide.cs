/*
 * Divides a starting number by each configured field value in turn and returns the quotient as
 * text, or null when no number was found. The cleaned input is the start, unless the input is
 * being handed to explicit fields. In that case the first field's value seeds the fold and the
 * later fields divide it.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Numerics;
using hi2txt.java.lang;
using hi2txt.java.math;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationDivide : FormatOperation {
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
				// Each field is read for the current row, cleaned and parsed with invariant
				// culture. A value that is still not a number makes decimal.Parse throw a
				// FormatException.
				decimal value = decimal.Parse(FormatOperation.cleanForNumericTarget(StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null))), System.Globalization.CultureInfo.InvariantCulture);
				decimal opValue = DECIMAL_NULL;
				if (currentValue == DECIMAL_NULL) {
					currentValue = value;
				}
				else {
					opValue = value;
				}
				if (opValue != DECIMAL_NULL) {
					try {
						// Example: input 10 with fields 2 and 5 gives 10 / 2 = 5, then 5 / 5 = 1.
						// A zero divisor raises DivideByZeroException, which is an
						// ArithmeticException, so it is logged and the running value is kept.
						currentValue = decimal.Divide(currentValue, opValue);
					}
					catch (ArithmeticException exception) {
						Log.err(exception.Message + " [" + currentValue + " / " + opValue + "] => use 'divide_trunc' operation instead of 'divide' to get an integer?");
					}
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
