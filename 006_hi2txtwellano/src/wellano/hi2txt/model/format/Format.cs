/*
 * Builds an ordered chain of FormatOperation steps, either from an XML format element through
 * loadDescription or from a compact id string through createAutoFormat, and runs that chain over a
 * value turned into a string. format decides whether the chain runs once over the whole value or
 * once per character. formatUnit feeds each operation's output into the next, then applies an
 * optional printf-style formatter. A run of adjacent case elements is gathered into one
 * FormatOperationSwitch, placed where the run occurs. getFields and hasOperationLoopIndex let
 * callers see which fields and loop indices the chain depends on.
 */
using System;
using System.Collections.Generic;
using System.Numerics;
using System.Xml;
using hi2txt.java.lang;
using hi2txt.java.math;
using hi2txt.java.util;
using hi2txt.langx.math;
using hi2txt.langx.util;
using hi2txt.wellano.common.utils;
using hi2txt.wellano.common.xml;

namespace hi2txt.wellano.hi2txt.model.format
{
public class Format
{
    /// <summary>
    /// Id prefixes for createAutoFormat, compared after lower-casing both sides; whatever follows
    /// the prefix becomes the trim operand. TrimL and TrimR are tested before Trim, because Trim is
    /// a prefix of both and would otherwise swallow them.
    /// </summary>
    protected const string FORMAT_TRIM = "Trim";

    protected const string FORMAT_TRIM_LEFT = "TrimL";

    protected const string FORMAT_TRIM_RIGHT = "TrimR";

    protected string mId = null;
    /// <summary>
    /// printf-style pattern applied after all operations have run; null or empty skips that step.
    /// </summary>
    protected string mFormatter = null;
    /// <summary>
    /// Operations in the order they run. The list stays null until addOperation is first called,
    /// and size reports that state as 0.
    /// </summary>
    protected IList<FormatOperation> mOperations = null;
    /// <summary>
    /// Passed to every operation's apply as its inputAsOperationInput flag. With the flag set, an
    /// operation that has explicit fields hands the input to those fields instead of using it as
    /// its own operand, as FormatOperationAdd does.
    /// </summary>
    protected bool mInputAsSubcolumnsInput = false;
    /// <summary>
    /// "value" runs the chain once on the whole string; any other value runs it separately on each
    /// character.
    /// </summary>
    protected string mApplyTo = "value";

    
    public Format() {
    }

    public Format(string pId) {
        mId = pId;
    }

    public int size() {
        if (mOperations == null) {
            return 0;
        }
        return ListX.size(mOperations);
    }

    /// <summary>
    /// Reads the id (mandatory), apply-to, formatter and input-as-subcolumns-input attributes, then
    /// turns the recognised child elements into operations in document order. The boolean's default
    /// is the field's current value, so a fresh Format gets false. What happens when id is missing
    /// is up to XMLTags.readAttribute; this method always returns true.
    /// </summary>
    public bool loadDescription(XmlNode pXML, IDictionary<string,Format> pFormats, XmlNode pRoot) {
        mId = XMLTags.readAttribute(pXML, "format", "id", null, XMLTags.Presence.MANDATORY);
        mApplyTo = XMLTags.readAttribute(pXML, "format", "apply-to", "value", XMLTags.Presence.OPTIONAL);
        mFormatter = XMLTags.readAttribute(pXML, "format", "formatter", null, XMLTags.Presence.OPTIONAL);
        mInputAsSubcolumnsInput = XMLTags.readAttributeAsBoolean(pXML, "format", "input-as-subcolumns-input", mInputAsSubcolumnsInput, XMLTags.Presence.OPTIONAL);
        // Only these tag names become operations; any other child element is ignored.
        List<XmlNode> operations = XMLFactory.getChildrenByTagName(pXML, new string[] {"concat", "add", "increment", "substract", "decrement", "multiply", "divide", "remainder", "trunc", "divide_trunc", "divide_round", "round", "shift", "pad", "trim", "prefix", "suffix", "postfix", "sum", "max", "min", "replace", "case", "uppercase", "lowercase", "capitalize", "loopindex", "script"});
        // Buffer of consecutive case elements. Children case, case, add, case become three
        // operations: a switch over the first two cases, the add, then a switch over the last
        // case.
        IList<XmlNode> cases = new List<XmlNode>();
        foreach (XmlNode operationXML in operations) {
            if (operationXML.Name.Equals("case")) {
                cases.Add(operationXML);
            }
            else {
                // A non-case element closes the current run of cases, so the switch is added
                // before this element's operation and keeps its place in the order.
                if (cases.Count > 0) {
                    FormatOperation operationCase = FormatOperationSwitch.createAndLoadDescription(cases, pFormats, pRoot);
                    if (operationCase != null) {
                        addOperation(operationCase);
                    }
                    // Cleared so the next run of cases builds a new switch instead of extending
                    // this one.
                    cases.Clear();
                }
                FormatOperation operation = FormatOperation.createAndLoadDescription(operationXML, pFormats, pRoot);
                // A tag the factory does not know (the names above match in any case) gives null,
                // which is not added.
                if (operation != null) {
                    addOperation(operation);
                }
            }
        }
        // Cases at the end of the children have no following element to close them, so the last
        // run is flushed here.
        if (cases.Count > 0) {
            FormatOperation lastOperationCase = FormatOperationSwitch.createAndLoadDescription(cases, pFormats, pRoot);
            if (lastOperationCase != null) {
                addOperation(lastOperationCase);
            }
            cases.Clear();
        }
        return true;
    }

