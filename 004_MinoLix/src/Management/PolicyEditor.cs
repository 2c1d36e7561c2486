using System;
using System.Windows.Forms;
using MinoLix.SecureMe.Entities;

namespace N8s0E6yI2c3OvbsS7cy
{
    /// <summary>
    /// Policy editor, in the namespace the management panel names. Until its controls are written
    /// it shows nothing and answers Cancel.
    /// </summary>
    internal class MoeWtnyHf7CyZOqTh5H : Form
    {
        public MoeWtnyHf7CyZOqTh5H(ref IPolicy policy)
        {
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            DialogResult = DialogResult.Cancel;
        }
    }
}
