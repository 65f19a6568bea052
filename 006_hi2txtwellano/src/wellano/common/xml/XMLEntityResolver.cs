/*
 * Supplies the DTD when XmlReader asks for an external entity. A local file is opened when
 * dtdLocation is set and its file name appears in the requested URI path; otherwise, DTD text that
 * has been set is served as UTF-8. Only when neither applies does the base XmlUrlResolver fetch
 * the URI. The setters return this so XMLFactory can chain them.
 */
using System;
using System.IO;
using hi2txt.wellano.common.xml;
using hi2txt.java.lang;
using System.Xml;

namespace hi2txt.wellano.common.xml {
    class XMLEntityResolver : XmlUrlResolver {
        private String dtdLocation;
        private String dtdContent;

        public XMLEntityResolver() : base () {
        }

        public XMLEntityResolver setDTDLocation(String dtdLocation) {
            this.dtdLocation = dtdLocation;
            return this;
        }

        public XMLEntityResolver setDTDContent(String dtdContent) {
            this.dtdContent = dtdContent;
            return this;
        }

        public override Object GetEntity(System.Uri absoluteUri, String role, Type ofObjectToReturn) {
            if (dtdLocation != null && absoluteUri.AbsolutePath.Contains(new FileInfo(dtdLocation).Name)) {
                return File.Open(dtdLocation, FileMode.Open);
            } else if (dtdContent != null && StringUtil.length(dtdContent) > 0) {
                return new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(dtdContent));
            }

            return base.GetEntity(absoluteUri, role, ofObjectToReturn);
        }
    }
}
