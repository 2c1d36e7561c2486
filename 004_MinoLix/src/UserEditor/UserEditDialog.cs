using System;
using System.Windows.Forms;
using MinoLix.SecureMe.Entities;

namespace UserEditor
{
    /// <summary>
    /// User editor. Until its controls are written it shows nothing and answers Cancel.
    /// </summary>
    internal class UserEditDialog : Form
    {
        public UserEditDialog(ref IUser user, bool isNew)
        {
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            DialogResult = DialogResult.Cancel;
        }
    }
}
