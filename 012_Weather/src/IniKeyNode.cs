/*
 * One key=value entry of an ini file, kept with the lines that come before it in Text (null for
 * none); ToString writes those lines and then Key=Value, separated by Environment.NewLine.
 */
using System;
using System.Collections.Generic;

namespace Weather {
    public class IniKeyNode {
        public string[] Text;
        public string Key;
        public string Value;

        public IniKeyNode(string[] text, string key, string value) {
            this.Text = text;
            this.Key = key;
            this.Value = value;
        }

        public override string ToString() {
            List<string> strings = new List<string>();
            if(this.Text != null)
                strings.AddRange(this.Text);
            strings.Add(string.Format("{0}={1}", this.Key, this.Value));

            return string.Join(Environment.NewLine, strings.ToArray());
        }
    }
}
