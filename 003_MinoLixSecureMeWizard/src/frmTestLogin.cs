/*
 * Holds the ISecureMe it is given and shows its current user as soon as it opens. Each Log on
 * click opens the component's log-on screen and shows the user it returns. Errors from that call
 * appear in a message box and leave the form open.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MinoLix.SecureMe.Entities;

namespace MinoLix.SecureMe.Wizard
{
   /// <summary>
   /// Opens the component's log-on screen and shows who is logged on afterwards.
   /// </summary>
   public class frmTestLogin : System.Windows.Forms.Form
   {
      private ISecureMe component;
      private Label lblUser = new Label();

      public frmTestLogin(ISecureMe component)
      {
         this.component = component;
         Text = "Test the log-on";
         FormBorderStyle = FormBorderStyle.FixedDialog;
         MaximizeBox = false;
         MinimizeBox = false;
         StartPosition = FormStartPosition.CenterParent;
         ClientSize = new Size(400, 120);

         lblUser.SetBounds(15, 15, 370, 40);
         Button btnLogOn = new Button { Text = "Log on..." };
         btnLogOn.SetBounds(200, 80, 95, 28);
         btnLogOn.Click += new EventHandler(btnLogOn_Click);
         // Close carries DialogResult Cancel and is the CancelButton, so Esc also closes the form.
         // Log on has no DialogResult, so the form stays open after a log-on.
         Button btnClose = new Button { Text = "Close", DialogResult = DialogResult.Cancel };
         btnClose.SetBounds(300, 80, 85, 28);
         Controls.AddRange(new Control[] { lblUser, btnLogOn, btnClose });
         CancelButton = btnClose;
         ShowUser(component.CurrentUser);
      }

      private void btnLogOn_Click(object sender, EventArgs e)
      {
         try
         {
            // True lets the new log-on replace the user already logged on.
            ShowUser(component.ShowLogOn(true));
         }
         catch (Exception err)
         {
            MessageBox.Show(err.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
         }
      }

      private void ShowUser(IUser user)
      {
         // A null user shows the no-user text; otherwise the label reads, for example, "Logged on:
         // admin (Administrator)".
         lblUser.Text = user == null ? "No user is logged on." : "Logged on: " + user.UserName + " (" + user.FullName + ")";
      }
   }
}
