/*
 * Builds one lookup from WinForms Keys to DirectInput key codes when the class is first used, and
 * answers both directions from it. TryGetDIK looks a key up directly, while DIKToString scans the
 * values for a code. Letters, digits and F1 to F10 get their codes from runs that count up; the
 * other keys come from two parallel arrays.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Dorsarix.Tools
{
    /// <summary>
    /// Names of virtual-key codes and of DirectInput key codes (keyboard scan codes); a DirectInput
    /// code is named after the virtual key of the same key.
    /// </summary>
    public static class KeyCodes
    {
        /// <summary>
        /// Filled once by CreateDIKCodes and only read afterwards.
        /// </summary>
        private static readonly Dictionary<Keys, uint> m_dikCodes = CreateDIKCodes();

        private static Dictionary<Keys, uint> CreateDIKCodes()
        {
            Dictionary<Keys, uint> codes = new Dictionary<Keys, uint>();
            // Each row's codes count up from its start: 'W' is at index 1 of the first row, so it
            // gets 16 + 1 = 17.
            string[] rows = { "QWERTYUIOP", "ASDFGHJKL", "ZXCVBNM" };
            uint[] starts = { 16, 30, 44 };
            for (int row = 0; row < rows.Length; row++)
            {
                for (int i = 0; i < rows[row].Length; i++)
                {
                    // The cast works because the Keys value of a letter is its uppercase character
                    // code.
                    codes[(Keys)rows[row][i]] = starts[row] + (uint)i;
                }
            }
            for (int i = 1; i <= 9; i++)
            {
                // D1 to D9 get 2 to 10, and D0 follows with 11.
                codes[Keys.D0 + i] = (uint)(i + 1);
            }
            codes[Keys.D0] = 11;
            for (int i = 0; i < 10; i++)
            {
                // F1 to F10 get 59 to 68; F11 and F12 are set in the table below.
                codes[Keys.F1 + i] = (uint)(59 + i);
            }
            Keys[] keys = { Keys.Escape, Keys.OemMinus, Keys.Oemplus, Keys.Back, Keys.Tab, Keys.OemOpenBrackets, Keys.OemCloseBrackets, Keys.Enter,
                Keys.ControlKey, Keys.LControlKey, Keys.OemSemicolon, Keys.OemQuotes, Keys.Oemtilde, Keys.ShiftKey, Keys.LShiftKey, Keys.OemBackslash,
                Keys.Oemcomma, Keys.OemPeriod, Keys.OemQuestion, Keys.RShiftKey, Keys.Multiply, Keys.Menu, Keys.LMenu, Keys.Space, Keys.CapsLock,
                Keys.NumLock, Keys.Scroll, Keys.NumPad7, Keys.NumPad8, Keys.NumPad9, Keys.Subtract, Keys.NumPad4, Keys.NumPad5, Keys.NumPad6,
                Keys.Add, Keys.NumPad1, Keys.NumPad2, Keys.NumPad3, Keys.NumPad0, Keys.Decimal, Keys.F11, Keys.F12, Keys.RControlKey,
                Keys.Divide, Keys.RMenu, Keys.Pause, Keys.Home, Keys.Up, Keys.PageUp, Keys.Left, Keys.Right, Keys.End, Keys.Down,
                Keys.PageDown, Keys.Insert, Keys.Delete, Keys.LWin, Keys.RWin };
            // Paired by position with keys, so both arrays must keep the same length and order.
            // Some codes appear twice; for example, ControlKey and LControlKey share 29.
            uint[] dik = { 1, 12, 13, 14, 15, 26, 27, 28, 29, 29, 39, 40, 41, 42, 42, 43, 51, 52, 53, 54, 55, 56, 56, 57, 58,
                69, 70, 71, 72, 73, 74, 75, 76, 77, 78, 79, 80, 81, 82, 83, 87, 88, 157, 181, 184, 197, 199, 200, 201, 203, 205, 207, 208,
                209, 210, 211, 219, 220 };
            for (int i = 0; i < keys.Length; i++)
            {
                // The indexer overwrites, so a key listed twice keeps its last code.
                codes[keys[i]] = dik[i];
            }
            return codes;
        }

        public static bool TryGetDIK(Keys key, out uint dik) => m_dikCodes.TryGetValue(key, out dik);

        /// <summary>
        /// A code with no key gives the number itself.
        /// </summary>
        public static string DIKToString(uint dik)
        {
            // When several keys share a code, the name returned is whichever the dictionary
            // enumerates first.
            foreach (KeyValuePair<Keys, uint> pair in m_dikCodes.Where(pair => pair.Value == dik))
            {
                return pair.Key.ToString();
            }
            return dik.ToString();
        }

        /// <summary>
        /// Casts the number straight to Keys, without using the DirectInput table.
        /// </summary>
        public static string KeyToString(uint key) => ((Keys)key).ToString();
    }
}
