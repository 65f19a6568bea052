/*
 * Three WinForms dialogs: a progress box that can be updated from any thread, a scaled read-only
 * help box, and a field editor. The editor builds one drop-down per visible XmlSetting field and
 * pairs each field with its box. The sorted options are kept in the box's Tag, so OK can turn a
 * selected index back into an option and write its enum value to the field.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// The modal progress window shown while a background job runs; the job's completed
    /// handler closes it.
    /// </summary>
    public class frmProcessing : Form
    {
        ProgressBar m_progressBar;
        Label m_label;

        public frmProcessing()
        {
            Text = "Processing...";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            // With no control box, the user cannot close the window; only code can.
            ControlBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(400, 70);
            m_label = new Label { Location = new Point(12, 8), Size = new Size(376, 20), AutoEllipsis = true };
            m_progressBar = new ProgressBar { Location = new Point(12, 34), Size = new Size(376, 22) };
            Controls.Add(m_label);
            Controls.Add(m_progressBar);
        }

        public void UpdateProgressBar(int percent, string text)
        {
            if (InvokeRequired)
            {
                // BeginInvoke queues the call on the UI thread without waiting, and the queued
                // call comes back through this method with InvokeRequired false.
                BeginInvoke(new Action<int, string>(UpdateProgressBar), percent, text);
                return;
            }
            // ProgressBar.Value throws outside its default range of 0 to 100, so the input is
            // clamped: 120 shows as 100 and -5 as 0.
            m_progressBar.Value = Math.Max(0, Math.Min(100, percent));
            m_label.Text = text;
        }
    }

    /// <summary>
    /// The help box of a setting: its caption and description.
    /// </summary>
    public class frmInfo : Form
    {
        public frmInfo(string title, string description, float fontSize, bool showCloseButton)
        {
            Text = title;
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            MinimizeBox = MaximizeBox = false;
            // fontSize is a scale factor: 1.25 gives 10-point Verdana and a 525 by 275 client
            // area.
            Font = new Font("Verdana", 8 * fontSize, FontStyle.Regular, GraphicsUnit.Point);
            ClientSize = new Size((int)(420 * fontSize), (int)(220 * fontSize));
            // A null description shows as empty, and carriage returns become the platform line
            // break. The box keeps 8-pixel margins and 52 pixels below for the button, and it is
            // anchored on all sides so it grows with the window.
            TextBox text = new TextBox
            {
                Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Text = (description ?? "").Replace("\r", Environment.NewLine),
                Location = new Point(8, 8), Size = new Size(ClientSize.Width - 16, ClientSize.Height - 52),
                Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right
            };
            Controls.Add(text);
            if (showCloseButton)
            {
                Button close = new Button { Text = "Close", DialogResult = DialogResult.OK, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
                close.Size = new Size((int)(80 * fontSize), (int)(28 * fontSize));
                // Placed 8 pixels in from the bottom-right corner, which needs the size set first.
                close.Location = new Point(ClientSize.Width - close.Width - 8, ClientSize.Height - close.Height - 8);
                Controls.Add(close);
                // Enter and Escape both press Close, whose OK result ends the modal dialog;
                // without the button, neither key has a button to press.
                AcceptButton = CancelButton = close;
            }
        }
    }

    /// <summary>
    /// Edits the public enum fields of an object that carry [XmlSetting]: one row per field, a
    /// list of its [XmlOption] choices in index order (an option's index is the enum value). OK
    /// writes the rows back.
    /// </summary>
    public class frmObject : Form
    {
        /// <summary>
        /// The object whose fields are edited; only Ok_Click writes to it.
        /// </summary>
        readonly object m_target;
        /// <summary>
        /// One entry per shown field, in the order the fields were listed, pairing the field with
        /// its drop-down.
        /// </summary>
        readonly List<KeyValuePair<FieldInfo, ComboBox>> m_rows = new List<KeyValuePair<FieldInfo, ComboBox>>();

        public frmObject(object target, string title, string description)
        {
            m_target = target;
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            MinimizeBox = MaximizeBox = false;
            // y is the top of the next row; a description takes 36 pixels before the first row.
            int y = 8;
            if (!String.IsNullOrEmpty(description))
            {
                Controls.Add(new Label { Text = description, Location = new Point(8, y), Size = new Size(344, 32) });
                y += 36;
            }
            // Only public instance fields are listed; properties and non-public fields never
            // appear.
            foreach (FieldInfo field in target.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
            {
                XmlSettingAttribute setting = (XmlSettingAttribute)Attribute.GetCustomAttribute(field, typeof(XmlSettingAttribute));
                // A field without the attribute, or with Visible false, gets no row.
                if (setting == null || !setting.Visible)
                {
                    continue;
                }
                Controls.Add(new Label { Text = (setting.Name ?? field.Name) + " :", Location = new Point(8, y + 3), Size = new Size(120, 20), TextAlign = ContentAlignment.TopRight });
                List<XmlOptionAttribute> options = new List<XmlOptionAttribute>((XmlOptionAttribute[])Attribute.GetCustomAttributes(field, typeof(XmlOptionAttribute)));
                // Sorting by Index makes each option's list position follow its index, whatever
                // order the attributes come back in.
                options.Sort((a, b) => a.Index.CompareTo(b.Index));
                ComboBox comboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(136, y), Size = new Size(216, 20) };
                foreach (XmlOptionAttribute option in options)
                {
                    comboBox.Items.Add(option.Translation);
                }
                // The Tag keeps the sorted list, so Ok_Click can map SelectedIndex back to its
                // option.
                comboBox.Tag = options;
                int current = Convert.ToInt32(field.GetValue(target));
                // A current value that matches no option gives -1, which becomes 0: a value of 7
                // with options 0, 1 and 2 selects the first, which OK then writes.
                comboBox.SelectedIndex = Math.Max(0, options.FindIndex(o => o.Index == current));
                Controls.Add(comboBox);
                m_rows.Add(new KeyValuePair<FieldInfo, ComboBox>(field, comboBox));
                // Rows are 30 pixels apart.
                y += 30;
            }
            Button ok = new Button { Text = "OK", Location = new Point(196, y + 8), Size = new Size(75, 25) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(277, y + 8), Size = new Size(75, 25) };
            // OK has no DialogResult of its own, so a click first writes the fields in Ok_Click;
            // Cancel closes without writing.
            ok.Click += Ok_Click;
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            // The height leaves room for the 25-pixel buttons placed 8 pixels below the last row.
            ClientSize = new Size(360, y + 42);
        }

        void Ok_Click(object sender, EventArgs e)
        {
            foreach (KeyValuePair<FieldInfo, ComboBox> row in m_rows)
            {
                XmlOptionAttribute option = ((List<XmlOptionAttribute>)row.Value.Tag)[row.Value.SelectedIndex];
                // Enum.ToObject turns the option's index into a value of the field's enum type.
                row.Key.SetValue(m_target, Enum.ToObject(row.Key.FieldType, option.Index));
            }
            // Setting the result closes the modal form, only after every row has been written.
            DialogResult = DialogResult.OK;
        }
    }
}
