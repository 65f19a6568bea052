/*
 * An XmlDocument under a second name, plus the node name as an extension method on any XmlNode.
 */
using System;
using System.Xml;

namespace hi2txt.org.w3c.dom {
    public class Document : XmlDocument {
    }

    public static class XmlNodeExtensions {
        public static String getNodeName(this XmlNode node) {
            return node.Name;
        }
    }
}
