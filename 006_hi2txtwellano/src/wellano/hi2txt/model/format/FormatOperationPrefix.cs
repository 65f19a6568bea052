/*
 * Puts a prefix before a text value unless the value counts as empty. The fields are walked from
 * last to first: the last field is the prefix and earlier fields set the value, so the first
 * field's value is the one prefixed. The empty and consume attributes decide what an empty value
 * turns into.
 */
using System;
using System.Collections.Generic;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationPrefix : FormatOperation {

	public FormatOperationPrefix() {
		addAttribute("empty", "");
		addAttribute("consume", "no");
	}

	public override String apply(String input, IDictionary<String, IList<Object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
		String ret = null;
		if (! inputAsOperationInput || ! hasExplicitFields()) {
			if (input != null) {
				ret = input;
			}
		}
		String prefix = null;
		if (mFields != null) {
			for (int i = mFields.Count - 1; i >= 0; i --) {
				OutputField field = mFields[i];
				if (prefix == null) {
					prefix = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
				}
				else {
					ret = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
				}
			}
		}
		if (! isEmpty(ret)) {
			// A missing or empty prefix leaves the value as it is.
			if (prefix != null && ! StringUtil.isEmpty(prefix)) {
				ret = prefix + ret;
			}
		}
		else if (XMLTags.isAttributeTrue(getAttribute("consume"))) {
			// Example: with empty set to "0" and consume on, the value "0" comes back as "". With
			// consume off it stays "0". A null value stays null either way.
			ret = (ret != null) ? "" : null;
		}
		return ret;
	}

	/// <summary>
	/// A value is empty when it is null or equal to the empty attribute, which defaults to "".
	/// </summary>
	private bool isEmpty(String str) {
		String empty = getAttribute("empty");
		return (str == null) || str.Equals(empty);
	}
}
}
