/*
 * Builds its layout in code and hands back a connection string: AddField places each caption and
 * box on one row, two radio buttons pick the log-on kind, and OK or Cancel close the dialog with
 * their DialogResult. The caller reads ConnectionString after ShowDialog returns; each read
 * rebuilds the string from the controls' current values.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace MinoLix.SecureMe.Wizard
{
   /// <summary>
   /// Builds a SqlClient connection string from a server, a database and either a SQL Server login
   /// or integrated security.
   /// </summary>
   public class frmSqlConnectionStringDialog : System.Windows.Forms.Form
   {
      private TextBox txtServer = new TextBox();
      private TextBox txtDatabase = new TextBox();
      private RadioButton radSqlLogin = new RadioButton();
      private RadioButton radIntegrated = new RadioButton();
      private TextBox txtUser = new TextBox();
      private TextBox txtPassword = new TextBox();

      public frmSqlConnectionStringDialog()
      {
         Text = "SQL Server connection";
         FormBorderStyle = FormBorderStyle.FixedDialog;
         MaximizeBox = false;
         MinimizeBox = false;
         StartPosition = FormStartPosition.CenterParent;
         ClientSize = new Size(420, 215);

         AddField("Server:", txtServer, 15);
         AddField("Database:", txtDatabase, 45);
         radSqlLogin.Text = "SQL Server login";
         // This is set before the CheckedChanged handler is attached, so no handler runs here; the
         // user and password boxes start enabled, which matches this default.
         radSqlLogin.Checked = true;
         radSqlLogin.SetBounds(110, 75, 150, 24);
         radIntegrated.Text = "Integrated security";
         // radIntegrated needs no handler of its own: both buttons sit in the same container, so
         // checking one clears the other and radSqlLogin's CheckedChanged fires either way.
         radIntegrated.SetBounds(260, 75, 150, 24);
         // The user name and password count only for a SQL Server login.
         radSqlLogin.CheckedChanged += (s, e) => txtUser.Enabled = txtPassword.Enabled = radSqlLogin.Checked;
         AddField("User name:", txtUser, 105);
         AddField("Password:", txtPassword, 135);
         txtPassword.UseSystemPasswordChar = true;

         Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
         Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
         btnOK.SetBounds(240, 175, 80, 28);
         btnCancel.SetBounds(325, 175, 80, 28);
         Controls.AddRange(new Control[] { radSqlLogin, radIntegrated, btnOK, btnCancel });
         AcceptButton = btnOK;
         CancelButton = btnCancel;
      }

      /// <summary>
      /// Rows are 30 pixels apart (tops 15, 45, 105, 135). The label sits 3 pixels lower to line up
      /// with the box text, and the box spans x 110 to 405, which leaves a 15-pixel margin in the
      /// 420-wide client area.
      /// </summary>
      private void AddField(string caption, TextBox box, int top)
      {
         Controls.Add(new Label { Text = caption, Bounds = new Rectangle(15, top + 3, 90, 20) });
         box.SetBounds(110, top, 295, 20);
         Controls.Add(box);
      }

      public string ConnectionString
      {
         get
         {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            builder.DataSource = txtServer.Text;
            builder.InitialCatalog = txtDatabase.Text;
            builder.IntegratedSecurity = radIntegrated.Checked;
            // Under integrated security the user name and password stay out of the string even
            // when the boxes hold text.
            if (!builder.IntegratedSecurity)
            {
               builder.UserID = txtUser.Text;
               builder.Password = txtPassword.Text;
            }
            // The builder quotes values that contain separators, so a password with a ';' stays
            // one value.
            return builder.ConnectionString;
         }
      }
   }
}
