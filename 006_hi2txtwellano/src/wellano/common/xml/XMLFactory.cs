/*
 * DOM helpers that look up direct child elements by tag name ignoring case, read attributes, and
 * parse a file or a string into a Document. The loaders drop comments and turn on DTD parsing and
 * validation only when pValidation is set. They hand XmlReader an XMLEntityResolver, so the DTD
 * comes from an alternate file path or from text supplied by the caller.
 */
using System;
using System.Collections.Generic;
using System.IO;
using hi2txt.wellano.common.xml;
using System.Xml;
using hi2txt.java.lang;
using hi2txt.org.w3c.dom;

namespace hi2txt.wellano.common.xml {
    public static class XMLFactory {
        /// <summary>
        /// Adds a child once for each name it matches, so a name repeated in names adds the child
        /// twice; results keep document order and only direct children are checked.
        /// </summary>
        public static List<XmlNode> getChildrenByTagName(XmlNode pNode, params String[] names) {
            List<XmlNode> lReturnValue = new List<XmlNode>();

            if (pNode != null) {
                for (XmlNode lChild = pNode.FirstChild; lChild != null; lChild = lChild.NextSibling) {
                    if (System.Xml.XmlNodeType.Element.Equals(lChild.NodeType)) {
                        for (int i = 0; i < names.Length; i++) {
                            if (StringUtil.equalsIgnoreCase(names[i], lChild.Name)) {
                                lReturnValue.Add(lChild);
                            }
                        }
                    }
                }
            }
            return lReturnValue;
        }

        /// <summary>
        /// A call with a single string binds here rather than to the params overload, because C#
        /// prefers the normal form; nested elements are not searched.
        /// </summary>
        public static List<XmlNode> getChildrenByTagName(XmlNode pNode, String name) {
            List<XmlNode> lReturnValue = new List<XmlNode>();

            if (pNode != null) {
                for (XmlNode lChild = pNode.FirstChild; lChild != null; lChild = lChild.NextSibling) {
                    if (System.Xml.XmlNodeType.Element.Equals(lChild.NodeType) && StringUtil.equalsIgnoreCase(name, lChild.Name)) {
                        lReturnValue.Add(lChild);
                    }
                }
            }
            return lReturnValue;
        }

        /// <summary>
        /// Returns the first direct child element whose name matches, ignoring case, or null for a
        /// null node or no match.
        /// </summary>
        public static XmlNode getChildByTagName(XmlNode pNode, String pNodeName) {
            if (pNode != null) {
                for (XmlNode lChild = pNode.FirstChild; lChild != null; lChild = lChild.NextSibling) {
                    if (System.Xml.XmlNodeType.Element.Equals(lChild.NodeType) && StringUtil.equalsIgnoreCase(pNodeName, lChild.Name)) {
                        return lChild;
                    }

                }
            }
            return null;
        }

        /// <summary>
        /// Null tells a missing attribute apart from one set to an empty string, which GetAttribute
        /// alone would also return as empty.
        /// </summary>
        public static String getAttributeN(XmlNode pNode, String pAttributeName) {
            String lValue = null;
            if (pNode != null && pNode is System.Xml.XmlElement) {
                XmlElement lElement = (XmlElement)pNode;
                if (lElement.HasAttribute(pAttributeName)) {
                    lValue = lElement.GetAttribute(pAttributeName);
                }
            }
            return lValue;
        }

        public static Document getDocument(FileInfo pFile, bool pValidation, String pAlternateDTDLocation) {
            Document lReturnValue = null;

            if (pFile != null) {
                XmlReaderSettings lSettings = new XmlReaderSettings();
                lSettings.IgnoreComments = true;
                // With validation off, Prohibit makes XmlReader throw on any DOCTYPE, so a file
                // that declares a DTD loads only with pValidation true.
                lSettings.DtdProcessing = pValidation ? DtdProcessing.Parse : DtdProcessing.Prohibit;
                lSettings.ValidationType = pValidation ? System.Xml.ValidationType.DTD : System.Xml.ValidationType.None;
                lSettings.XmlResolver = new XMLEntityResolver().setDTDLocation(pAlternateDTDLocation);
                // The using block disposes the reader after Load, even though the method returns
                // from inside it.
                using (XmlReader lReader = XmlReader.Create(pFile.FullName, lSettings)) {
                    Document lDocument = new Document();
                    lDocument.Load(lReader);

                    return lDocument;
                }
            }
            return lReturnValue;
        }

        public static Document getDocument(String pFileContent, bool pValidation, String pDTDContent) {
            Document lReturnValue = null;

            // Null or empty content yields null without any parsing.
            if (pFileContent != null && StringUtil.length(pFileContent) > 0) {
                XmlReaderSettings lSettings = new XmlReaderSettings();
                lSettings.IgnoreComments = true;
                lSettings.DtdProcessing = pValidation ? DtdProcessing.Parse : DtdProcessing.Prohibit;
                lSettings.ValidationType = pValidation ? System.Xml.ValidationType.DTD : System.Xml.ValidationType.None;
                lSettings.XmlResolver = new XMLEntityResolver().setDTDContent(pDTDContent);

                StringReader lStringReader = new StringReader(pFileContent);
                XmlReader lReader = XmlReader.Create(lStringReader, lSettings);
                Document lDocument = new Document();
                lDocument.Load(lReader);
                lStringReader.Dispose();

                return lDocument;
            }
            return lReturnValue;
        }

        public static XmlNode XPath_getNode(XmlNode pNode, String pExpression) {
            return pNode.SelectSingleNode(pExpression);
        }
    }
}
