/*
 * Divides like the plain division operation but rounds the running value to a whole number after
 * every single division. The result is then printed through BigInteger so it has no fractional
 * digits. The cleaned input seeds the fold unless it is handed to explicit fields, in which case
 * the first field's value does.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Numerics;
using hi2txt.java.lang;
using hi2txt.java.math;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationDivideRound : FormatOperation {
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
					try {
						currentValue = decimal.Divide(currentValue, opValue);
						// Midpoints go away from zero at each step: 7 / 2 = 3.5 becomes 4, then 4
						// / 3 becomes 1. The result is not the rounded value of 7 / 6.
						currentValue = decimal.Round(currentValue, 0, System.MidpointRounding.AwayFromZero);
					}
					catch (ArithmeticException exception) {
						Log.err(exception.Message);
					}
				}
			}
		}
		if (currentValue != DECIMAL_NULL) {
			// Without any divisor the value is never rounded, and this conversion truncates it, so
			// a cleaned input of 7.6 alone yields 7.
			BigInteger bi = new BigInteger(currentValue);
			ret = StringUtil.valueOf(bi);
		}
		return ret;
	}
}
}
