/*
 * Drives the component's editor, log-on and console windows as a user would, then checks the
 * objects the dialogs were given by ref. Each editor test builds a form, shows it without
 * blocking, sets its controls through their fields and presses the accept or cancel button. The
 * modal log-on dialogs cannot be driven from the test thread, which blocks inside ShowLogOn.
 * Answer therefore posts each step to the window thread from a background thread. There are two
 * Field helpers: one finds a custom-field control by its key's name, the other reads a private
 * field by reflection.
 */
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using MinoLix.Controls.FlexForm.Controls;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;
using UserModels;
using Xunit;

// The component's dialogs, driven as a user would: shown, filled in, then OK or Cancel pressed.
public partial class SecureMeTests
{
    /// <summary>
    /// Button.PerformClick only raises Click when the button can be selected, which needs a visible
    /// form, so every dialog goes through this before its buttons are pressed. Show returns at
    /// once, unlike ShowDialog, so the test keeps control.
    /// </summary>
    private static T Shown<T>(T form) where T : Form
    {
        form.Show();
        return form;
    }

    // The user editor lists the roles of the database, so its tests run on one.
    private static void UseDatabase()
    {
        // The tests find these two custom fields and the Testers role by exactly these names.
        NewComponentOnDatabase();
        ComponentCreator.Client.AddUserCustomField("Phone", "Phone number", FieldType.Text);
        ComponentCreator.Client.AddUserCustomField("Member", "Club member", FieldType.Bool);
        ServiceCreator.GetRoleService().InsertRole(new Roles.Role { Name = "Testers" });
    }

    private static IControl Field(UserEditor.UserEditDialog dialog, string name)
    {
        // Single throws when no field, or more than one, has that name, so a renamed custom field
        // fails the test here rather than later.
        return dialog.fields.Single(f => f.Key.Name == name).Value;
    }

    [Fact]
    public void UserEditor_Ok_WritesTheUserInPlace()
    {
        UseDatabase();
        IUser user = new SecureUser();

        using (var dialog = Shown(new UserEditor.UserEditDialog(ref user, true)))
        {
            dialog.userName.Text = "grace";
            dialog.password.Text = "Pw-1";
            dialog.disabled.Checked = true;
            Field(dialog, "Phone").Text = "555 1234";
            ((ICheckBox)Field(dialog, "Member")).Checked = true;
            // The role's position in the list depends on every role in the database, so it is
            // looked up by name instead of by a fixed index.
            dialog.roles.SetItemChecked(dialog.roles.Items.Cast<IRole>().ToList().FindIndex(r => r.Name == "Testers"), true);
            ((Button)dialog.AcceptButton).PerformClick();
            Assert.Equal(DialogResult.OK, dialog.DialogResult);
        }

        Assert.Equal("grace", user.UserName);
        Assert.True(user.Disabled);
        // In this component Encrypt turns a stored value back into plain text, so this reads the
        // saved password back.
        Assert.Equal("Pw-1", ComponentCreator.Client.Encrypt(((SecureUser)user).EncryptedPassword));
        Assert.Equal("555 1234", user.Properties["Phone"]);
        // A Bool custom field is stored as the string "True", not as a bool.
        Assert.Equal("True", user.Properties["Member"]);
        Assert.Equal("Testers", user.Roles.Single().Name);
    }

    [Fact]
    public void UserEditor_Cancel_LeavesTheUserUnchanged()
    {
        UseDatabase();
        // ExtendedProperties holds the fields percent-encoded; the dialog shows "555%201234" as
        // "555 1234", as the first assertion checks.
        IUser user = new SecureUser { UserName = "grace", Password = "Pw-1", ExtendedProperties = "Phone=555%201234" };

        using (var dialog = Shown(new UserEditor.UserEditDialog(ref user, false)))
        {
            Assert.Equal("555 1234", Field(dialog, "Phone").Text);
            dialog.userName.Text = "ada";
            dialog.password.Text = "other";
            Field(dialog, "Phone").Text = "999";
            ((Button)dialog.CancelButton).PerformClick();
        }

        Assert.Equal("grace", user.UserName);
        Assert.Equal("Pw-1", user.Password);
        Assert.Equal("Phone=555%201234", user.ExtendedProperties);
        // Cancel must leave the raw string and the Properties collection as they were, even though
        // the dialog decoded and edited the Phone field.
        Assert.Empty(user.Properties);
    }

    [Fact]
    public void PolicyEditor_WritesTheValueAsItsDataType_OnlyOnOk()
    {
        ComponentCreator.NewComponent();
        IPolicy[] policies = ComponentCreator.Client.Policies.ToArray();
        IPolicy number = policies.First(p => p.DataType == PolicyDataType.Number);
        IPolicy flag = policies.First(p => p.DataType == PolicyDataType.Boolean);

        // The Number policy is accepted with 5 and the Boolean one is cancelled after being
        // checked, so only the first change may reach its policy.
        using (var editor = Shown(new PolicyEditor.PolicyEditorForm(ref number)))
        {
            ((NumericUpDown)editor.editor).Value = 5;
            ((Button)editor.AcceptButton).PerformClick();
        }
        using (var editor = Shown(new PolicyEditor.PolicyEditorForm(ref flag)))
        {
            ((CheckBox)editor.editor).Checked = true;
            ((Button)editor.CancelButton).PerformClick();
        }

        Assert.Equal(5, number.Value);
        Assert.Equal(false, flag.Value);
    }

