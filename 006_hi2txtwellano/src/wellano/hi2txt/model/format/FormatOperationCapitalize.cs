/*
 * Produces a copy of one string with its first character uppercased. The string comes from the
 * chain input or from the operation's fields, and the result is null when neither supplies one.
 */
using System.Collections.Generic;
using hi2txt.java.lang;
using hi2txt.wellano.common.xml;

namespace hi2txt.wellano.hi2txt.model.format
{
/// <summary>
/// Uppercases only the first character. The last field value, if any, replaces the input, and
/// earlier fields are overwritten.
/// </summary>
class FormatOperationCapitalize : FormatOperation
{
    public override string apply(string input, IDictionary<string,IList<object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
        string output = null;
        string lineToCapitalize = null;
        // In operations-input mode with explicit fields, the input is not capitalized itself. It
        // is only handed to the fields when they are evaluated.
        if (!inputAsOperationInput || !hasExplicitFields()) {
            if (input != null) {
                lineToCapitalize = input;
            }
        }
        if (mFields != null) {
            {
                IList<OutputField> fields = mFields;
                for (int fieldIndex = 0; fieldIndex < fields.Count; fieldIndex++) {
                    OutputField field = fields[fieldIndex];
                    lineToCapitalize = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
                }
            }
        }
        if (lineToCapitalize != null) {
            lineToCapitalize = capitalize(lineToCapitalize);
        }
        if (lineToCapitalize != null) {
            output = lineToCapitalize;
        }
        return output;
    }

    /// <summary>
    /// An empty string comes back as is. For example, "abc" gives "Abc" and "a" gives "A".
    /// </summary>
    private string capitalize(string line) {
        if (line.Length > 0) {
            return "" + Character.toUpperCase(StringUtil.charAt(line, 0)) + (line.Length > 1 ? line.Substring(1) : "");
        }
        return line;
    }
}
}
