/*
 * A Format that only renders its value as hex text with a "0x" prefix: a BigInteger goes through
 * BigIntegerX.toHexaString, any other object is used as its string form, and null or empty gives
 * "". Operations and the formatter are not used.
 */
using System.Collections.Generic;
using System.Numerics;
using hi2txt.java.lang;
using hi2txt.langx.math;
using hi2txt.langx.util;
using hi2txt.wellano.common.xml;

namespace hi2txt.wellano.hi2txt.model.format
{
class FormatHexadecimal : Format
{
    public FormatHexadecimal() {
        mId = "hexadecimal_string";
    }

    public override string format(object o, IDictionary<string,IList<object>> pDataSeries, int pIndex, int pOrderedIndex) {
        string input = "";
        if (o != null) {
            input = ("" + (o is BigInteger ? BigIntegerX.toHexaString(((BigInteger)o)) : o));
            if (input.Length > 0) {
                input = ("0x" + input);
            }
        }
        return input;
    }
}
}
