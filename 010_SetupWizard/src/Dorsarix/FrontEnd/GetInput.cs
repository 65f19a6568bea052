/*
 * Runs a modal dialog that captures a key combination, or a typed joystick or remote code, and
 * writes the result back to a setting. Each public method reads the setting from the button's Tag
 * and shows frmGetInput over the button's form. Only when the dialog ends with OK does it pass the
 * raw value and its display text to SetValue. SetValue stores the value in the setting and copies
 * the text into the setting's text box. In keyboard mode the dialog collects distinct key codes in
 * press order and closes itself; otherwise the OK button takes the typed text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Dorsarix.Tools;
using SetupWizard;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// Asks for the input of a key, joystick or remote setting and stores its code in the
    /// setting (IniValue) and the names in the setting's text box. The sender is the setting's
    /// "Set..." button. Keys come from the keyboard; a multi setting takes the keys held
    /// together, joined with '&amp;'. Joystick buttons and remote codes come from devices that are
    /// not read here: the dialog takes the code typed in instead.
    /// </summary>
    public static class GetInput
    {
        public static void GetKey(Control button, bool directInput, bool multi, bool evo)
        {
            XmlSetting xmlSetting = (XmlSetting)button.Tag;
            using (frmGetInput form = new frmGetInput(xmlSetting.Translation, true, directInput, multi))
            {
                // Cancel, or closing the window, leaves both the setting and its text box
                // unchanged.
                if (form.ShowDialog(button.FindForm()) != DialogResult.OK)
                {
                    return;
                }
                // The engine layout stores key names rather than codes.
                string value = evo ? RalveRix.GetDIKString(form.Value) : form.Value;
                // The text box shows names made from the stored value: by the DirectInput table
                // when directInput is set, and by the key table otherwise.
                SetValue(button, xmlSetting, value, directInput ? RalveRix.GetDIKString(value) : RalveRix.GetKeyString(value));
            }
        }

        public static void GetJoy(Control button, bool multi, bool evo)
        {
            XmlSetting xmlSetting = (XmlSetting)button.Tag;
            using (frmGetInput form = new frmGetInput(xmlSetting.Translation, false, false, multi))
            {
                if (form.ShowDialog(button.FindForm()) == DialogResult.OK)
                {
                    // The typed code is stored as entered, apart from trimming; only the shown
                    // text is turned into joystick names.
                    SetValue(button, xmlSetting, form.Value, RalveRix.GetJoyString(form.Value));
                }
            }
        }

        public static void GetMCE(Control button, bool evo)
        {
            XmlSetting xmlSetting = (XmlSetting)button.Tag;
            using (frmGetInput form = new frmGetInput(xmlSetting.Translation, false, false, false))
            {
                if (form.ShowDialog(button.FindForm()) == DialogResult.OK)
                {
                    // Remote codes get no name lookup here, so the stored value and the shown text
                    // are the same string.
                    SetValue(button, xmlSetting, form.Value, form.Value);
                }
            }
        }

        static void SetValue(Control button, XmlSetting xmlSetting, string value, string text)
        {
            // The setting is updated even when TryGetControl finds no text box among the button
            // parent's controls; only the display is skipped then.
            xmlSetting.IniValue = value;
            TextBox textBox = null;
            if (FormControls.TryGetControl(button.Parent, xmlSetting, ref textBox))
            {
                textBox.Text = text;
            }
        }

        /// <summary>
        /// The input dialog: records the keys pressed, or takes a typed code.
        /// </summary>
        class frmGetInput : Form
        {
            /// <summary>
            /// m_pressed holds distinct codes in the order first pressed. m_held goes up once per
            /// new code and down on every key release, and a multi capture ends when it reaches
            /// zero.
            /// </summary>
            readonly bool m_keyboard, m_directInput, m_multi;
            readonly List<uint> m_pressed = new List<uint>();
            int m_held;
            TextBox m_code;
            Label m_label;

            public string Value;

            public frmGetInput(string title, bool keyboard, bool directInput, bool multi)
            {
                m_keyboard = keyboard;
                m_directInput = directInput;
                m_multi = multi;
                Text = title;
                FormBorderStyle = FormBorderStyle.FixedDialog;
                StartPosition = FormStartPosition.CenterParent;
                ClientSize = new Size(340, 110);
                MinimizeBox = MaximizeBox = false;
                ShowInTaskbar = false;
                m_label = new Label { Location = new Point(12, 12), Size = new Size(316, 40) };
                Controls.Add(m_label);
                Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(253, 75), Size = new Size(75, 25) };
                Controls.Add(cancel);
                if (keyboard)
                {
                    m_label.Text = multi ? "Hold the keys down together, then let go." : "Press a key.";
                    KeyPreview = true;
                }
                else
                {
                    m_label.Text = "No input device is read here. Type the button number or code:";
                    m_code = new TextBox { Location = new Point(12, 50), Size = new Size(316, 20) };
                    Controls.Add(m_code);
                    ActiveControl = m_code;
                    Button ok = new Button { Text = "OK", Location = new Point(172, 75), Size = new Size(75, 25) };
                    // The typed text is trimmed but not checked, so an empty entry is stored as an
                    // empty value.
                    ok.Click += delegate { Value = m_code.Text.Trim(); DialogResult = DialogResult.OK; };
                    Controls.Add(ok);
                    AcceptButton = ok;
                }
            }

            protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
            {
                // Arrows, Tab and Enter would otherwise move the focus instead of reaching KeyDown.
                if (m_keyboard)
                {
                    // KeyEventArgs built from keyData drops the modifier flags from KeyCode, so
                    // Shift+A arrives as A. Every key, Escape included, is consumed here, so in
                    // keyboard mode only the Cancel button cancels.
                    OnKeyDown(new KeyEventArgs(keyData));
                    return true;
                }
                return base.ProcessCmdKey(ref msg, keyData);
            }

            protected override void OnKeyDown(KeyEventArgs e)
            {
                base.OnKeyDown(e);
                if (!m_keyboard || e.KeyCode == Keys.None)
                {
                    return;
                }
                uint code;
                if (m_directInput)
                {
                    if (!KeyCodes.TryGetDIK(e.KeyCode, out code))
                    {
                        return;
                    }
                }
                else
                {
                    code = (uint)e.KeyCode;
                }
                // Auto-repeat raises KeyDown again while a key is held. This check keeps a held
                // key from being added or counted twice.
                if (!m_pressed.Contains(code))
                {
                    m_pressed.Add(code);
                    m_held++;
                }
                m_label.Text = m_directInput ? RalveRix.GetDIKString(Joined()) : RalveRix.GetKeyString(Joined());
                // In single mode the first accepted key ends the dialog at once.
                if (!m_multi)
                {
                    Finish();
                }
            }

            protected override void OnKeyUp(KeyEventArgs e)
            {
                base.OnKeyUp(e);
                // Count > 0 ignores releases of keys that were already down when the dialog
                // opened. Example with key codes: press A, then Shift, and m_pressed is [65, 16]
                // with m_held at 2. Releasing A gives 1; releasing Shift gives 0, and Finish
                // stores "65&16".
                if (m_keyboard && m_multi && m_pressed.Count > 0 && --m_held <= 0)
                {
                    Finish();
                }
            }

            string Joined()
            {
                // Codes are joined in press order, so [65, 16] gives "65&16" and an empty list
                // gives an empty string.
                return String.Join("&", m_pressed.ConvertAll(code => code.ToString()).ToArray());
            }

            void Finish()
            {
                Value = Joined();
                // Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
                DialogResult = DialogResult.OK;
            }
        }
    }
}
