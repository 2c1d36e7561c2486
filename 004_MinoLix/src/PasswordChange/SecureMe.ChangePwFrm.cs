/*
 * Shows a modal dialog in which a user types a new password twice and submits it for the user
 * named at construction. The constructor fetches an ILogonSession from the ISecureMe component
 * once. okButton_Click compares the two boxes before passing the password to UpdatePassword, and
 * turns each rejection result into a message box. Cancel, the Escape key and the Enter shortcut
 * for OK come from properties set in InitializeComponent. The Load handler only changes how the
 * header label draws over the picture.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Security.Principal;
using System.Resources;


using MinoLix.SecureMe;

using Utilities;
using LocalizedResources2;

namespace PasswordChange
{
    /// <summary>
    /// Dialog for changing a user's password.
    /// </summary>
    internal class PasswordChangeForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Taken from secureMe in the constructor and reused for every update attempt while the
        /// form is open.
        /// </summary>
        MinoLix.SecureMe.Services.ILogonSession      logonSession;
        MinoLix.SecureMe.ISecureMe                   secureMe;
        /// <summary>
        /// Account passed unchanged to UpdatePassword on each attempt.
        /// </summary>
        string                                        userName;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Label loginLabel;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox PasswordVerify;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox textPassword;
        private System.Windows.Forms.Label label4;

        /// <summary>
        /// InitializeComponent runs first so the controls exist; p_component must be non-null
        /// because GetLogonSession is called on it at once.
        /// </summary>
        public PasswordChangeForm(ISecureMe p_component, string p_userName)
        {
            //
            // Required for Windows Form Designer support
            //

            InitializeComponent();

            this.secureMe = p_component;
            this.logonSession = this.secureMe.GetLogonSession();
            this.userName = p_userName;
        }
        
        #region Event handlers

        /// <summary>
        /// okButton sets DialogResult OK, and so closes the form, only when the password was
        /// updated or the service gave another result. Every rejected attempt leaves DialogResult
        /// None to keep the dialog open for another try.
        /// </summary>
        private void okButton_Click(object sender, System.EventArgs e)
        {
            // String equality here is ordinal and case-sensitive, so "Abc" and "abc" count as a
            // mismatch; UpdatePassword is called only when both boxes match exactly.
            if (this.textPassword.Text == this.PasswordVerify.Text)
            {
                switch (this.logonSession.UpdatePassword(this.userName, this.textPassword.Text))
                {
                    // On success DialogResult becomes OK, so the dialog closes.
                    case MinoLix.SecureMe.Services.PasswordUpdateAttemptResult.PasswordWasUpdated:
                        { base.DialogResult = DialogResult.OK; break; }
                    case MinoLix.SecureMe.Services.PasswordUpdateAttemptResult.PasswordWasAlreadyUsed:
                        {
                            MessageBox.Show(LocalizedStrings.PasswordAlreadyUsedText, LocalizedStrings.LocalizedText39, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            base.DialogResult = DialogResult.None;
                            break;
                        }
                    case MinoLix.SecureMe.Services.PasswordUpdateAttemptResult.PasswordIsTooShort:
                        {
                            MessageBox.Show(LocalizedStrings.LocalizedText48, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                            base.DialogResult = DialogResult.None;
                            break;
                        }
                    case MinoLix.SecureMe.Services.PasswordUpdateAttemptResult.PasswordNotComplexEnough:
                        {
                            MessageBox.Show(LocalizedStrings.LocalizedText42, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                            base.DialogResult = DialogResult.None;
                            break;
                        }
                    case MinoLix.SecureMe.Services.PasswordUpdateAttemptResult.UserWasNotFound:
                        {
                            MessageBox.Show(LocalizedStrings.LocalizedText17, LocalizedStrings.LocalizedText14, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            base.DialogResult = DialogResult.None;
                            break;
                        }
                    // Any other result also sets DialogResult OK and closes the dialog without a
                    // message.
                    default:
                        {
                            base.DialogResult = DialogResult.OK;
                            break;
                        }
                }
            }
            else
            {
                // A mismatch shows a message and never reaches UpdatePassword.
                MessageBox.Show(LocalizedStrings.LocalizedText41, LocalizedStrings.LocalizedText39, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                base.DialogResult = DialogResult.None;
            }
        }

        /// <summary>
        /// cancelButton already carries DialogResult Cancel, and Close on a modal form also ends
        /// with Cancel, so the caller sees Cancel either way.
        /// </summary>
        private void cancelButton_Click(object sender, System.EventArgs e)
        {
            base.Close();
        }

        private void PasswordChangeForm_Load(object sender, System.EventArgs e)
        {
            // With the picture box as its parent, the label's Transparent background shows the
            // image instead of the form; the label's Location is then measured from the picture
            // box's corner.
            loginLabel.Parent = pictureBox1;
            loginLabel.BackColor = Color.Transparent;
        }

        #endregion

        /// <summary>
        /// Disposes the designer container's components only when called from Dispose, not from a
        /// finalizer, then lets Form release the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Control names and resource keys come from DecodeBase64Unicode, and each control passes
        /// the same decoded string to ApplyResources and to Name. Resource lookups keep working
        /// only while that string matches the keys in the form's resource file. Layout is suspended
        /// at the start and resumed at the end, so all positions are applied in one pass.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PasswordChangeForm));
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.loginLabel = new System.Windows.Forms.Label();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.cancelButton = new System.Windows.Forms.Button();
            this.okButton = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.PasswordVerify = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.textPassword = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::MinoLix.SecureMe.Properties.Resources.Login;
            resources.ApplyResources(this.pictureBox1, TextHelpers.DecodeBase64Unicode("cABpAGMAdAB1AHIAZQBCAG8AeAAxAA=="));
            this.pictureBox1.Name = TextHelpers.DecodeBase64Unicode("cABpAGMAdAB1AHIAZQBCAG8AeAAxAA==");
            this.pictureBox1.TabStop = false;
            // 
            // loginLabel
            // 
            this.loginLabel.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.loginLabel, TextHelpers.DecodeBase64Unicode("bABiAGwATABvAGcAaQBuAA=="));
            this.loginLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.loginLabel.Name = TextHelpers.DecodeBase64Unicode("bABiAGwATABvAGcAaQBuAA==");
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1});
            resources.ApplyResources(this.statusStrip1, TextHelpers.DecodeBase64Unicode("cwB0AGEAdAB1AHMAUwB0AHIAaQBwADEA"));
            this.statusStrip1.Name = TextHelpers.DecodeBase64Unicode("cwB0AGEAdAB1AHMAUwB0AHIAaQBwADEA");
            this.toolStripStatusLabel1.Name = TextHelpers.DecodeBase64Unicode("dABvAG8AbABTAHQAYQB0AHUAcwA=");
            resources.ApplyResources(this.toolStripStatusLabel1, TextHelpers.DecodeBase64Unicode("dABvAG8AbABTAHQAYQB0AHUAcwA="));
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.cancelButton, TextHelpers.DecodeBase64Unicode("YgB0AG4AQwBhAG4AYwBlAGwA"));
            this.cancelButton.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4AQwBhAG4AYwBlAGwA");
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // okButton
            // 
            resources.ApplyResources(this.okButton, TextHelpers.DecodeBase64Unicode("YgB0AG4ATwBLAA=="));
            this.okButton.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4ATwBLAA==");
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADMA"));
            this.label3.Name = TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADMA");
            // 
            // PasswordVerify
            // 
            resources.ApplyResources(this.PasswordVerify, TextHelpers.DecodeBase64Unicode("dAB5QTYFKYJxBQVWubJ4PZ4DnlLfWUDSUWRmAOcLAfH3HT=="));
            this.PasswordVerify.Name = TextHelpers.DecodeBase64Unicode("dAB5QTYFKYJxBQVWubJ4PZ4DnlLfWUDSUWRmAOcLAfH3HT==");
            this.PasswordVerify.Enter += new System.EventHandler(this.PasswordVerify_Enter);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADUA"));
            this.label5.Name = TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADUA");
            // 
            // textPassword
            // 
            resources.ApplyResources(this.textPassword, TextHelpers.DecodeBase64Unicode("dAA5LDCDQDWePZJXbzJ1DP5OdaRrHU=="));
            this.textPassword.Name = TextHelpers.DecodeBase64Unicode("dAA5LDCDQDWePZJXbzJ1DP5OdaRrHU==");
            this.textPassword.Enter += new System.EventHandler(this.textPassword_Enter);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADQA"));
            this.label4.Name = TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADQA");
            // 
            // PasswordChangeForm
            // 
            this.AcceptButton = this.okButton;
            resources.ApplyResources(this, TextHelpers.DecodeBase64Unicode("JAB0AGgAaQBzAA=="));
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.cancelButton;
            this.Controls.Add(this.label3);
            this.Controls.Add(this.PasswordVerify);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.textPassword);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.loginLabel);
            this.Controls.Add(this.pictureBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = TextHelpers.DecodeBase64Unicode("UABhAHMAcwB3AG8AcgBkAFUAcABkAGEAdABlAEYAbwByAG0A");
            this.Load += new System.EventHandler(this.PasswordChangeForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Selecting all text on entry lets typing replace an earlier entry, which matters after a
        /// rejected attempt leaves text in the box.
        /// </summary>
        private void textPassword_Enter(object sender, EventArgs e)
        {
            this.textPassword.SelectAll();
        }

        private void PasswordVerify_Enter(object sender, EventArgs e)
        {
            this.PasswordVerify.SelectAll();
        }
    }
}
