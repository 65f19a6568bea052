/*
 * One branch of a switch over an input value. isMatching compares the input with src: as a
 * raw-byte integer when src starts with "0x", numerically when an operator is set, and as exact
 * text otherwise. getOutput yields the branch's result from dst or from its formats. Formats named
 * by operator-format reshape the input before a hex or numeric comparison, while the plain format
 * list produces the output.
 */
using System;
using System.Numerics;
using System.Xml;
using System.Collections.Generic;
using hi2txt.java.lang;
using hi2txt.java.math;
using hi2txt.wellano.common.xml;

namespace hi2txt.wellano.hi2txt.model.format
{
class FormatCase
{
    /// <summary>
    /// Formats from the operator-format attribute, run over the input before a hex or numeric
    /// comparison but not before the plain text comparison.
    /// </summary>
    private IList<Format> mOperationFormats = new List<Format>();
    private IList<Format> mFormats = new List<Format>();
    private string mSrc = null;
    private string mOperator = null;
    /// <summary>
    /// Fixed output; getOutput ignores it whenever at least one output format is loaded.
    /// </summary>
    private string mDst = null;
    private bool mDefault = false;

    
    public FormatCase() {
    }

    /// <summary>
    /// src is mandatory but may be empty, as may dst. A case with neither dst nor a format only
    /// logs an error, and loading still returns true.
    /// </summary>
    public bool loadDescription(XmlNode pXML, IDictionary<string,Format> pFormats, XmlNode pRoot) {
        mSrc = XMLTags.readAttribute(pXML, "case", "src", null, XMLTags.Presence.MANDATORY, XMLTags.Content.EMPTY_ALLOWED);
        mOperator = XMLTags.readAttribute(pXML, "case", "operator", null, XMLTags.Presence.OPTIONAL);
        OutputField.loadFormats(pXML, "case", pFormats, mOperationFormats, "operator-format", pRoot);
        mDst = XMLTags.readAttribute(pXML, "case", "dst", null, XMLTags.Presence.OPTIONAL, XMLTags.Content.EMPTY_ALLOWED);
        mDefault = XMLTags.readAttributeAsBoolean(pXML, "case", "default", false, XMLTags.Presence.OPTIONAL);
        OutputField.loadFormats(pXML, "case", pFormats, mFormats, pRoot);
        if (mDst == null && mFormats.Count <= 0) {
            Log.err("case must have a dst or a format attribute");
        }
        return true;
    }

    public bool isDefault() {
        return mDefault;
    }

    /// <summary>
    /// With no formats, returns dst as it is, possibly null. With formats, the first receives the
    /// input and each later one the previous result, so formats A then B give B(A(input)) and dst
    /// is not used. The formats run without data series and with index -1.
    /// </summary>
    public string getOutput(string pInput) {
        string dst = mDst;
        bool firstFormat = true;
        if (mFormats != null) {
            IList<Format> formats = mFormats;
            for (int formatIndex = 0; formatIndex < formats.Count; formatIndex++) {
                Format format = formats[formatIndex];
                dst = format.format(firstFormat ? pInput : dst, null, -1, -1);
                firstFormat = false;
            }
        }
        return dst;
    }

    /// <summary>
    /// Chains pFormats over pInput in list order; a null list returns pInput unchanged.
    /// </summary>
    public static string format(string pInput, IList<Format> pFormats) {
        string result = pInput;
        if (pFormats != null) {
            IList<Format> formats = pFormats;
            for (int formatIndex = 0; formatIndex < formats.Count; formatIndex++) {
                Format format = formats[formatIndex];
                result = format.format(result, null, -1, -1);
            }
        }
        return result;
    }

    /// <summary>
    /// Null input never matches, whatever src holds.
    /// </summary>
    public bool isMatching(string pInput) {
        if (pInput == null) {
            return false;
        }
        string src = mSrc;
        // Every "0x" is removed, then src is read as pairs of hex digits; an odd trailing digit is
        // not read. Both src and the input's bytes are read as unsigned big-endian numbers whose
        // low 32 bits become an int, so wider values and values from 0x80000000 up wrap.
        if (mSrc.StartsWith("0x")) {
            src = StringUtil.replaceAll(src, "0x", "");
            byte[] bytes = new byte[src.Length / 2];
            for (int i = 0; i + 1 < src.Length; i += 2) {
                string hex = StringUtil.substring(src, i, i + 2);
                bytes[i / 2] = ((byte)((Character.digit(StringUtil.charAt(hex, 0), 16) << 4) + Character.digit(StringUtil.charAt(hex, 1), 16)));
            }
            BigInteger srcNumber = BigIntegerUtil.createUnsigned(bytes);
            int srcValue = (int)(uint)(srcNumber & uint.MaxValue);
            // The input's bytes, not its digits, form the number. The resulting int is turned back
            // into text, run through the operator formats and parsed to int again before
            // comparing. Example: src "0x0041" gives bytes 00 41, so srcValue is 65.
            BigInteger inputNumber = BigIntegerUtil.createUnsigned(StringUtil.getBytes(pInput));
            int inputValue = (int)(uint)(inputNumber & uint.MaxValue);
            inputValue = IntegerUtil.valueOf(format(StringUtil.valueOf(inputValue), mOperationFormats));
            // With no operator, the hex case is plain equality.
            if (mOperator == null) {
                return srcValue == inputValue;
            }
            switch (mOperator) {
                case "<":
                    return inputValue < srcValue;
                case "==":
                    return inputValue == srcValue;
                case ">":
                    return inputValue > srcValue;
                case ">=":
                    return inputValue >= srcValue;
                case "<=":
                    return inputValue <= srcValue;
                case "!=":
                    return !(inputValue == srcValue);
            }
        }
        // Numeric mode: both sides go through Convert.ToInt64, so text with a fraction such as
        // "1.5" fails to convert, is logged, and returns false instead of matching.
        if (mOperator != null) {
            try {
                pInput = format(StringUtil.valueOf(pInput), mOperationFormats);
                BigInteger a = BigIntegerUtil.valueOf(System.Convert.ToInt64(pInput));
                try {
                    BigInteger b = BigIntegerUtil.valueOf(System.Convert.ToInt64(src));
                    if (mOperator != null) {
                        switch (mOperator) {
                            case "<":
                                return a.CompareTo(b) < 0;
                            case "==":
                                return a.CompareTo(b) == 0;
                            case ">":
                                return a.CompareTo(b) > 0;
                            case ">=":
                                return a.CompareTo(b) >= 0;
                            case "<=":
                                return a.CompareTo(b) <= 0;
                            case "!=":
                                return !(a.CompareTo(b) == 0);
                        }
                    }
                }
                catch (System.FormatException exc) {
                    Log.err("unable to convert number from format case src '" + src + "' into a valid integer");
                    return false;
                }
            }
            catch (System.FormatException exc) {
                Log.err("unable to convert number from format case input '" + pInput + "' into a valid integer");
                return false;
            }
        }
        // Exact, case-sensitive text equality. If an operator outside the six handled is set,
        // pInput here is already the formatted input.
        return pInput.Equals(src);
    }
}
}
