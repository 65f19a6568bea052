/*
 * Adds numbers and returns the total as text, or null when none was found. With exactly one field
 * of type column, it totals every value stored in that column. Otherwise it adds one value per
 * field for the current row. In both modes the cleaned input seeds the total unless it is handed
 * to explicit fields.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationSum : FormatOperation {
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
			// In column mode the loop runs over every stored value of the column and passes each
			// position as both index and ordered index, so the current row plays no part. Example:
			// a column holding 3, 4 and 5 with no usable input sums to 12. With input 10 in use it
			// gives 22.
			if (mFields.Count == 1 && StringUtil.equals(mFields[0].getType(), "column")) {
				OutputField field = mFields[0];
				for (int nbrOfSeries = OutputField.getNbrOfValues(field, pDataSeries), seriesIndex = 0; seriesIndex < nbrOfSeries; ++ seriesIndex) {
					decimal value = decimal.Parse(FormatOperation.cleanForNumericTarget(StringUtil.valueOf(OutputField.getValue(field, pDataSeries, seriesIndex, seriesIndex, inputAsOperationInput ? input : null))), System.Globalization.CultureInfo.InvariantCulture);
					decimal opValue = DECIMAL_NULL;
					if (currentValue == DECIMAL_NULL) {
						currentValue = value;
					}
					else {
						opValue = value;
					}
					if (opValue != DECIMAL_NULL) {
						currentValue = decimal.Add(currentValue, opValue);
					}
				}
			}
			else {
				foreach (OutputField field in mFields) {
					// In row mode each field's value at the current row is parsed with invariant
					// culture and added. For example, fields 1.5 and 2 with no input give 3.5.
					decimal value = decimal.Parse(FormatOperation.cleanForNumericTarget(StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null))), System.Globalization.CultureInfo.InvariantCulture);
					decimal opValue = DECIMAL_NULL;
					if (currentValue == DECIMAL_NULL) {
						currentValue = value;
					}
					else {
						opValue = value;
					}
					if (opValue != DECIMAL_NULL) {
						currentValue = decimal.Add(currentValue, opValue);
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
