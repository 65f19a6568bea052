/*
 * Returns a text value unchanged: the last configured field's value when fields exist, otherwise
 * the input, and null when neither gives one.
 */
using System;
using System.Collections.Generic;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationLoopIndex : FormatOperation {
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
				// Every field is read, but each one overwrites the previous value, so with fields
				// A and B only B's value survives.
				value = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
			}
		}
		if (value != null) {
			ret = value;
		}
		return ret;
	}
}
}
