/*
 * Base class for the steps of a Format. Each subclass implements apply and shares a string
 * attribute map and an ordered list of OutputField operands. createAndLoadDescription maps an XML
 * tag name to a subclass and loads its attributes and operands, while Format.createAutoFormat
 * builds the same subclasses directly through addAttribute and addImplicitField. Operands are
 * explicit when they come from field, column or txt children, and implicit when they come from
 * element text or an id suffix.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using System.Linq;
using hi2txt.java.lang;
using hi2txt.java.util;
using hi2txt.langx.math;
using hi2txt.langx.util;
using hi2txt.wellano.common.utils;
using hi2txt.wellano.common.xml;

namespace hi2txt.wellano.hi2txt.model.format
{
public abstract class FormatOperation
{
    /// <summary>
    /// Every XML attribute is copied here; the map is created on first use, and a later
    /// addAttribute with the same name overwrites the earlier value.
    /// </summary>
    protected IDictionary<string,string> mAttributes = null;
    /// <summary>
    /// Operand fields in load order; null until the first one is added.
    /// </summary>
    protected IList<OutputField> mFields = null;
    
	/**
	*	STATIC CLASSES AND METHODS AND VARIABLES
	*/

    public const decimal DECIMAL_NULL = (-1234.4321m);
    
    /// <summary>
    /// Returns the transformed text. As FormatOperationAdd uses it, inputAsOperationInput set with
    /// explicit fields means the input is passed to each field rather than used as the starting
    /// operand.
    /// </summary>
    public abstract string apply(string input, IDictionary<string,IList<object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput);

    public FormatOperation() {
    }

    /// <summary>
    /// Matches the tag name exactly and case-sensitively. postfix, increment and decrement are
    /// aliases for suffix, add and substract. Any other name, including case, returns null without
    /// loading. The tag name is also the parent id, so &lt;add&gt;5&lt;/add&gt; gets an implicit
    /// field named "add_add_tc".
    /// </summary>
    public static FormatOperation createAndLoadDescription(XmlNode pXML, IDictionary<string,Format> pFormats, XmlNode pRoot) {
        FormatOperation operation = null;
        switch (pXML.Name) {
            case "concat":
                operation = new FormatOperationConcat();
                break;
            case "divide":
                operation = new FormatOperationDivide();
                break;
            case "multiply":
                operation = new FormatOperationMultiply();
                break;
            case "pad":
                operation = new FormatOperationPad();
                break;
            case "trim":
                operation = new FormatOperationTrim();
                break;
            case "prefix":
                operation = new FormatOperationPrefix();
                break;
            case "postfix":
            case "suffix":
                operation = new FormatOperationSuffix();
                break;
            case "add":
            case "increment":
                operation = new FormatOperationAdd();
                break;
            case "sum":
                operation = new FormatOperationSum();
                break;
            case "decrement":
            case "substract":
                operation = new FormatOperationSubstract();
                break;
            case "max":
                operation = new FormatOperationMax();
                break;
            case "min":
                operation = new FormatOperationMin();
                break;
            case "trunc":
                operation = new FormatOperationTrunc();
                break;
            case "divide_trunc":
                operation = new FormatOperationDivideTrunc();
                break;
            case "divide_round":
                operation = new FormatOperationDivideRound();
                break;
            case "round":
                operation = new FormatOperationRound();
                break;
            case "remainder":
                operation = new FormatOperationRemainder();
                break;
            case "replace":
                operation = new FormatOperationReplace();
                break;
            case "shift":
                operation = new FormatOperationShift();
                break;
            case "uppercase":
                operation = new FormatOperationUppercase();
                break;
            case "lowercase":
                operation = new FormatOperationLowercase();
                break;
            case "capitalize":
                operation = new FormatOperationCapitalize();
                break;
            case "loopindex":
                operation = new FormatOperationLoopIndex();
                break;
            case "script":
                operation = new FormatOperationScript();
                break;
        }
        if (operation != null) {
            operation.loadDescription(pXML, pFormats, pXML.Name, pRoot);
        }
        return operation;
    }

    /// <summary>
    /// Returns this so that calls can be chained, as createAutoFormat does.
    /// </summary>
    public FormatOperation addAttribute(string name, string value) {
        if (mAttributes == null) {
            mAttributes = new Dictionary<string,string>();
        }
        mAttributes[name] = value;
        return this;
    }

    /// <summary>
    /// Copies every attribute, then reads field, column and txt children as explicit operands. With
    /// no such child, the element's text becomes one implicit operand, which addImplicitField drops
    /// when empty. Always returns true.
    /// </summary>
    public bool loadDescription(XmlNode pXML, IDictionary<string,Format> pFormats, string pParentId, XmlNode pRoot) {
        XmlAttributeCollection attributes = pXML.Attributes;
        for (int attributeIndex = 0;attributeIndex < attributes.Count;attributeIndex++) {
            XmlNode anAttribute = attributes[attributeIndex];
            addAttribute(anAttribute.Name, anAttribute.Value);
        }
        List<XmlNode> fields = XMLFactory.getChildrenByTagName(pXML, new string[] {"field", "column", "txt"});
        if (fields.Count == 0) {
            addImplicitField(pParentId, pXML.Name, pXML.InnerText);
        }
        foreach (XmlNode fieldXML in fields) {
            OutputField field = new OutputField().loadDescription(fieldXML, pFormats, pRoot);
            if (mFields == null) {
                mFields = new List<OutputField>();
            }
            mFields.Add(field);
        }
        return true;
    }

    /// <summary>
    /// The field id is parent_operation_tc. A null or empty value adds no field at all, unlike the
    /// two-argument overload.
    /// </summary>
    public FormatOperation addImplicitField(string parent, string operation, string value) {
        if (value != null && value.Length > 0) {
            OutputField field = new OutputField((parent + "_" + operation + "_tc"), value);
            if (mFields == null) {
                mFields = new List<OutputField>();
            }
            mFields.Add(field);
        }
        return this;
    }

    /// <summary>
    /// Always adds a field, with a null value.
    /// </summary>
    public FormatOperation addImplicitField(string parent, string operation) {
        OutputField field = new OutputField((parent + "_" + operation + "_tc"), null);
        if (mFields == null) {
            mFields = new List<OutputField>();
        }
        mFields.Add(field);
        return this;
    }

    /// <summary>
    /// Returns "" rather than null for a missing attribute, so callers need no null check.
    /// </summary>
    public string getAttribute(string pId) {
        string value = null;
        if (mAttributes != null) {
            value = MapUtil.get(mAttributes, pId);
        }
        if (value != null) {
            return value;
        }
        return "";
    }

    /// <summary>
    /// A missing or empty attribute gives 0; one that does not parse is logged and also gives 0.
    /// </summary>
    public int getAttributeAsInteger(string pId) {
        int value = 0;
        string sValue = getAttribute(pId);
        if (sValue != null && !StringUtil.isEmpty(sValue)) {
            try {
                value = IntegerUtil.valueOf(sValue);
            }
            catch (System.FormatException exc) {
                Log.err(pId + " '" + sValue + "' cannot be converted into a valid integer");
            }
        }
        return value;
    }

    /// <summary>
    /// False when the field list was never created; true when every field is implicit, which
    /// includes an empty list.
    /// </summary>
    public bool hasOnlyImplicitFields() {
        bool singleImplicitField = true;
        if (mFields != null) {
            {
                IList<OutputField> fields = mFields;
                for (int fieldIndex = 0; fieldIndex < fields.Count; fieldIndex++) {
                    OutputField field = fields[fieldIndex];
                    if (!field.isImplicitField()) {
                        singleImplicitField = false;
                        break;
                    }
                }
            }
        }
        else {
            singleImplicitField = false;
        }
        return singleImplicitField;
    }

    /// <summary>
    /// True when any field is explicit; hasExplicitFields gives the same answer.
    /// </summary>
    public bool hasNonImplicitFields() {
        bool nonImplicitField = false;
        if (mFields != null) {
            {
                IList<OutputField> fields = mFields;
                for (int fieldIndex = 0; fieldIndex < fields.Count; fieldIndex++) {
                    OutputField field = fields[fieldIndex];
                    if (!field.isImplicitField()) {
                        nonImplicitField = true;
                        break;
                    }
                }
            }
        }
        return nonImplicitField;
    }

    public bool hasExplicitFields() {
        return hasNonImplicitFields();
    }

    public IList<OutputField> getFields() {
        return mFields;
    }

    /// <summary>
    /// Trims the ends, then drops control characters anywhere in the string, so " 4\t5 " becomes
    /// "45".
    /// </summary>
    public static string cleanForNumericTarget(string str) {
        if (str == null)
         {
            return null;
        }
        return new string( str.Trim().Where(c => !char.IsControl(c)).ToArray());
    }

}
}
