/*
 * Chains integer division over the input and the operation's fields. The running value starts at
 * DECIMAL_NULL. The input seeds it unless the input is routed into explicit fields; otherwise the
 * first field seeds it. Each later field then divides it, with truncation after every step. The
 * result prints as a BigInteger, or null when nothing seeded a value.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Numerics;
using hi2txt.java.lang;
using hi2txt.java.math;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

/// <summary>
/// Divides and truncates after every step, so 7, 2 and 3 give 3, then 1.
/// </summary>
class FormatOperationDivideTrunc : FormatOperation {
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
				// If the cleaned field text is not a decimal, decimal.Parse throws out of apply.
				decimal value = decimal.Parse(FormatOperation.cleanForNumericTarget(StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null))), System.Globalization.CultureInfo.InvariantCulture);
				decimal opValue = DECIMAL_NULL;
				if (currentValue == DECIMAL_NULL) {
					currentValue = value;
				}
				else {
					opValue = value;
				}
				// For example, 100 and 7 give 14.28..., which becomes 14.
				if (opValue != DECIMAL_NULL) {
					// A zero divisor throws out of apply because nothing here catches it.
					currentValue = decimal.Divide(currentValue, opValue);
					// Truncation goes toward zero: -7 / 2 gives -3, not -4.
					currentValue = decimal.Truncate(currentValue);
				}
			}
		}
		if (currentValue != DECIMAL_NULL) {
			// BigInteger drops any fraction, so a lone seeded 7.9 with no divisor prints 7.
			BigInteger bi = new BigInteger(currentValue);
			ret = StringUtil.valueOf(bi);
		}
		return ret;
	}
}
}