    [Fact]
    public void RoleEditor_GivesTheRoleTheCheckedAuthorizations()
    {
        ISecureMe component = ComponentCreator.NewComponent();
        component.AddAuthorization(1, "Edit", "Change records", "Records");
        component.AddAuthorization(2, "Print", "Print reports", "Reports");
        component.AddAuthorization(3, "Delete", "Remove records", "Records");
        IRole role = new Roles.Role();
        // The role starts with Delete (id 3). Items 0, 1 and 2 hold ids 1, 2 and 3, so checking
        // the first two and unchecking the third must give exactly {1, 2}; Delete is removed.
        role.Authorizations.AddAuthorization("Delete", 3);

        using (var editor = Shown(new RoleEditor.RoleEditorForm(ref role)))
        {
            editor.name.Text = "Clerk";
            editor.authorizations.SetItemChecked(0, true);
            editor.authorizations.SetItemChecked(1, true);
            editor.authorizations.SetItemChecked(2, false);
            ((Button)editor.AcceptButton).PerformClick();
            Assert.Equal(DialogResult.OK, editor.DialogResult);
        }

        Assert.Equal("Clerk", role.Name);
        Assert.Equal(new[] { 1, 2 }, role.Authorizations.Select(a => a.Id).OrderBy(i => i));
    }

    private static FieldInfo Field(object owner, string name)
    {
        // Returns null when the type has no private instance field of that name, and Answer relies
        // on this to tell a known dialog from any other window.
        return owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance);
    }

    // Every 200 ms, on the window thread: fills the open dialog's text boxes (by field name) with the next
    // step's values and presses OK; closes any other window (a message box), and all once no step is left.
    private static void Answer(params string[][] steps)
    {
        Queue<string[]> queue = new Queue<string[]>(steps);
        MethodInvoker step = delegate
        {
            // The last open form is taken as the one on top, that is, the dialog opened most
            // recently.
            Form top = Application.OpenForms.Cast<Form>().LastOrDefault();
            if (top == null)
                return;
            // A window without the next step's first field, or any window once the steps are used
            // up, is closed instead of filled, so the modal loops can end.
            if (queue.Count == 0 || Field(top, queue.Peek()[0]) == null)
            {
                top.Close();
                return;
            }
            string[] values = queue.Dequeue();
            // Each step is a flat list of pairs: a private TextBox field name, then the text to
            // type into it.
            for (int i = 0; i < values.Length; i += 2)
                ((TextBox)Field(top, values[i]).GetValue(top)).Text = values[i + 1];
            ((Button)top.AcceptButton).PerformClick();
        };
        // A background thread keeps polling while steps remain or windows are open, and as a
        // background thread it cannot keep the test process alive.
        new Thread(delegate ()
        {
            while (queue.Count > 0 || Application.OpenForms.Count > 0)
            {
                Thread.Sleep(200);
                Form any = Application.OpenForms.Cast<Form>().FirstOrDefault();
                // Controls may only be touched on the thread that owns them, so the step is posted
                // with BeginInvoke. That needs a created handle; a form still being set up is
                // retried on the next tick.
                if (any != null && any.IsHandleCreated)
                    any.BeginInvoke(step);
            }
        }) { IsBackground = true }.Start();
    }

    [Fact]
    public void LogOnAndChangePasswordDialogs_StayOpenAfterARejectedTry()
    {
        ISecureMe component = NewComponentOnDatabase();
        AddUser("ann", "Secret1!", u => u.ResetPassword = true);

        // Wrong password, then the right one; because ann must reset her password, a mismatched
        // pair of new passwords, then a matching one. The later steps only find their fields if
        // each dialog stays open after the rejected try.
        Answer(new[] { "textBoxUserName", "ann", "textBoxPassword", "wrong" }, new[] { "textBoxPassword", "Secret1!" },
            new[] { "textPassword", "Newer2!x", "PasswordVerify", "Newer2!y" }, new[] { "PasswordVerify", "Newer2!x" });
        Assert.Equal("ann", component.ShowLogOn().UserName);
        Assert.Equal(LogonAttemptResult.LogOnSuccessful, Logon(component.GetLogonSession(), "ann", "Newer2!x"));
    }

    [Fact]
    public void Console_EnablesOnlyTheTabsAskedFor_AndShowsTheAuditTrailsButtons()
    {
        NewComponentOnDatabase();
        using (var console = new Views.MainForm(true, false, false, true))
        {
            Management.ManagementPanel panel = console.Controls.OfType<Management.ManagementPanel>().Single();
            TabControl tabs = panel.Controls.OfType<TabControl>().Single();

            // The four constructor flags map in order onto the four tab pages.
            Assert.Equal(new[] { true, false, false, true }, tabs.TabPages.Cast<TabPage>().Select(t => t.Enabled));
            Shown(console);
            // Screen rectangles are only meaningful once the window is shown and the page is
            // selected. Each button must lie wholly inside the selected page, so a button clipped
            // or pushed off the page fails.
            tabs.SelectedIndex = 3;
            foreach (string name in new[] { "btnSearch", "btnPurge" })
            {
                Control button = (Control)Field(panel, name).GetValue(panel);
                Assert.True(tabs.SelectedTab.RectangleToScreen(tabs.SelectedTab.ClientRectangle).Contains(button.RectangleToScreen(button.ClientRectangle)), name);
            }
        }
    }
}
