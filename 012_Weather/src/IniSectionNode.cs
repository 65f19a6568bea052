/*
 * Holds one INI section as optional leading text lines, a section name and its keys, and turns
 * them back into text. ToString emits the Text lines first, then the bracketed name, then each key
 * node's own string, joined with the platform newline.
 */
using System;
using System.Collections.Generic;

namespace Weather {
    public class IniSectionNode {
        public string[] Text;
        public string Name;
        public Dictionary<string, IniKeyNode> KeyDictionary;

        public IniSectionNode(string name) {
            this.Name = name;
            this.KeyDictionary = new Dictionary<string, IniKeyNode>();
        }

        public IniSectionNode(string[] text, string name) {
            this.Text = text;
            this.Name = name;
            this.KeyDictionary = new Dictionary<string, IniKeyNode>();
        }

        public override string ToString() {
            List<string> strings = new List<string>();
            // Text is null when the name-only constructor was used, so that case adds no leading
            // lines.
            if(this.Text != null)
                strings.AddRange(this.Text);
            strings.Add(string.Format("[{0}]", this.Name));

            foreach(var item in this.KeyDictionary) {
                strings.Add(item.Value.ToString());
            }

            return string.Join(Environment.NewLine, strings.ToArray());
        }
    }
}
