/*
 * Pads a text value to a minimum length by repeating a pad string at one end. The fields are
 * walked from last to first: the last field supplies the pad string and any earlier field replaces
 * the value, so the first field's value is the one padded. With no fields the input is padded with
 * spaces.
 */
using System;
using System.Collections.Generic;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

class FormatOperationPad : FormatOperation {

	public FormatOperationPad() {
		// The defaults are a target length of 1 and padding on the right.
		addAttribute("max", "1");
		addAttribute("direction", "right");
	}

	public override String apply(String input, IDictionary<String, IList<Object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
		String ret = null;
		if (! inputAsOperationInput || ! hasExplicitFields()) {
			if (input != null) {
				ret = input;
			}
		}
		String padValue = null;
		if (mFields != null) {
			for (int i = mFields.Count - 1; i >= 0; i --) {
				OutputField field = mFields[i];
				if (padValue == null) {
					padValue = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
				}
				else {
					ret = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
				}
			}
		}
		if (padValue == null) {
			padValue = " ";
		}
		if (ret != null) {
			int max = getAttributeAsInteger("max");
			String dir = getAttribute("direction");
			// The number of pad steps is max minus the starting length, fixed before the loop. A
			// pad string longer than one character adds all its characters per step, so the result
			// can exceed max. Example: value "7", max 3, pad "0" and direction left give "007".
			// Any direction other than "right" pads on the left.
			for (int length = ret.Length, i = 0; i < max - length; i ++) {
				if (dir.Equals("right")) {
					ret += padValue;
				}
				else {
					ret = padValue + ret;
				}
			}
		}
		return ret;
	}
}
}
