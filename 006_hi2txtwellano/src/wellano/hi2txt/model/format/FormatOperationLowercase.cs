/*
 * Lower-cases one text value: the last configured field's value when fields exist, otherwise the
 * input. A null value stays null.
 */
using System;
using System.Collections.Generic;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationLowercase : FormatOperation {
	public override String apply(String input, IDictionary<String, IList<Object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
		String ret = null;
		String value = null;
		if (! inputAsOperationInput || ! hasExplicitFields()) {
			if (input != null) {
				value = input;
			}
		}
		if (mFields != null) {
			foreach (OutputField field in mFields) {
				// The input reaches the fields only when it is handed to them as operation input,
				// and only the final field's value is lowered.
				value = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
			}
		}
		if (value != null) {
			value = StringUtil.toLowerCase(value);
		}
		if (value != null) {
			ret = value;
		}
		return ret;
	}
}
}
