/*
 * Loads CustomMenu.ini from the configuration folder into a list of entries, renumbers the
 * emulator references held by type-1 entries, and writes those entries back on Dispose. Every key
 * starting with "Item" in every section becomes one entry, parsed from a comma-separated value of
 * type, text, param and logo. Changes stay in memory until Dispose, so callers construct the
 * object, call ReplaceEmulator, then dispose it.
 */
using System;
using System.IO;
using System.Collections.Generic;

using Dorsarix.Tools;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    class CustomMenuNode
    {
        /// <summary>
        /// Section and Name are the INI section and key the entry came from, and WriteData writes
        /// the entry back to that same place.
        /// </summary>
        public string Section;
        public string Name;
        public int Type;
        public string Text;
        public string Param;
        public string Logo;
        public CustomMenuNode(string section, string name, int type, string text, string param, string logo)
        {
            this.Section = section;
            this.Name = name;
            this.Type = type;
            this.Text = text;
            this.Param = param;
            this.Logo = logo;
        }
    }
    class CustomMenu : IDisposable
    {
        IniFile m_iniFile;
        List<CustomMenuNode> m_customMenuArray;
        public CustomMenu()
        {
            m_iniFile = new IniFile(Path.Combine(Dorsarix.FrontEnd.Settings.Folders.Config, "CustomMenu.ini"));
            ReadData();
        }
        /// <summary>
        /// Rebuilds the entry list from the file. For example, the value "1,Arcade,5,arcade.png"
        /// gives type 1, text "Arcade", param "5" and logo "arcade.png", while "1" alone leaves
        /// text, param and logo null.
        /// </summary>
        void ReadData()
        {
            List<string> sectionList = m_iniFile.GetSectionList();
            m_customMenuArray = new List<CustomMenuNode>();
            foreach (string section in sectionList)
            {
                List<IniKeyNode> keyList = null;
                m_iniFile.TryGetKeyList(section, ref keyList);
                foreach (IniKeyNode keyNode in keyList)
                {
                    // Keys not starting with "Item" are skipped, and WriteData never rewrites
                    // them.
                    if (keyNode.Key.StartsWith("Item"))
                    {
                        string[] value = keyNode.Value.Split(',');
                        int type = value.Length > 0 ? StringTools.FromString<int>(value[0]) : 0;
                        string text = value.Length > 1 ? value[1] : null;
                        string param = value.Length >2 ? value[2] : null;
                        string logo = value.Length > 3 ? value[3] : null;
                        m_customMenuArray.Add(new CustomMenuNode(section, keyNode.Key, type, text, param, logo));
                    }
                }
            }
        }
        /// <summary>
        /// Writes back only type-1 entries, each rejoined with commas with its null parts left out.
        /// Other entries keep the text already in the file. Flush is called once, after all writes.
        /// </summary>
        void WriteData()
        {
            foreach (CustomMenuNode item in m_customMenuArray)
            {
                if (item.Type == 1)
                {
                    List<string> list = new List<string>();
                    list.Add(item.Type.ToString());

                    if (item.Text != null)
                    {
                        list.Add(item.Text);
                    }

                    if (item.Param != null)
                    {
                        list.Add(item.Param);
                    }

                    if (item.Logo != null)
                    {
                        list.Add(item.Logo);
                    }

                    m_iniFile.Write(item.Section, item.Name, string.Join(",", list.ToArray()));
                }
            }
            m_iniFile.Flush();
        }
        /// <summary>
        /// Remaps type-1 params pairwise, srcArray[i] to destArray[i], in two passes through a
        /// +10000 offset so that overlapping mappings do not chain. With src {1,2} and dest {2,3},
        /// a single pass would turn 1 into 2 and then into 3. Here 1→10001 and 2→10002, then
        /// 10001→2 and 10002→3. destArray needs at least as many entries as srcArray.
        /// </summary>
        public void ReplaceEmulator(int[] srcArray, int[] destArray)
        {
            for (int i = 0; i < srcArray.Length; i++)
            {
                this.ReplaceEmulator(srcArray[i], srcArray[i] + 10000);
            }
            for (int i = 0; i < srcArray.Length; i++)
            {
                this.ReplaceEmulator(srcArray[i] + 10000, destArray[i]);
            }
        }
        /// <summary>
        /// Parses each type-1 entry's Param as an int and replaces it with destNumber's text when
        /// it equals srcNumber.
        /// </summary>
        void ReplaceEmulator(int srcNumber, int destNumber)
        {
            foreach (CustomMenuNode item in m_customMenuArray)
            {
                if (item.Type == 1)
                {
                    int number = StringTools.FromString<int>(item.Param);
                    if (number == srcNumber)
                    {
                        item.Param = destNumber.ToString();
                    }
                }
            }
        }
        /// <summary>
        /// Dispose is what saves the entries: without it, ReplaceEmulator's changes never reach the
        /// file.
        /// </summary>
        public void Dispose()
        {
            this.WriteData();
        }
    }
}
