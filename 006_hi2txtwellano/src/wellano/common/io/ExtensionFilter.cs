/*
 * Keeps the extension string passed to the constructor and returns it unchanged from get.
 */
using System;
using hi2txt.wellano.common.io;

namespace hi2txt.wellano.common.io {
    public class ExtensionFilter {
        private String extension;

        public ExtensionFilter(String str) {
            extension = str;
        }

        public String @get() {
            return extension;
        }
    }
}