    /// <summary>
    /// Appends to the chain; the order of calls is the order in which formatUnit runs the
    /// operations.
    /// </summary>
    public void addOperation(FormatOperation pOperation) {
        if (mOperations == null) {
            mOperations = new List<FormatOperation>();
        }
        mOperations.Add(pOperation);
    }

    public string getId() {
        return mId;
    }

    /// <summary>
    /// Converts o to a string (null stays null) and runs formatUnit. In per-character mode each
    /// character is formatted alone and the results are joined, so "ab" through an uppercase chain
    /// gives "A" + "B" = "AB"; a null unit result joins as nothing. In that mode null input returns
    /// null without running any operation, and an empty string also returns null because the loop
    /// never assigns modifiedString. In "value" mode null input is still handed to the operations.
    /// </summary>
    public virtual string format(object o, IDictionary<string, IList<object>> pDataSeries, int pIndex, int pOrderedIndex) {
        string input = null;
        if (o != null) {
            input = StringUtil.valueOf(o);
        }
        if (mApplyTo.Equals("value")) {
            input = formatUnit(input, pDataSeries, pIndex, pOrderedIndex, mInputAsSubcolumnsInput);
        }
        else {
            if (input != null) {
                int stringSize = input.Length;
                string modifiedString = null;
                for (int i = 0; i < stringSize; i++) {
                    modifiedString = ((modifiedString != null ? modifiedString : "") + formatUnit(StringUtil.valueOf(StringUtil.charAt(input, i)), pDataSeries, pIndex, pOrderedIndex, mInputAsSubcolumnsInput));
                }
                input = modifiedString;
            }
        }
        return input;
    }

    /// <summary>
    /// Threads input through each operation in turn, the output of one becoming the input of the
    /// next, then applies mFormatter. A FormatException from an operation is logged only when input
    /// is non-empty, and that step is skipped: input keeps its value from before the step and later
    /// operations still run.
    /// </summary>
    protected string formatUnit(object o, IDictionary<string, IList<object>> pDataSeries, int pIndex, int pOrderedIndex, bool pAsOperationsInput) {
        string input = null;
        if (o != null) {
            input = StringUtil.valueOf(o);
        }
        if (mOperations != null) {
            {
                IList<FormatOperation> operations = mOperations;
                for (int operationIndex = 0; operationIndex < operations.Count; operationIndex++) {
                    FormatOperation operation = operations[operationIndex];
                    try {
                        input = operation.apply(input, pDataSeries, pIndex, pOrderedIndex, pAsOperationsInput);
                    }
                    catch (System.FormatException exc) {
                        if (input != null && input.Length > 0) {
                            Log.err("input '" + input + "' cannot be converted to a valid number for operation " + operation.GetType());
                        }
                    }
                }
            }
        }
        // The formatter runs only on a non-null result. A pattern with a floating conversion (f,
        // e, E, g, G, a, A) gets the text parsed as decimal. One with d, o, x or X gets it parsed
        // as decimal and then turned into a BigInteger, which drops the fraction, so "12.7" is
        // passed as 12. Any other pattern gets the text itself.
        if (mFormatter != null && StringUtil.length(mFormatter) > 0 && input != null) {
            try {
                if (StringUtil.matches(mFormatter, "%([\\-#+ 0]+)?(\\d)?(\\.\\d)?[feEgGaA].*")) {
                    input = StringUtil.format(Locale.ENGLISH, mFormatter, System.Decimal.Parse(input, System.Globalization.CultureInfo.InvariantCulture));
                }
                else {
                    if (StringUtil.matches(mFormatter, ".*%([\\-#+ 0]+)?([\\d])?[doxX].*")) {
                        input = StringUtil.format(Locale.ENGLISH, mFormatter, new BigInteger(System.Decimal.Parse(input, System.Globalization.CultureInfo.InvariantCulture)));
                    }
                    else {
                        input = StringUtil.format(Locale.ENGLISH, mFormatter, input);
                    }
                }
            }
            catch (System.FormatException exc) {
                Log.err("Unable to format the data '" + input + "' with formatter value '" + mFormatter + "'");
            }
        }
        return input;
    }

