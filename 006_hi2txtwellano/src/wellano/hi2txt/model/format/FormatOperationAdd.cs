/*
 * Adds the input and each operand field as decimals and returns the sum as text. The input is the
 * first addend unless inputAsOperationInput is set and explicit fields exist, and empty input
 * contributes nothing. DECIMAL_NULL marks "no number yet", so the first parsed value starts the
 * sum, and null is returned if nothing was parsed. Example: input "10" with fields "5" and "2.5"
 * gives "17.5". A parse failure throws FormatException, which Format.formatUnit catches.
 */
using System;
using System.Collections.Generic;
using hi2txt.java.lang;
using hi2txt.wellano.common.xml;

namespace hi2txt.wellano.hi2txt.model.format
{
class FormatOperationAdd : FormatOperation
{
    public override string apply(string input, IDictionary<string,IList<object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
        string output = null;
        if (input != null && StringUtil.length(input) > 0) {
            input = cleanForNumericTarget(input);
        }
        decimal result = DECIMAL_NULL;
        // With the flag set and explicit fields present, the input is not an addend; it is handed
        // to each field's getValue instead.
        if (!inputAsOperationInput || !hasExplicitFields()) {
            if (input != null && StringUtil.length(input) > 0) {
                result = System.Decimal.Parse(input, System.Globalization.CultureInfo.InvariantCulture);
            }
        }
        if (mFields != null) {
            {
                IList<OutputField> fields = mFields;
                for (int fieldIndex = 0; fieldIndex < fields.Count; fieldIndex++) {
                    OutputField field = fields[fieldIndex];
                    decimal operationValue = System.Decimal.Parse(cleanForNumericTarget(StringUtil.valueOf((OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null)))), System.Globalization.CultureInfo.InvariantCulture);
                    decimal currentValue = DECIMAL_NULL;
                    // The first operand read starts the sum when the input gave none; every later
                    // operand is added to it.
                    if (result == DECIMAL_NULL) {
                        result = operationValue;
                    }
                    else {
                        currentValue = operationValue;
                    }
                    if (currentValue != DECIMAL_NULL) {
                        result = System.Decimal.Add(result, currentValue);
                    }
                }
            }
        }
        if (result != DECIMAL_NULL) {
            output = StringUtil.valueOf(result);
        }
        return output;
    }
}
}
