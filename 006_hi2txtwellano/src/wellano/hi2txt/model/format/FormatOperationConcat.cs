/*
 * Builds one string by appending field values to the optional chain input, in field order.
 */
using System.Collections.Generic;
using hi2txt.java.lang;
using hi2txt.wellano.common.xml;

namespace hi2txt.wellano.hi2txt.model.format
{
/// <summary>
/// Joins the input, when used, with every non-null field value in order. With no usable parts the
/// result is null, not "".
/// </summary>
class FormatOperationConcat : FormatOperation
{
    public override string apply(string input, IDictionary<string,IList<object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
        string output = null;
        // When the input feeds explicit fields, it is left out of the result. For example, input
        // "x" with fields "a" and "b" gives "ab" in that mode and "xab" otherwise.
        if (!inputAsOperationInput || !hasExplicitFields()) {
            if (input != null) {
                output = (output != null ? output : "") + input;
            }
        }
        if (mFields != null) {
            {
                IList<OutputField> fields = mFields;
                for (int fieldIndex = 0; fieldIndex < fields.Count; fieldIndex++) {
                    OutputField field = fields[fieldIndex];
                    object oValue = OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null);
                    // A null field value is skipped instead of appended, so it never becomes text
                    // in the output.
                    if (oValue != null) {
                        output = (output != null ? output : "") + oValue;
                    }
                }
            }
        }
        return output;
    }
}
}