    /// <summary>
    /// Reports whether the chain holds a FormatOperationLoopIndex, stopping at the first one found.
    /// </summary>
    public bool hasOperationLoopIndex() {
        bool dependency = false;
        if (mOperations != null) {
            {
                IList<FormatOperation> operations = mOperations;
                for (int operationIndex = 0; operationIndex < operations.Count; operationIndex++) {
                    FormatOperation operation = operations[operationIndex];
                    if (operation is FormatOperationLoopIndex) {
                        dependency = true;
                        break;
                    }
                }
            }
        }
        return dependency;
    }

    /// <summary>
    /// Collects the ids of every operation's fields, skipping null ids and duplicates and keeping
    /// first-seen order. Returns null, not an empty list, when no operation has any field; if
    /// fields exist but all their ids are null, the result is an empty list.
    /// </summary>
    public IList<string> getFields() {
        IList<string> fields = null;
        if (mOperations != null) {
            {
                IList<FormatOperation> operations = mOperations;
                for (int operationIndex = 0; operationIndex < operations.Count; operationIndex++) {
                    FormatOperation operation = operations[operationIndex];
                    if (operation.getFields() != null) {
                        {
                            IList<OutputField> operationFields = operation.getFields();
                            for (int fieldIndex = 0; fieldIndex < operationFields.Count; fieldIndex++) {
                                OutputField field = operationFields[fieldIndex];
                                if (fields == null) {
                                    fields = new List<string>();
                                }
                                string fieldId = field.getId();
                                if (fieldId != null && !ListX.contains(fields, fieldId)) {
                                    ListX.add(fields, fieldId);
                                }
                            }
                        }
                    }
                }
            }
        }
        return fields;
    }

