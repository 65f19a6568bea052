/*
 * Shifts an integer right by bit counts taken from the configured fields and returns the result as
 * integer text. The cleaned input seeds the value unless it is handed to explicit fields; in that
 * case the first field's value does. Each later field value is a shift count applied in turn.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Numerics;
using hi2txt.java.lang;
using hi2txt.java.math;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationShift : FormatOperation {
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
					// Both operands go through BigInteger, which drops fractional parts, so 20.9
					// shifted by 2 gives 20 >> 2 = 5. A negative count shifts left. A count
					// outside int range makes the explicit conversion throw OverflowException.
					currentValue = (decimal) (new BigInteger(currentValue) >> (int) new BigInteger(opValue));
				}
			}
		}
		if (currentValue != DECIMAL_NULL) {
			// Printing through BigInteger drops any fraction, so an unshifted 7.5 comes back as 7.
			BigInteger bi = new BigInteger(currentValue);
			ret = StringUtil.valueOf(bi);
		}
		return ret;
	}
}
}
