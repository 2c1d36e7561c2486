/*
 * Shows a modal sign-on dialog that reads a user name and password and passes them to the logon
 * session taken from the component. It turns the session's result into a DialogResult and, on the
 * paths that accept the user, into AuthenticatedUser. When the component's policy asks for a combo
 * box, the Load handler fills it from the user service and hides the text box. The combo's text is
 * copied into that hidden text box, which stays the only name source the OK handler reads. Some
 * results lead through a password change dialog before the user is accepted.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;
using MinoLix.SecureMe.Properties;
using System.Globalization;
using System.Collections.ObjectModel;
using LocalizedResources2;
using PasswordChange;
using Utilities;

namespace LogOnForms
{
    /// <summary>
    /// LogOn form.
    /// </summary>
    internal class LogOnForm : Form
    {
        private IContainer components;
        private Button buttonOK;
        private PictureBox pictureBox1;
        private Button buttonCancel;
        private Label label1;
        private TextBox textBoxUserName;
        private TextBox textBoxPassword;
        private Label label2;
        private Label labelLogin;
        private StatusStrip statusStrip1;
        private ToolStripStatusLabel toolStripStatusLabel;
        private ComboBox comboBoxUser;
        private Label labelWelcomeMessage;

        /// <summary>
        /// Taken from the component once in the constructor and used for every OK press, so all
        /// attempts made in one showing of the form go to the same session.
        /// </summary>
        private readonly ILogonSession mLogonSession;

        // component
        private readonly ISecureMe component;
        //Override current user
        private readonly bool overrideCurrentUser;

        /// <summary>
        /// The logged in user.
        /// </summary>
        public IUser AuthenticatedUser;

        /// <summary>
        /// Initializes a new instance of the <see cref="LogOnForm"/> class.
        /// </summary>
        /// <param name="p_component">The SecureMe component.</param>
        public LogOnForm(ISecureMe p_component, bool p_overrideCurrentUser)
        {
            // InitializeComponent runs first so every control exists before any handler can fire;
            // the component must not be null, since GetLogonSession is called on it at once.
            InitializeComponent();
            component = p_component;
            mLogonSession = component.GetLogonSession();
            overrideCurrentUser = p_overrideCurrentUser;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls and applies their text, sizes and positions from the form's
        /// resources, under keys produced by DecodeBase64Unicode that are also used as control
        /// names. Both AcceptButton and CancelButton are set, so Enter presses OK and Escape
        /// triggers Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(LogOnForm));
            buttonOK = new Button();
            buttonCancel = new Button();
            label1 = new Label();
            textBoxUserName = new TextBox();
            textBoxPassword = new TextBox();
            label2 = new Label();
            labelLogin = new Label();
            statusStrip1 = new StatusStrip();
            toolStripStatusLabel = new ToolStripStatusLabel();
            comboBoxUser = new ComboBox();
            pictureBox1 = new PictureBox();
            labelWelcomeMessage = new Label();
            statusStrip1.SuspendLayout();
            ((ISupportInitialize)pictureBox1).BeginInit();
            SuspendLayout();
            // 
            // buttonOK
            // 
            resources.ApplyResources(buttonOK, TextHelpers.DecodeBase64Unicode("YgB0AG4ATwBLAA=="));
            buttonOK.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4ATwBLAA==");
            buttonOK.UseVisualStyleBackColor = true;
            buttonOK.Click += new EventHandler(buttonOK_Click);
            // 
            // buttonCancel
            // 
            buttonCancel.DialogResult = DialogResult.Cancel;
            resources.ApplyResources(buttonCancel, TextHelpers.DecodeBase64Unicode("YgB0AG4AQwBhAG4AYwBlAGwA"));
            buttonCancel.Name = TextHelpers.DecodeBase64Unicode("YgB0AG4AQwBhAG4AYwBlAGwA");
            buttonCancel.UseVisualStyleBackColor = true;
            buttonCancel.Click += new EventHandler(buttonCancel_Click);
            // 
            // label1
            // 
            resources.ApplyResources(label1, TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADEA"));
            label1.Name = TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADEA");
            // 
            // textBoxUserName
            // 
            resources.ApplyResources(textBoxUserName, TextHelpers.DecodeBase64Unicode("dAB4AHQAVQBzAGUAcgBOAGEAbQBlAA=="));
            textBoxUserName.Name = TextHelpers.DecodeBase64Unicode("dAB4AHQAVQBzAGUAcgBOAGEAbQBlAA==");
            textBoxUserName.Enter += new EventHandler(textBoxUserName_Enter);
            // 
            // textBoxPassword
            // 
            resources.ApplyResources(textBoxPassword, TextHelpers.DecodeBase64Unicode("dAA5LDCDQDWePZJXbzJ1DP5OdaRrHU=="));
            textBoxPassword.Name = TextHelpers.DecodeBase64Unicode("dAA5LDCDQDWePZJXbzJ1DP5OdaRrHU==");
            textBoxPassword.Enter += new EventHandler(textBoxPassword_Enter);
            // 
            // label2
            // 
            resources.ApplyResources(label2, TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADIA"));
            label2.Name = TextHelpers.DecodeBase64Unicode("bABhAGIAZQBsADIA");
            // 
            // labelLogin
            // 
            labelLogin.BackColor = Color.White;
            resources.ApplyResources(labelLogin, TextHelpers.DecodeBase64Unicode("bABiAGwATABvAGcAaQBuAA=="));
            labelLogin.ForeColor = Color.FromArgb(0, 0, 192);
            labelLogin.Name = TextHelpers.DecodeBase64Unicode("bABiAGwATABvAGcAaQBuAA==");
            // 
            // statusStrip1
            // 
            statusStrip1.Items.AddRange(new ToolStripItem[] { toolStripStatusLabel });
            resources.ApplyResources(statusStrip1, TextHelpers.DecodeBase64Unicode("cwB0AGEAdAB1AHMAUwB0AHIAaQBwADEA"));
            statusStrip1.Name = TextHelpers.DecodeBase64Unicode("cwB0AGEAdAB1AHMAUwB0AHIAaQBwADEA");
            // 
            // toolStripStatusLabel
            // 
            toolStripStatusLabel.Name = TextHelpers.DecodeBase64Unicode("dABvAG8AbABTAHQAYQB0AHUAcwA=");
            resources.ApplyResources(toolStripStatusLabel, TextHelpers.DecodeBase64Unicode("dABvAG8AbABTAHQAYQB0AHUAcwA="));
            // 
            // comboBoxUser
            // 
            comboBoxUser.FormattingEnabled = true;
            resources.ApplyResources(comboBoxUser, TextHelpers.DecodeBase64Unicode("YwBtAGIAVQBzAGUAcgA="));
            comboBoxUser.Name = TextHelpers.DecodeBase64Unicode("YwBtAGIAVQBzAGUAcgA=");
            comboBoxUser.SelectedIndexChanged += new EventHandler(comboBoxUser_SelectedIndexChanged);
            comboBoxUser.Enter += new EventHandler(comboBoxUser_Enter);
            comboBoxUser.TextChanged += new EventHandler(comboBoxUser_TextChanged);
            // 
            // pictureBox1
            // 
            pictureBox1.Image = Resources.lKSaKeadTn;
            resources.ApplyResources(pictureBox1, TextHelpers.DecodeBase64Unicode("cABpAGMAdAB1AHIAZQBCAG8AeAAxAA=="));
            pictureBox1.Name = TextHelpers.DecodeBase64Unicode("cABpAGMAdAB1AHIAZQBCAG8AeAAxAA==");
            pictureBox1.TabStop = false;
            // 
            // labelWelcomeMessage
            // 
            resources.ApplyResources(labelWelcomeMessage, TextHelpers.DecodeBase64Unicode("bABiAGwAVwBlAGwAYwBvAG0AZQBNAGUAcwBzAGEAZwBlAA=="));
            labelWelcomeMessage.BorderStyle = BorderStyle.Fixed3D;
            labelWelcomeMessage.Name = TextHelpers.DecodeBase64Unicode("bABiAGwAVwBlAGwAYwBvAG0AZQBNAGUAcwBzAGEAZwBlAA==");
            // 
            // LogOnForm
            // 
            AcceptButton = buttonOK;
            resources.ApplyResources(this, TextHelpers.DecodeBase64Unicode("JAB0AGgAaQBzAA=="));
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = buttonCancel;
            Controls.Add(labelWelcomeMessage);
            Controls.Add(comboBoxUser);
            Controls.Add(statusStrip1);
            Controls.Add(labelLogin);
            Controls.Add(textBoxPassword);
            Controls.Add(label2);
            Controls.Add(textBoxUserName);
            Controls.Add(label1);
            Controls.Add(buttonCancel);
            Controls.Add(pictureBox1);
            Controls.Add(buttonOK);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = TextHelpers.DecodeBase64Unicode("TABvAGcAbwBuAEYAbwByAG0A");
            Load += new EventHandler(LogOnControl_Load);
            statusStrip1.ResumeLayout(false);
            statusStrip1.PerformLayout();
            ((ISupportInitialize)pictureBox1).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        private void LogOnControl_Load(object sender, EventArgs e)
        {
            // Parenting the label to the picture box makes the Transparent back color show the
            // picture behind it rather than the form background.
            labelLogin.Parent = pictureBox1;
            labelLogin.BackColor = Color.Transparent;

            if (component.Policies.UseComboForLogOn)
            {
                textBoxUserName.Visible = false;
                comboBoxUser.Visible = true;
                // The names listed here only fill the drop-down; the text sent to the logon is
                // textBoxUserName, kept in step by comboBoxUser_TextChanged.
                IUserService userService = ServiceCreator.GetUserService();
                Collection<string> userList = userService.GetUserList();
                foreach (string userName in userList)
                {
                    comboBoxUser.Items.Add(userName);
                }
            }

            this.Visible = true;
            if (!string.IsNullOrEmpty(component.Policies.WelcomeMessage))
            {
                labelWelcomeMessage.Text = component.Policies.WelcomeMessage;
                labelWelcomeMessage.Visible = true;
            }
            else
            {
                // Without a message the form shrinks by the label's height; a 30-pixel label, for
                // example, takes 30 pixels off the form height.
                this.Height -= labelWelcomeMessage.Height;
            }
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            IUser userLogon;
            // The result decides whether the dialog stays open. A rejected attempt leaves
            // DialogResult None, so the user can try again; Cancel closes the dialog without a
            // user, and every other result reaches the end and closes it with OK.
            LogonAttemptResult attemptResult = mLogonSession.UserLogon(textBoxUserName.Text, textBoxPassword.Text, out userLogon, overrideCurrentUser);

            switch (attemptResult)
            {
                case LogonAttemptResult.UserDoestNotExists:
                    MessageBox.Show(LocalizedStrings.LocalizedText17,
                            LocalizedStrings.LocalizedText14,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation);
                    // Only the visible name control gets focus, so the user can correct the name;
                    // the password field is left as typed.
                    if (textBoxUserName.Visible)
                       textBoxUserName.Focus();
                    if (comboBoxUser.Visible)
                        comboBoxUser.Focus();
                    DialogResult = DialogResult.None;
                    return;
                case LogonAttemptResult.PasswordNotUnique:
                    MessageBox.Show(LocalizedStrings.LocalizedText44,
                        LocalizedStrings.LocalizedText14,
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    DialogResult = DialogResult.None;
                    return;
                case LogonAttemptResult.UserIsDisabled:
                    MessageBox.Show(LocalizedStrings.LocalizedText01,
                        LocalizedStrings.LocalizedText14,
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    // A disabled account closes the dialog as Cancel after the warning, unlike the
                    // rejections that keep it open.
                    DialogResult = DialogResult.Cancel;
                    return;
                case LogonAttemptResult.PasswordIncorrect:
                    MessageBox.Show(LocalizedStrings.LocalizedText17,
                        LocalizedStrings.LocalizedText14,
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    DialogResult = DialogResult.None;
                    return;
                // Here the dialog closes as Cancel without any message from this form.
                case LogonAttemptResult.MaxLogOnAttemptsReached:
                    DialogResult = DialogResult.Cancel;
                    return;
                case LogonAttemptResult.AccountWasLocked:
                    MessageBox.Show(LocalizedStrings.LocalizedText02,
                        LocalizedStrings.LocalizedText14,
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    DialogResult = DialogResult.None;
                    return;
                // Both lock results show the same text and keep the dialog open for another try.
                case LogonAttemptResult.AccountIsLocked:
                    MessageBox.Show(LocalizedStrings.LocalizedText02,
                        LocalizedStrings.LocalizedText14,
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    DialogResult = DialogResult.None;
                    return;
                case LogonAttemptResult.PasswordNeedsReset:
                    // The user counts as signed in only if the password change dialog returns OK.
                    // Otherwise control also falls out of the switch, so the dialog closes with OK
                    // while AuthenticatedUser stays unset.
                    if (ChangePassword(userLogon))
                    {
                        AuthenticatedUser = userLogon;
                        break;
                    }
                    break;
                // Follows the same rule as PasswordNeedsReset: AuthenticatedUser is set only when
                // ChangePassword returns true.
                case LogonAttemptResult.PasswordExpired:
                    if (ChangePassword(userLogon))
                    {
                        AuthenticatedUser = userLogon;
                        break;
                    }
                    break;
                case LogonAttemptResult.LogOnSuccessful:
                    // A count above zero triggers the prompt; zero or less skips it and signs the
                    // user in directly.
                    int passwordMayExpireDays = userLogon.PasswordExpirationDaysLeft();
                    if (passwordMayExpireDays > 0)
                    {
                        // The placeholder produced by DecodeBase64Unicode is replaced with the day
                        // count formatted in the current culture, so 5 becomes "5". Button2 makes
                        // No the default, so pressing Enter keeps the current password.
                        if (MessageBox.Show(LocalizedStrings.LocalizedText49.Replace(TextHelpers.DecodeBase64Unicode("QABkAGEAeQBzAA=="), passwordMayExpireDays.ToString(CultureInfo.CurrentCulture)),
                            LocalizedStrings.LocalizedText40, MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                        {
                            if (ChangePassword(userLogon))
                            {
                                AuthenticatedUser = userLogon;
                                break;
                            }
                            // The current password is still valid, so cancelling the change
                            // still signs the user in.
                            AuthenticatedUser = userLogon;
                        }
                        else
                        {
                            AuthenticatedUser = userLogon;
                            break;
                        }
                    }
                    else
                    {
                        AuthenticatedUser = userLogon; 
                        break;
                    }
                    break; // to satisfy compiler
            }
            DialogResult = DialogResult.OK;
        }

        private bool ChangePassword(IUser user)
        {
            // The form receives only the user name, and any result other than OK, including
            // closing the window, counts as no change.
            PasswordChangeForm form = new PasswordChangeForm(component,user.UserName);
            if (form.ShowDialog() == DialogResult.OK)
            {
                return true;
            }
            return false;
        }

        private void comboBoxUser_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Choosing a name moves focus to the password field; any exception from Focus is
                // swallowed, so the selection change always completes.
                textBoxPassword.Focus();
            }
            catch
            {
            }
        }

        private void comboBoxUser_Enter(object sender, EventArgs e)
        {
            comboBoxUser.SelectAll();
        }

        private void textBoxPassword_Enter(object sender, EventArgs e)
        {
            textBoxPassword.SelectAll();
        }

        private void textBoxUserName_Enter(object sender, EventArgs e)
        {
            textBoxUserName.SelectAll();
        }

        private void comboBoxUser_TextChanged(object sender, EventArgs e)
        {
            // Mirrors every combo edit into the hidden text box, because buttonOK_Click reads the
            // name only from textBoxUserName.
            textBoxUserName.Text = comboBoxUser.Text;
        }
    }
}
