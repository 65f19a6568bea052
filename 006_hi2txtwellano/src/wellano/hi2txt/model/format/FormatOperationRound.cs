/*
 * Rounds one number to the nearest integer and returns it as integer text. The number comes from
 * the last configured field when there are fields, otherwise from a non-empty input.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Numerics;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationRound : FormatOperation {
	public override String apply(String input, IDictionary<String, IList<Object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
		String ret = null;
		if (! inputAsOperationInput || ! hasExplicitFields()) {
			if (input != null && input.Length > 0) {
				ret = input;
			}
		}
		if (mFields != null && mFields.Count > 0) {
			OutputField field = mFields[mFields.Count - 1];
			// Only the last field is read; earlier fields are ignored. Its value replaces the
			// input even when the input was already taken.
			ret = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
		}
		 BigInteger retField = default(BigInteger);
		 bool rounded = false;
		 try {
			 decimal dec = decimal.Parse(FormatOperation.cleanForNumericTarget(ret), System.Globalization.CultureInfo.InvariantCulture);
			 // Midpoints round away from zero: 2.5 gives 3 and -2.5 gives -3.
			 dec = decimal.Round(dec, 0, System.MidpointRounding.AwayFromZero);
			 retField = new BigInteger(dec);
			 rounded = true;
		 }
		 catch (ArithmeticException exception) {
			 Log.err(exception.Message);
		 }
		// If rounding fails with an ArithmeticException, the message is logged and the unrounded
		// text is returned.
		if (rounded) {
			ret = StringUtil.valueOf(retField);
		}
		return ret;
	}
}
}
