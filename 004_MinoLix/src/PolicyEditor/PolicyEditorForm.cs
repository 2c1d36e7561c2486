/*
 * Shows one policy in a fixed dialog whose editor control depends on the policy's data type. The
 * constructor loads the current value into that control. OkClick runs on the OK button or Enter,
 * converts the control's state back and writes it to the same policy object. Cancel or Esc closes
 * the dialog without writing.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using MinoLix.SecureMe.Entities;

namespace PolicyEditor
{
    /// <summary>
    /// Policy editor. It edits IPolicy.Value with the control its DataType needs; OK writes the
    /// value back (int, bool or string), Cancel does not.
    /// </summary>
    internal class PolicyEditorForm : Form
    {
        private readonly IPolicy policy;
        internal readonly Control editor;

        /// <summary>
        /// The ref parameter is only read: the form keeps the reference and later writes through
        /// it, so the caller sees changes on its own object rather than a replaced one.
        /// </summary>
        public PolicyEditorForm(ref IPolicy policy)
        {
            this.policy = policy;
            Text = policy.Description;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(380, 130);

            switch (policy.DataType)
            {
                case PolicyDataType.Number:
                    // Minimum stays at the default 0, and setting Value below Minimum throws, so a
                    // negative stored value is clamped first: -5 shows as 0. A null value converts
                    // to 0.
                    editor = new NumericUpDown { Maximum = int.MaxValue, Width = 100,
                        Value = Math.Max(0, Convert.ToInt32(policy.Value, CultureInfo.InvariantCulture)) };
                    Controls.Add(new Label { Text = policy.TrailingText, AutoSize = true, Location = new Point(118, 61) });
                    break;
                case PolicyDataType.Boolean:
                    editor = new CheckBox { Text = policy.Description, AutoSize = true,
                        Checked = Convert.ToBoolean(policy.Value, CultureInfo.InvariantCulture) };
                    break;
                default:
                    // Convert.ToString turns a null value into an empty string.
                    editor = new TextBox { Width = 356, Text = Convert.ToString(policy.Value, CultureInfo.InvariantCulture) };
                    break;
            }
            editor.Location = new Point(12, 58);

            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(212, 95) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(293, 95) };
            ok.Click += OkClick;
            Controls.AddRange(new Control[] { new Label { Text = policy.LongDescription, Location = new Point(12, 12), Size = new Size(356, 40) }, editor, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        private void OkClick(object sender, EventArgs e)
        {
            NumericUpDown number = editor as NumericUpDown;
            decimal typed;
            // Mono commits typed digits only when the box loses focus, so take them from the text.
            if (number != null && decimal.TryParse(number.Text, NumberStyles.Integer, CultureInfo.CurrentCulture, out typed))
                number.Value = Math.Max(number.Minimum, Math.Min(number.Maximum, typed));
            // The number is cast back to int, which fits because Maximum is int.MaxValue; a typed
            // 99999999999 was already clamped to 2147483647 above.
            if (number != null)
                policy.Value = (int)number.Value;
            else if (editor is CheckBox)
                policy.Value = ((CheckBox)editor).Checked;
            else
                policy.Value = editor.Text;
        }
    }
}
