/*
 * Parses an ini file into an ordered list of sections, each holding its keys. Every line that is
 * neither a header nor a key is kept as text attached to the next section or key, or to the end of
 * the file, so Flush writes the file back in the same order with its comments. Reading goes
 * through FindSection and then IniSectionNode.Find, both case-insensitive and both taking the
 * first match. Write and TryDeleteKey change the in-memory list and then call Flush, which
 * rewrites the whole file. Typed values go through StringTools.FromString when read and a
 * TypeDescriptor converter when written.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Dorsarix.Tools
{
    /// <summary>
    /// One key of an ini section, with the comment lines above it.
    /// </summary>
    public class IniKeyNode
    {
        /// <summary>
        /// Lines kept above the key and written back before it; null when the key was added by
        /// Write.
        /// </summary>
        public string[] Text;
        public string Key;
        public string Value;

        public IniKeyNode(string[] text, string key, string value)
        {
            this.Text = text;
            this.Key = key;
            this.Value = value;
        }

        public override string ToString()
        {
            List<string> strings = new List<string>();
            if (this.Text != null)
                strings.AddRange(this.Text);
            // Written as Key=Value with no spaces, so spaces around '=' in the read file are not
            // kept.
            strings.Add(string.Format("{0}={1}", this.Key, this.Value));
            return string.Join(Environment.NewLine, strings.ToArray());
        }
    }

    public class IniKeyNodeList : List<IniKeyNode>
    {
    }

    /// <summary>
    /// An ini file held in memory. Section and key names are case-insensitive. Read gives null for
    /// a missing key and "" for an empty one. Every change is written to the disk at once. Arrays
    /// are stored joined with '|'; other values are converted with the invariant culture.
    /// </summary>
    public class IniFile : IDisposable
    {
        private class IniSectionNode
        {
            public string[] Text;
            public string Name;
            public List<IniKeyNode> KeyList = new List<IniKeyNode>();

            public IniKeyNode Find(string key) => KeyList.Find(node => string.Equals(node.Key, key, StringComparison.OrdinalIgnoreCase));

            public override string ToString()
            {
                List<string> strings = new List<string>();
                if (this.Text != null)
                    strings.AddRange(this.Text);
                // An empty name marks the section of keys found before any header. It is written
                // without a header line, so those keys stay at the top.
                if (this.Name.Length > 0)
                    strings.Add(string.Format("[{0}]", this.Name));
                foreach (IniKeyNode node in this.KeyList)
                    strings.Add(node.ToString());
                return string.Join(Environment.NewLine, strings.ToArray());
            }
        }

        private readonly string m_fileName;
        private readonly Encoding m_encoding;
        private List<IniSectionNode> m_sectionList;
        /// <summary>
        /// Lines after the last header or key, written at the end of the file.
        /// </summary>
        private string[] m_endText;

        /// <summary>
        /// Defaults to UTF-8 without a byte order mark.
        /// </summary>
        public IniFile(string fileName) : this(fileName, new UTF8Encoding(false))
        {
        }

        public IniFile(string fileName, Encoding encoding)
        {
            m_fileName = fileName;
            m_encoding = encoding;
            Reload();
        }

        /// <summary>
        /// Reads the file again; a missing file reads as empty.
        /// </summary>
        public void Reload()
        {
            m_sectionList = new List<IniSectionNode>();
            List<string> text = new List<string>();
            IniSectionNode section = null;
            string[] lines = File.Exists(m_fileName) ? File.ReadAllLines(m_fileName, m_encoding) : new string[0];
            foreach (string line in lines)
            {
                // Tests run on the trimmed line, but a text line is kept untrimmed.
                string trimmed = line.Trim();
                int equals = trimmed.IndexOf('=');
                // A header such as "[ Video ]" gives the section Video. A repeated name adds a
                // second section, and lookups find only the first.
                if (trimmed.StartsWith("[") && trimmed.EndsWith("]"))
                {
                    section = new IniSectionNode { Text = text.ToArray(), Name = trimmed.Substring(1, trimmed.Length - 2).Trim() };
                    m_sectionList.Add(section);
                }
                else if (equals > 0 && !trimmed.StartsWith(";") && !trimmed.StartsWith("#"))
                {
                    // A key that comes before any header goes into an unnamed section created for
                    // it.
                    if (section == null)
                    {
                        section = new IniSectionNode { Name = string.Empty };
                        m_sectionList.Add(section);
                    }
                    // Splits at the first '=', so "Size = 4=2" gives key Size and value 4=2. A
                    // line whose '=' is at index 0, or that starts with ';' or '#', goes to the
                    // text branch instead.
                    section.KeyList.Add(new IniKeyNode(text.ToArray(), trimmed.Substring(0, equals).Trim(), trimmed.Substring(equals + 1).Trim()));
                }
                else
                {
                    // Comments, blank lines and any other lines are gathered until the next header
                    // or key takes them.
                    text.Add(line);
                    continue;
                }
                // The gathered lines now belong to the header or key just added.
                text.Clear();
            }
            m_endText = text.ToArray();
        }

        public void Flush()
        {
            List<string> lines = m_sectionList.Select(section => section.ToString()).ToList();
            lines.AddRange(m_endText);
            // Rewrites the whole file: sections in list order, then the end text, then a final
            // newline.
            File.WriteAllText(m_fileName, string.Join(Environment.NewLine, lines.ToArray()) + Environment.NewLine, m_encoding);
        }

        /// <summary>
        /// Holds no handle, because Reload reads the file whole and Flush writes every change at
        /// once, so there is nothing to release.
        /// </summary>
        public void Dispose()
        {
        }

        private IniSectionNode FindSection(string section) => m_sectionList.Find(node => string.Equals(node.Name, section, StringComparison.OrdinalIgnoreCase));

        /// <summary>
        /// Leaves out the unnamed section holding keys that come before any header.
        /// </summary>
        public List<string> GetSectionList() => m_sectionList.Where(section => section.Name.Length > 0).Select(section => section.Name).ToList();

        /// <summary>
        /// Null when the section or the key is missing.
        /// </summary>
        public string Read(string section, string key) => FindSection(section)?.Find(key)?.Value;

        public string Read(string section, string key, string defaultValue) => Read(section, key) ?? defaultValue;

        /// <summary>
        /// The default is default(T), for example 0 for int.
        /// </summary>
        public T Read<T>(string section, string key) => Read(section, key, default(T));

        /// <summary>
        /// The default comes back when the key is missing or its value does not convert to T.
        /// </summary>
        public T Read<T>(string section, string key, T defaultValue)
        {
            string value = Read(section, key);
            return value == null ? defaultValue : StringTools.FromString(value, defaultValue);
        }

        public T[] ReadArray<T>(string section, string key, T[] defaultValue)
        {
            string value = Read(section, key);
            if (value == null)
            {
                return defaultValue;
            }
            // An empty value gives an empty array. Otherwise "1|2|3" read as int gives {1, 2, 3}.
            return value.Length == 0 ? new T[0] : value.Split('|').Select(item => StringTools.FromString<T>(item)).ToArray();
        }

        /// <summary>
        /// Sets the key, adding the section and key when they are missing; a null value deletes the key.
        /// </summary>
        public void Write(string section, string key, string value)
        {
            // Deletion goes through TryDeleteKey, which writes the file only when the key existed.
            if (value == null)
            {
                TryDeleteKey(section, key);
                return;
            }
            IniSectionNode sectionNode = FindSection(section);
            if (sectionNode == null)
            {
                // A new section goes at the end of the file under the name as given. An existing
                // section keeps its own case, since lookup ignores case.
                sectionNode = new IniSectionNode { Name = section };
                m_sectionList.Add(sectionNode);
            }
            IniKeyNode keyNode = sectionNode.Find(key);
            if (keyNode == null)
            {
                // A new key is appended to the end of its section with no comment lines.
                sectionNode.KeyList.Add(new IniKeyNode(null, key, value));
            }
            else if (keyNode.Value == value)
            {
                // An unchanged value returns before Flush, so the file is not rewritten.
                return;
            }
            else
            {
                keyNode.Value = value;
            }
            Flush();
        }

        public void Write<T>(string section, string key, T value) => Write(section, key, ToString(value));

        /// <summary>
        /// A null array is written as an empty value, which ReadArray reads back as an empty array;
        /// {1, 2, 3} is written as 1|2|3.
        /// </summary>
        public void WriteArray<T>(string section, string key, T[] values) => Write(section, key, string.Join("|", (values ?? new T[0]).Select(ToString).ToArray()));

        /// <summary>
        /// Uses the invariant culture, so 1.5 is written as 1.5 whatever the system culture is.
        /// </summary>
        private static string ToString<T>(T value) => TypeDescriptor.GetConverter(typeof(T)).ConvertToString(null, CultureInfo.InvariantCulture, value);

        public bool TryDeleteKey(string section, string key)
        {
            IniSectionNode sectionNode = FindSection(section);
            IniKeyNode keyNode = sectionNode?.Find(key);
            if (keyNode == null)
            {
                // With a missing section or key nothing changes and the file is not written.
                return false;
            }
            sectionNode.KeyList.Remove(keyNode);
            Flush();
            return true;
        }

        /// <summary>
        /// The key names of a section, in a new list that is empty when the section is missing.
        /// </summary>
        public bool TryGetKeyList(string section, ref List<string> keyList)
        {
            IniSectionNode sectionNode = FindSection(section);
            keyList = sectionNode == null ? new List<string>() : sectionNode.KeyList.Select(node => node.Key).ToList();
            return sectionNode != null;
        }

        /// <summary>
        /// Copies of the keys of a section, so the list stays as it was when the section changes.
        /// </summary>
        public bool TryGetKeyList(string section, ref List<IniKeyNode> keyList)
        {
            IniKeyNodeList nodeList;
            // IniKeyNodeList derives from List<IniKeyNode>, so the list from the out overload can
            // be handed back through this ref parameter.
            bool found = TryGetKeyList(section, out nodeList);
            keyList = nodeList;
            return found;
        }

        public bool TryGetKeyList(string section, out IniKeyNodeList keyList)
        {
            IniSectionNode sectionNode = FindSection(section);
            keyList = new IniKeyNodeList();
            if (sectionNode == null)
            {
                return false;
            }
            // Creates new nodes, so later writes to this file leave the returned list unchanged.
            // The Text arrays are the same arrays the file's nodes hold.
            keyList.AddRange(sectionNode.KeyList.Select(node => new IniKeyNode(node.Text, node.Key, node.Value)));
            return true;
        }
    }
}
