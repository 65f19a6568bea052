/*
 * Reads and edits the system and emulator sections of the INI file held in
 * Dorsarix.FrontEnd.Globals.
 */
using System;
using System.Collections.Generic;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    class PinballX
    {
        public static int GetSystemTotal()
        {
            int total = 0;
            List<string> sectionList = Dorsarix.FrontEnd.Globals.RalveRixIniFile.GetSectionList();
            for (int i = 0; i < sectionList.Count; i++)
            {
                string sectionName = sectionList[i];
                // This matches "system_" anywhere in the lowercased name, not only as a prefix.
                // For sections System_1, System_2 and Settings, the total is 2.
                if (sectionName.ToLower().IndexOf("system_") != -1)
                {
                    total++;
                }
            }
            return total;
        }

        public static string[] GetSystems()
        {
            List<string> list = new List<string>();
            // This always lists ten slots, System_1 to System_10, whatever GetSystemTotal reports.
            // Each slot looks like "3: " followed by that section's Name value.
            for (int i = 0; i < 10; i++)
            {
                list.Add((i + 1).ToString() + ": " + Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("System_" + (i + 1).ToString(), "Name"));
            }
            return list.ToArray();
        }

        public static void ClearEmulators()
        {
            for (int i = 0; i < 10; i++)
            {
                string sectionName = string.Format("Name_{0}", i + 1);
                List<string> keyNames = null;
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(sectionName, ref keyNames);
                // Only the keys are deleted, and the Name_N sections themselves stay in the file.
                for (int n = 0; n < keyNames.Count; n++)
                {
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryDeleteKey(sectionName, keyNames[n]);
                }
            }
        }
    }
}
