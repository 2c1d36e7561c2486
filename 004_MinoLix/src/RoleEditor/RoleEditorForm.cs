/*
 * Builds a fixed-layout dialog around an existing role object. It fills the boxes from the role
 * and lists every global authorization, checked where the role already has it. Nothing is written
 * until OK: OkClick checks the name, copies the fields, and adds or removes each listed
 * authorization. The caller sees the changes in the same role object it passed in.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;

namespace RoleEditor
{
    /// <summary>
    /// Edits a role: name, description and the authorizations picked from the component's global
    /// authorizations. OK writes them into the role; Cancel leaves it unchanged.
    /// </summary>
    internal class RoleEditorForm : Form
    {
        /// <summary>
        /// The passed object itself is edited; the ref on the constructor never replaces the
        /// caller's reference.
        /// </summary>
        private readonly IRole role;
        internal readonly TextBox name = new TextBox();
        internal readonly TextBox description = new TextBox { Multiline = true };
        internal readonly CheckedListBox authorizations = new CheckedListBox { CheckOnClick = true, DisplayMember = "Name" };

        public RoleEditorForm(ref IRole role)
        {
            this.role = role;
            Text = "Role";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(380, 300);

            name.Text = role.Name;
            description.Text = role.Description;
            // Only global authorizations are listed, so any the role holds outside that list are
            // left untouched by OK.
            foreach (IAuthorization authorization in ComponentCreator.Client.GlobalAuthorizations)
                authorizations.Items.Add(authorization, role.Authorizations.IsAuthorized(authorization.Id));

            Controls.Add(new Label { Text = "Name", AutoSize = true, Location = new Point(12, 15) });
            Controls.Add(new Label { Text = "Description", AutoSize = true, Location = new Point(12, 43) });
            Controls.Add(new Label { Text = "Authorizations", AutoSize = true, Location = new Point(12, 103) });
            name.SetBounds(110, 12, 258, 20);
            description.SetBounds(110, 40, 258, 54);
            authorizations.SetBounds(110, 100, 258, 150);

            // OK has no DialogResult of its own, so a failed name check keeps the dialog open, and
            // OkClick sets the result only after copying. Cancel closes directly, and OkClick
            // never runs.
            Button ok = new Button { Text = "OK", Location = new Point(212, 265) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(293, 265) };
            ok.Click += OkClick;
            Controls.AddRange(new Control[] { name, description, authorizations, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        private void OkClick(object sender, EventArgs e)
        {
            if (name.Text.Trim().Length == 0)
            {
                MessageBox.Show("A role name is required.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // The stored name is trimmed, so "  Admins " becomes "Admins"; the description is kept
            // as typed.
            role.Name = name.Text.Trim();
            role.Description = description.Text;
            // Items keep the order they were added in, so index i pairs each authorization with
            // its check state.
            for (int i = 0; i < authorizations.Items.Count; i++)
            {
                IAuthorization authorization = (IAuthorization)authorizations.Items[i];
                if (authorizations.GetItemChecked(i))
                    role.Authorizations.AddAuthorization(authorization.Name, authorization.Id);
                else
                    role.Authorizations.RemoveAuthorization(authorization.Id);
            }
            DialogResult = DialogResult.OK;
        }
    }
}
