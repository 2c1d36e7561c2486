// Stands in for MSDASC (OLE DB Service Component type library, COM interop): DataLinksClass, the
// Data Link Properties dialog, here a plain form that edits an OLE DB connection string.
using System;
using System.Data.Common;
using System.Drawing;
using System.Windows.Forms;

namespace MSDASC
{
    public class DataLinksClass
    {
        // Handle of the owner window.
        public int hWnd { get; set; }

        // A new, unopened ADODB.Connection with the string the user built, or null on cancel.
        public object PromptNew()
        {
            string s = Prompt("");
            return s == null ? null : new ADODB.Connection { ConnectionString = s };
        }

        // Edits the connection string of an ADODB.Connection; false on cancel.
        public bool PromptEdit(ref object ppADOConnection)
        {
            var conn = (ADODB.Connection)ppADOConnection;
            string s = Prompt(conn.ConnectionString);
            if (s == null) return false;
            conn.ConnectionString = s;
            return true;
        }

        string Prompt(string connectionString)
        {
            var b = new DbConnectionStringBuilder { ConnectionString = connectionString };
            using (var f = new Form { Text = "Data Link Properties", FormBorderStyle = FormBorderStyle.FixedDialog, MinimizeBox = false, MaximizeBox = false, StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(460, 200) })
            {
                var provider = new ComboBox { Location = new Point(110, 15), Width = 330 };
                // Four fixed provider names are offered and any typed text is accepted, while the
                // real dialog lists the OLE DB providers installed on the machine.
                provider.Items.AddRange(new object[] { "Microsoft.Jet.OLEDB.4.0", "Microsoft.ACE.OLEDB.12.0", "SQLOLEDB", "MSDASQL" });
                var source = new TextBox { Location = new Point(110, 50), Width = 250 };
                var browse = new Button { Text = "...", Location = new Point(365, 48), Width = 75 };
                var user = new TextBox { Location = new Point(110, 85), Width = 330 };
                var password = new TextBox { Location = new Point(110, 120), Width = 330, UseSystemPasswordChar = true };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(280, 160) };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(365, 160) };
                string[] keys = { "Provider", "Data Source", "User ID", "Password" };
                Control[] boxes = { provider, source, user, password };
                for (int i = 0; i < keys.Length; i++)
                {
                    object v;
                    if (b.TryGetValue(keys[i], out v)) boxes[i].Text = v.ToString();
                    f.Controls.Add(new Label { Text = keys[i] + ":", Location = new Point(10, 18 + 35 * i), AutoSize = true });
                }
                browse.Click += (s, e) =>
                {
                    using (var d = new OpenFileDialog { FileName = source.Text })
                        if (d.ShowDialog(f) == DialogResult.OK) source.Text = d.FileName;
                };
                f.Controls.AddRange(new Control[] { provider, source, browse, user, password, ok, cancel });
                f.AcceptButton = ok;
                f.CancelButton = cancel;
                // Control.FromHandle finds only this process's WinForms controls, so any other
                // owner handle gives null and the active window owns the dialog instead.
                if (f.ShowDialog(Control.FromHandle(new IntPtr(hWnd))) != DialogResult.OK) return null;
                for (int i = 0; i < keys.Length; i++)
                {
                    if (boxes[i].Text.Length > 0) b[keys[i]] = boxes[i].Text;
                    else b.Remove(keys[i]);
                }
                return b.ConnectionString;
            }
        }
    }
}
