/*
 * Replaces text in one value: the last configured field's value when fields exist, otherwise the
 * input. The src attribute gives what to find and dst gives what goes in its place.
 */
using System;
using System.Collections.Generic;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationReplace : FormatOperation {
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
				value = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
			}
		}
		String src = getAttribute("src");
		String dst = getAttribute("dst");
		// When either attribute is missing or there is no value, the value passes through
		// untouched.
		if ((src != null) && (dst != null) && (value != null)) {
			value = StringUtil.replaceAll(value, src, dst);
		}
		if (value != null) {
			ret = value;
		}
		return ret;
	}
}
}
