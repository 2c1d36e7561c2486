using System;
using System.Windows.Forms;
using MinoLix.SecureMe.Entities;

namespace RoleEditor
{
    /// <summary>
    /// Role editor. Until its controls are written it shows nothing and answers Cancel.
    /// </summary>
    internal class RoleEditorForm : Form
    {
        public RoleEditorForm(ref IRole role)
        {
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            DialogResult = DialogResult.Cancel;
        }
    }
}
