/*
 * Lays out a dialog from top to bottom with a running offset, filling text boxes, check boxes, a
 * role list and one control per custom field from the given user. Custom field values come from
 * user.Properties or, when that is empty, from parsing the stored ExtendedProperties text with
 * ReadProperties. OkClick validates, copies every field back into the same user object, rebuilds
 * its roles from the checked items, and writes the field values into Properties. It then writes
 * them into ExtendedProperties through WriteProperties. The two static helpers are inverses, so
 * the text written on OK reads back as the same pairs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;
using MinoLix.Controls.FlexForm.Controls;
using MinoLix.Controls.FlexForm.Data;
using MinoLix.Controls.FlexForm.Data.Definition;
using CustomFields;
using FieldControls;
using UserModels;

namespace UserEditor
{
    /// <summary>
    /// Edits a user: names, user name, password, flags, notes, roles and the component's custom
    /// fields. OK writes everything into the user and answers OK; Cancel leaves the user unchanged.
    /// </summary>
    internal class UserEditDialog : Form
    {
        private readonly IUser user;
        /// <summary>
        /// Decides both the title and whether an empty password is refused on OK.
        /// </summary>
        private readonly bool isNew;
        internal readonly TextBox firstName, initial, lastName, userName, password, notes;
        internal readonly CheckBox resetPassword, disabled, noExpiration;
        internal readonly CheckedListBox roles = new CheckedListBox();
        /// <summary>
        /// Pairs each custom field with its control, so OkClick can read the values back under the
        /// field's name.
        /// </summary>
        internal readonly Dictionary<CustomField, IControl> fields = new Dictionary<CustomField, IControl>();
        /// <summary>
        /// The Y offset of the next row. Place adds 28 and Check adds 24, and the final value sizes
        /// the form.
        /// </summary>
        private int top = 12;

        public UserEditDialog(ref IUser user, bool isNew)
        {
            this.user = user;
            this.isNew = isNew;
            Text = isNew ? "New user" : "Edit user";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;

            // Rows start at 12, 40, 68, 96, 124 and 152, so top is 180 after Notes.
            firstName = Box("First name", user.FirstName, 160);
            initial = Box("Initial", user.Initial, 40);
            lastName = Box("Last name", user.LastName, 160);
            userName = Box("User name", user.UserName, 160);
            password = Box("Password", user.Password, 160);
            password.UseSystemPasswordChar = true;
            notes = Box("Notes", user.Notes, 160);
            notes.Multiline = true;
            notes.Height = 60;
            // Notes grows to 60 pixels after Place has already added its 28, so 40 more pushes the
            // check boxes below it, starting at 220.
            top += 40;
            resetPassword = Check("User must change the password at next logon", user.ResetPassword);
            disabled = Check("Account is disabled", user.Disabled);
            noExpiration = Check("Password never expires", user.NoPasswordExpiration);

            Controls.Add(new Label { Text = "Roles", AutoSize = true, Location = new Point(300, 15) });
            roles.SetBounds(300, 35, 200, 150);
            roles.CheckOnClick = true;
            // Every role from the role service is listed, checked where the user already holds a
            // role with the same Id.
            foreach (IRole role in ServiceCreator.GetRoleService().GetRoles())
                roles.Items.Add(role, HasRole(role.Id));
            Controls.Add(roles);

            // Custom field values live in Properties, kept in the stored ExtendedProperties text.
            PropertyCollection values = user.Properties;
            // When Properties is empty, the parsed values go into a new collection rather than the
            // user's, so building the dialog does not change the user.
            if (values.Count == 0)
                ReadProperties(user.ExtendedProperties, values = new PropertyCollection());
            foreach (CustomField field in ComponentCreator.Client.UserCustomFields)
            {
                // The custom field type is converted to the FlexForm data type by its numeric
                // value, and the factory picks the control for that type.
                Field data = new Field { DataType = (FieldDataType)(int)field.FieldType };
                IControl control = FieldControlFactory.CreateControl(data.DataType);
                // The caption is the field's Value when set, otherwise its Name.
                Place(String.IsNullOrEmpty(field.Value) ? field.Name : field.Value, (Control)control, 200);
                string value;
                // A field with no stored value keeps the control's default.
                if (values.TryGetValue(field.Name, out value))
                    FieldControlFactory.SetControlValue((Control)control, value, data);
                fields.Add(field, control);
            }

            Button ok = new Button { Text = "OK", Location = new Point(344, top + 10) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(425, top + 10) };
            ok.Click += OkClick;
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            // The buttons sit 10 pixels below the last row, and the client height leaves 45 below
            // it.
            ClientSize = new Size(512, top + 45);
        }

        /// <summary>
        /// Matches by Id, not by object, since the listed roles come from a separate service query.
        /// </summary>
        private bool HasRole(int id)
        {
            foreach (IRole role in user.Roles)
                if (role.Id == id)
                    return true;
            return false;
        }

        private void Place(string caption, Control control, int width)
        {
            Controls.Add(new Label { Text = caption, AutoSize = true, Location = new Point(12, top + 3) });
            // Keeps the control's own height and places it at x 120, to the right of the labels.
            control.SetBounds(120, top, width, control.Height);
            Controls.Add(control);
            top += 28;
        }

        private TextBox Box(string caption, string value, int width)
        {
            TextBox box = new TextBox { Text = value };
            Place(caption, box, width);
            return box;
        }

        private CheckBox Check(string caption, bool value)
        {
            CheckBox box = new CheckBox { Text = caption, Checked = value, AutoSize = true, Location = new Point(12, top) };
            Controls.Add(box);
            top += 24;
            return box;
        }

        private void OkClick(object sender, EventArgs e)
        {
            // A user name is always required; a password is required only when isNew.
            if (userName.Text.Trim().Length == 0 || (isNew && password.Text.Length == 0))
            {
                MessageBox.Show("A user name and a password are required.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            user.FirstName = firstName.Text;
            user.Initial = initial.Text;
            user.LastName = lastName.Text;
            // Only the user name is trimmed; the other texts are stored as typed.
            user.UserName = userName.Text.Trim();
            user.Notes = notes.Text;
            user.ResetPassword = resetPassword.Checked;
            user.Disabled = disabled.Checked;
            user.NoPasswordExpiration = noExpiration.Checked;

            // As LogonSession stores a new password: clear text, stored form and its date.
            if (password.Text != user.Password)
            {
                user.Password = password.Text;
                ((SecureUser)user).EncryptedPassword = ComponentCreator.Client.Decrypt(password.Text);
                // Resetting PasswordDate restarts the expiry count that SecureUser measures from
                // it.
                user.PasswordDate = DateTime.Now;
            }

            // Roles are rebuilt from the checked items, so unchecking a role removes it.
            user.Roles.Clear();
            foreach (IRole role in roles.CheckedItems)
                user.Roles.Add(role);

            // Loads the stored pairs into the user's Properties first, so values under names that
            // are not current custom fields survive the rewrite below.
            if (user.Properties.Count == 0)
                ReadProperties(user.ExtendedProperties, user.Properties);
            foreach (KeyValuePair<CustomField, IControl> pair in fields)
            {
                // Dates are stored as yyyy-MM-dd in the invariant culture and check boxes as
                // "True" or "False"; other controls store their Text.
                if (pair.Value is IDateTimePicker)
                    user.Properties[pair.Key.Name] = ((IDateTimePicker)pair.Value).Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
                else if (pair.Value is ICheckBox)
                    user.Properties[pair.Key.Name] = ((ICheckBox)pair.Value).Checked.ToString();
                else
                    user.Properties[pair.Key.Name] = pair.Value.Text;
            }
            // The stored text is rebuilt from all of Properties after the fields are written, so
            // both hold the same values.
            user.ExtendedProperties = WriteProperties(user.Properties);
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Stored form of the custom field values: name=value pairs joined by '&amp;', each part
        /// URI-escaped.
        /// </summary>
        internal static string WriteProperties(PropertyCollection properties)
        {
            // For example, pairs Dept = "R&D" and Floor = "3" become "Dept=R%26D&Floor=3" in
            // enumeration order. Escaping keeps '&' and '=' inside names and values from splitting
            // the pairs, and a null value is written as empty.
            StringBuilder sb = new StringBuilder();
            foreach (KeyValuePair<string, string> pair in properties)
                sb.Append(sb.Length > 0 ? "&" : String.Empty).Append(Uri.EscapeDataString(pair.Key))
                    .Append('=').Append(Uri.EscapeDataString(pair.Value ?? String.Empty));
            return sb.ToString();
        }

        internal static void ReadProperties(string stored, PropertyCollection properties)
        {
            // Null or empty text adds nothing, and empty pieces such as those from "&&" are
            // dropped.
            foreach (string pair in (stored ?? String.Empty).Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                // Splits at the first '=' only, so a piece without '=' gets an empty value; a
                // later pair with the same name overwrites an earlier one.
                string[] parts = pair.Split(new[] { '=' }, 2);
                properties[Uri.UnescapeDataString(parts[0])] = parts.Length > 1 ? Uri.UnescapeDataString(parts[1]) : String.Empty;
            }
        }
    }
}
