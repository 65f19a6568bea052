/*
 * Appends a suffix to a text value unless the value counts as empty. The fields are walked from
 * last to first: the last field gives the suffix and earlier fields set the value, so the first
 * field's value is the one extended. The empty and consume attributes decide what an empty value
 * becomes.
 */
using System;
using System.Collections.Generic;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationSuffix : FormatOperation {

	public FormatOperationSuffix() {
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
		String suffix = null;
		if (mFields != null) {
			for (int i = mFields.Count - 1; i >= 0; i --) {
				OutputField field = mFields[i];
				if (suffix == null) {
					suffix = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
				}
				else {
					ret = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
				}
			}
		}
		if (! isEmpty(ret)) {
			// A missing or empty suffix leaves the value unchanged.
			if (suffix != null && ! StringUtil.isEmpty(suffix)) {
				ret += suffix;
			}
		}
		else if (XMLTags.isAttributeTrue(getAttribute("consume"))) {
			// With consume on, a value equal to the empty marker becomes "", while a null value
			// stays null. Example: empty set to "-" and the value "-" give "".
			ret = (ret != null) ? "" : null;
		}
		return ret;
	}

	/// <summary>
	/// Empty means null or equal to the empty attribute, which defaults to "".
	/// </summary>
	private bool isEmpty(String str) {
		String empty = getAttribute("empty");
		return (str == null) || str.Equals(empty);
	}
}
}