    /// <summary>
    /// Builds a Format from an id alone. "hexadecimal_string" in any case gives a
    /// FormatHexadecimal, and null or empty gives null. Otherwise the id is tried
    /// case-insensitively as a whole keyword, then against prefixes, then as an operator character
    /// followed by a number; the first match supplies the single operation. An id that matches
    /// nothing still returns a Format with no operations, whose format returns the input's string
    /// value unchanged.
    /// </summary>
    public static Format createAutoFormat(string pFormatId) {
        if (StringUtil.equalsIgnoreCase(pFormatId, "hexadecimal_string")) {
            return new FormatHexadecimal();
        }
        Format format = null;
        if (pFormatId != null && StringUtil.length(pFormatId) > 0) {
            format = new Format(pFormatId);
            if (StringUtil.equalsIgnoreCase(pFormatId, "UC") || StringUtil.equalsIgnoreCase(pFormatId, "UpperCase")) {
                format.addOperation(new FormatOperationUppercase());
            }
            else {
                if (StringUtil.equalsIgnoreCase(pFormatId, "LC") || StringUtil.equalsIgnoreCase(pFormatId, "LowerCase")) {
                    format.addOperation(new FormatOperationLowercase());
                }
                else {
                    if (StringUtil.equalsIgnoreCase(pFormatId, "Capitalize")) {
                        format.addOperation(new FormatOperationCapitalize());
                    }
                    else {
                        if (StringUtil.equalsIgnoreCase(pFormatId, "LoopIndex")) {
                            format.addOperation(new FormatOperationLoopIndex());
                        }
                        else {
                            if (StringUtil.equalsIgnoreCase(pFormatId, "R") || StringUtil.equalsIgnoreCase(pFormatId, "Round")) {
                                format.addOperation(new FormatOperationRound());
                            }
                            else {
                                if (StringUtil.equalsIgnoreCase(pFormatId, "T") || StringUtil.equalsIgnoreCase(pFormatId, "Trunc")) {
                                    format.addOperation(new FormatOperationTrunc());
                                }
                                else {
                                    // Prefix forms need at least one character after the prefix:
                                    // length over 5 here, over 4 for Trim. "TrimL0" becomes a left
                                    // trim whose implicit field, with id "TrimL0_trim_tc", holds
                                    // "0".
                                    if (StringUtil.startsWith(StringUtil.toLowerCase(pFormatId), StringUtil.toLowerCase(FORMAT_TRIM_LEFT)) && StringUtil.length(pFormatId) > 5) {
                                        string implicitFieldValue = StringUtil.substring(pFormatId, 5);
                                        format.addOperation(new FormatOperationTrim().addAttribute("direction", "left").addImplicitField(pFormatId, "trim", implicitFieldValue));
                                    }
                                    else {
                                        if (StringUtil.toLowerCase(pFormatId).StartsWith(StringUtil.toLowerCase(FORMAT_TRIM_RIGHT))
                                         && StringUtil.length(pFormatId) > 5) {
                                            string implicitFieldValue = StringUtil.substring(pFormatId, 5);
                                            format.addOperation(new FormatOperationTrim().addAttribute("direction", "right").addImplicitField(pFormatId, "trim", implicitFieldValue));
                                        }
                                        else {
                                            if (StringUtil.toLowerCase(pFormatId).StartsWith(StringUtil.toLowerCase(FORMAT_TRIM))
                                             && StringUtil.length(pFormatId) > 4) {
                                                string implicitFieldValue = StringUtil.substring(pFormatId, 4);
                                                format.addOperation(new FormatOperationTrim().addAttribute("direction", "both").addImplicitField(pFormatId, "trim", implicitFieldValue));
                                            }
                                            else {
                                                // PadL and PadR take the characters between the
                                                // four-letter prefix and the last character as max,
                                                // and the last character as the pad field. "PadL5x"
                                                // gives max "5" and pad "x"; "PadL10_" gives max
                                                // "10" and pad "_".
                                                if (StringUtil.toLowerCase(pFormatId).StartsWith("padl") && StringUtil.length(pFormatId) > 5) {
                                                    string maxLength = StringUtil.substring(pFormatId, 4, StringUtil.length(pFormatId) - 1);
                                                    try {
                                                        // Parsed only to check that max is an integer, and
                                                        // the value is discarded. If the check fails the
                                                        // error is logged, no operation is added, and the
                                                        // Format is returned empty.
                                                        BigIntegerUtil.valueOf(maxLength);
                                                        string implicitFieldValue = StringUtil.substring(pFormatId, StringUtil.length(pFormatId) - 1);
                                                        format.addOperation(new FormatOperationPad().addAttribute("direction", "left").addAttribute("max", maxLength).addImplicitField(pFormatId, "pad", implicitFieldValue));
                                                    }
                                                    catch (System.FormatException exc) {
                                                        Log.err("Unable to automatically decode the format id '" + pFormatId + "' as an implicit format, as '" + maxLength + "' cannot be converted as an integer");
                                                    }
                                                }
                                                else {
                                                    if (StringUtil.startsWith(StringUtil.toLowerCase(pFormatId), "padr") && StringUtil.length(pFormatId) > 5) {
                                                        string maxLength = StringUtil.substring(pFormatId, 4, StringUtil.length(pFormatId) - 1);
                                                        try {
                                                            BigIntegerUtil.valueOf(maxLength);
                                                            string implicitFieldValue = StringUtil.substring(pFormatId, StringUtil.length(pFormatId) - 1);
                                                            format.addOperation(new FormatOperationPad().addAttribute("direction", "right").addAttribute("max", maxLength).addImplicitField(pFormatId, "pad", implicitFieldValue));
                                                        }
                                                        catch (System.FormatException exc) {
                                                            Log.err("Unable to automatically decode the format id '" + pFormatId + "' as an implicit format, as '" + maxLength + "' cannot be converted as an integer");
                                                        }
                                                    }
                                                    else {
                                                        // Everything after the six-letter prefix becomes the
                                                        // operand, so "suffix_kg" gives the field value
                                                        // "_kg"; prefix ids are read the same way.
                                                        if (StringUtil.startsWith(StringUtil.toLowerCase(pFormatId), "suffix") && StringUtil.length(pFormatId) > 6) {
                                                            string implicitFieldValue = StringUtil.substring(pFormatId, 6);
                                                            format.addOperation(new FormatOperationSuffix().addImplicitField(pFormatId, "suffix", implicitFieldValue));
                                                        }
                                                        else {
                                                            if (StringUtil.startsWith(StringUtil.toLowerCase(pFormatId), "prefix") && StringUtil.length(pFormatId) > 6) {
                                                                string implicitFieldValue = StringUtil.substring(pFormatId, 6);
                                                                format.addOperation(new FormatOperationPrefix().addImplicitField(pFormatId, "prefix", implicitFieldValue));
                                                            }
                                                            else {
                                                                // Last form: the first character picks an arithmetic
                                                                // operation and the rest must parse as a decimal.
                                                                // "*2" gives a multiply operation with field value
                                                                // "2", and "-5" a substract with "5". "d" and "D"
                                                                // differ only by case, giving divide_trunc and
                                                                // divide_round. An id of one character never gets
                                                                // here and yields an empty Format with no log.
                                                                if (StringUtil.length(pFormatId) > 1) {
                                                                    string charOperation = StringUtil.substring(pFormatId, 0, 1);
                                                                    string operationValue = StringUtil.substring(pFormatId, 1);
                                                                    System.Exception parseError = null;
                                                                    try {
                                                                        // Parsed only to validate the operand; the field
                                                                        // keeps the original text, not the parsed decimal.
                                                                        System.Decimal.Parse(operationValue, System.Globalization.CultureInfo.InvariantCulture);
                                                                        switch (charOperation) {
                                                                            case "*":
                                                                                format.addOperation(new FormatOperationMultiply().addImplicitField(pFormatId, "multiply", operationValue));
                                                                                break;
                                                                            case "/":
                                                                                format.addOperation(new FormatOperationDivide().addImplicitField(pFormatId, "divide", operationValue));
                                                                                break;
                                                                            case "d":
                                                                                format.addOperation(new FormatOperationDivideTrunc().addImplicitField(pFormatId, "divide_trunc", operationValue));
                                                                                break;
                                                                            case "D":
                                                                                format.addOperation(new FormatOperationDivideRound().addImplicitField(pFormatId, "divide_round", operationValue));
                                                                                break;
                                                                            case "-":
                                                                                format.addOperation(new FormatOperationSubstract().addImplicitField(pFormatId, "substract", operationValue));
                                                                                break;
                                                                            case "+":
                                                                                format.addOperation(new FormatOperationAdd().addImplicitField(pFormatId, "add", operationValue));
                                                                                break;
                                                                            case "%":
                                                                                format.addOperation(new FormatOperationRemainder().addImplicitField(pFormatId, "remainder", operationValue));
                                                                                break;
                                                                            case ">":
                                                                                format.addOperation(new FormatOperationShift().addImplicitField(pFormatId, "shift", operationValue));
                                                                                break;
                                                                        }
                                                                    }
                                                                    catch (System.FormatException ex) {
                                                                        parseError = ex;
                                                                    }
                                                                    // size() is still 0 when no arithmetic operation was
                                                                    // added, either because the rest failed to parse or
                                                                    // because the first character is not one of the
                                                                    // listed operators. The id is then tried as a script
                                                                    // before any error is logged.
                                                                    if (format.size() <= 0) {
                                                                        if (FormatOperationScript.isScript(pFormatId)) {
                                                                            format.addOperation(new FormatOperationScript().addImplicitField(pFormatId, "script", pFormatId));
                                                                        }
                                                                        else {
                                                                            if (parseError != null) {
                                                                                Log.err("Unable to automatically decode the format id '" + pFormatId + "' as an implicit format, as '" + operationValue + "' cannot be converted as a number");
                                                                                Log.err(parseError.Message);
                                                                            }
                                                                            else {
                                                                                Log.err("Unable to automatically decode the format id '" + pFormatId + "' as an implicit format");
                                                                            }
                                                                            // The hint is printed whenever "trim" appears
                                                                            // anywhere in the id; for example, a bare "Trim"
                                                                            // fails every earlier test and ends up here.
                                                                            if (StringUtil.toLowerCase(pFormatId).Contains(StringUtil.toLowerCase(FORMAT_TRIM))) {
                                                                                Log.err("Are you trying to use Trim, TrimL or TrimR instead?");
                                                                            }
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        // Logged for every non-null result, including one that has no operations.
        if (format != null) {
            Log.trace("format call is implicitely defining the format itself");
        }
        return format;
    }
}
}
