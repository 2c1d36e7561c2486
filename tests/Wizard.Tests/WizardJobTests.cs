/*
 * Drives the setup wizard from its first page through its own buttons, grids and text boxes,
 * reading its private fields by name through reflection. OpenAt presses Next and fills the pages
 * it passes with values they accept, so a test can start on any page with a new database on the
 * configured SQL Server. Answering runs a step while a Windows Forms timer waits for each modal
 * window the step opens. For each window it optionally fills it, presses the named button, and
 * records the message or window type in order. Expected message texts come from the wizard's own
 * resources through Texts.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTabControl;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Wizard;
using Xunit;

// The wizard's jobs, driven through its own buttons and grids from the start, on the SQL Server named by
// SECUREME_SQL_SERVER, SECUREME_SQL_USER and SECUREME_SQL_PASSWORD. Modal windows are answered from a timer.
public class WizardJobTests
{
    static readonly ResourceManager Texts = new ResourceManager("MinoLix.SecureMe.Wizard.WizardFiles", typeof(frmWizard).Assembly);

    /// <summary>
    /// Looks the field up by its exact name, public or not. An unknown name makes GetField return
    /// null, so the call throws NullReferenceException; a field of another type fails the cast.
    /// </summary>
    static T Get<T>(frmWizard w, string name)
    {
        return (T)typeof(frmWizard).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(w);
    }

    static void Click(frmWizard w, string button) { Get<Button>(w, button).PerformClick(); }
    static void Type(frmWizard w, string box, string text) { Get<TextBoxBase>(w, box).Text = text; }
    /// <summary>
    /// Index of the selected page: 0 for the first, 7 for the last one used here.
    /// </summary>
    static int Tab(frmWizard w) { return Get<UltraTabControl>(w, "WizardControl").SelectedTab.Index; }
    static string TempFile(string ext) { return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ext); }

    static frmWizard Open()
    {
        var w = new frmWizard("en");
        w.Show();
        return w;
    }

    /// <summary>
    /// Each call names a new catalog, "Wizard" plus 32 hex digits, so every walk through the
    /// connection page gets its own database. A ConnectTimeout of 5 seconds keeps a server that
    /// does not answer from holding a test long.
    /// </summary>
    static SqlConnectionStringBuilder Server(string server = null)
    {
        Assert.False(string.IsNullOrEmpty(Environment.GetEnvironmentVariable("SECUREME_SQL_SERVER")), "SECUREME_SQL_SERVER is not set");
        return new SqlConnectionStringBuilder
        {
            DataSource = server ?? Environment.GetEnvironmentVariable("SECUREME_SQL_SERVER"),
            InitialCatalog = "Wizard" + Guid.NewGuid().ToString("N"),
            UserID = Environment.GetEnvironmentVariable("SECUREME_SQL_USER"),
            Password = Environment.GetEnvironmentVariable("SECUREME_SQL_PASSWORD"),
            ConnectTimeout = 5,
        };
    }

    // Walks forward to the tab with working values: a new database, one authorization and custom field, keys, a proxy path.
    static frmWizard OpenAt(int tab, string proxyFile = null)
    {
        var w = Open();
        // The page is read again after each Next and filled before the following click. The loop
        // ends only when the index reaches tab, so every filled value must let Next move on.
        // OpenAt(3), for example, fills pages 1, 2 and 3 and stops; pages 5 and 7 get nothing.
        while (Tab(w) < tab)
        {
            Click(w, "btnNext");
            switch (Tab(w))
            {
                case 1: Type(w, "txtConnectionString", Server().ConnectionString); break;
                case 2:
                    var auth = Get<UltraGrid>(w, "gridAuthorization").Rows[0];
                    auth.Cells["Name"].Value = "Read Only"; auth.Cells["Description"].Value = "Can read"; auth.Cells["Category"].Value = "General";
                    break;
                case 3: Get<UltraGrid>(w, "gridCustomField").Rows[0].Cells["Caption"].Value = "Phone"; break;
                // The pass phrase has 13 characters and the initial vector 16. The encryption test
                // shows 9 and 15 characters are refused.
                case 4: Type(w, "txtPassPhrase", "a pass phrase"); Type(w, "txtSaltValue", "salt"); Type(w, "txtInitialVector", "0123456789abcdef"); break;
                case 6: Type(w, "txtSaveAs", proxyFile ?? TempFile(".cs")); break;
            }
        }
        return w;
    }

    // Runs the action while a timer answers each modal window it opens: fill sets the window up, then the button
    // named next in answers is pressed. Returns each window's message, or its type name when it is no message box.
    static List<string> Answering(Action action, Action<Form> fill, params string[] answers)
    {
        var seen = new List<string>();
        Form last = null;
        using (var timer = new Timer { Interval = 100 })
        {
            timer.Tick += (s, e) =>
            {
                // Takes the newest visible modal window other than the one answered last, so a
                // window still closing after its click is not answered twice.
                Form f = Application.OpenForms.Cast<Form>().LastOrDefault(x => x.Modal && x.Visible && x != last);
                if (f == null || seen.Count == answers.Length) return;
                // Button texts are compared without the ampersand that marks an access key, so
                // "&Yes" matches "Yes". Without a match, for instance before the window has built
                // its buttons, the next tick tries again.
                Button b = Controls(f).OfType<Button>().FirstOrDefault(x => x.Text.Replace("&", "") == answers[seen.Count]);
                if (b == null) return;
                // A window that carries a private msgbox_text field gives that text; any other
                // window gives its type name.
                FieldInfo message = f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                seen.Add(message != null ? (string)message.GetValue(f) : f.GetType().Name);
                last = f;
                if (fill != null) fill(f);
                b.PerformClick();
            };
            timer.Start();
            // The action runs on the test thread. A modal window it shows runs its own message
            // loop, and that loop is what lets the timer tick.
            action();
        }
        return seen;
    }

    static List<string> Answering(Action action, params string[] answers) { return Answering(action, null, answers); }

    static IEnumerable<Control> Controls(Control c)
    {
        // Every descendant, walked depth first, each control listed before its children.
        return c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(Controls(x)));
    }

    // A file dialog's name box takes a full path.
    static Action<Form> FileName(string path)
    {
        // Only editable drop-down combo boxes get the path; drop-down-list boxes keep their
        // choice.
        return f => { foreach (var box in Controls(f).OfType<ComboBox>().Where(c => c.DropDownStyle == ComboBoxStyle.DropDown)) box.Text = path; };
    }

    [Fact]
    public void NextAndBack_WalkTheEightPages_AndTheTablesAndProceduresAreBuilt()
    {
        string proxy = TempFile(".cs");
        var w = OpenAt(7, proxy);
        Assert.True(Get<Button>(w, "btnFinish").Visible);
        Assert.True(Get<Button>(w, "btnSecurityConsole").Enabled);   // the component read its policies through the procedures
        using (var conn = new SqlConnection(Get<TextBox>(w, "txtConnectionString").Text))
        using (var cmd = new SqlCommand("SELECT COUNT(*) FROM SecurityUsers", conn))
        {
            conn.Open();
            // The tables exist but hold no user yet; COUNT(*) comes back as a boxed int.
            Assert.Equal(0, (int)cmd.ExecuteScalar());
        }
        // Seven Back clicks, each checked against the page index it lands on, down to 0.
        for (int tab = 6; tab >= 0; tab--)
        {
            Click(w, "btnBack");
            Assert.Equal(tab, Tab(w));
        }
        Assert.False(Get<Button>(w, "btnBack").Enabled);
        Answering(() => Click(w, "btnCancel"), "Yes");
        Assert.False(File.Exists(proxy));   // cancelling takes back the proxy the wizard wrote
    }

    [Fact]
    public void Cancel_AsksAndCloses_AndKeepsAFileTheWizardDidNotWrite()
    {
        string mine = TempFile(".cs");
        File.WriteAllText(mine, "// mine");
        var w = Open();
        // Set on page 0 directly, since the field is reachable whatever page is shown.
        Type(w, "txtSaveAs", mine);
        // "No" keeps the wizard open, and the one window answered shows the wizard's cancel
        // question.
        Assert.Equal(new[] { Texts.GetString("msgCancelWizard") }, Answering(() => Click(w, "btnCancel"), "No"));
        Assert.False(w.IsDisposed);
        Answering(() => Click(w, "btnCancel"), "Yes");
        Assert.True(w.IsDisposed);
        Assert.Equal("// mine", File.ReadAllText(mine));
        File.Delete(mine);
    }

    [Fact]
    public void SavedValues_LoadAgain_AndAMissingFileGivesTheMessage()
    {
        string file = TempFile(".xml");
        var w = OpenAt(1);
        Type(w, "txtConnectionString", "Data Source=db;Initial Catalog=app");
        // The file dialog gets the path and Save, then the confirmation gets OK. Entry 0 belongs
        // to the dialog and entry 1 to the confirmation.
        Assert.Equal(Texts.GetString("msgSavedWizard"), Answering(() => Click(w, "btnSaveWizardValues"), FileName(file), "Save", "OK")[1]);
        w.Close();

        w = Open();
        // A name that does not exist gives msgLoadWizzard2 instead of the load confirmation.
        Assert.Equal(Texts.GetString("msgLoadWizzard2"), Answering(() => Click(w, "btnLoadWizardFiles"), FileName(file + ".missing"), "Open", "OK")[1]);
        Assert.Equal(Texts.GetString("msgLoadWizard"), Answering(() => Click(w, "btnLoadWizardFiles"), FileName(file), "Open", "OK")[1]);
        // OpenAt is not used here, so nothing types over the loaded connection string before page
        // 1 shows it.
        Click(w, "btnNext");
        Assert.Equal("Data Source=db;Initial Catalog=app", Get<TextBox>(w, "txtConnectionString").Text);
        w.Close();
        File.Delete(file);
    }

    [Fact]
    public void ConnectionString_IsBuilt_AndAWrongServerGivesTheError()
    {
        var w = OpenAt(1);
        Action<Form> fill = f =>
        {
            var boxes = Controls(f).OfType<TextBox>().ToList();
            // The first four text boxes in depth-first order get server, catalog, user and
            // password. "localhost,1" names port 1 on this machine.
            boxes[0].Text = "localhost,1"; boxes[1].Text = "app"; boxes[2].Text = "sa"; boxes[3].Text = "pw";
        };
        Assert.Equal(new[] { "frmSqlConnectionStringDialog" }, Answering(() => Click(w, "btnBuildConnectionString"), fill, "OK"));
        Assert.Equal("Data Source=localhost,1;Initial Catalog=app;Integrated Security=False;User ID=sa;Password=pw", Get<TextBox>(w, "txtConnectionString").Text);
        // Connect Timeout=2 makes the test connection to port 1 fail within about two seconds
        // instead of the default 15.
        Type(w, "txtConnectionString", Get<TextBox>(w, "txtConnectionString").Text + ";Connect Timeout=2");
        Assert.Equal(new[] { Texts.GetString("errConnection") }, Answering(() => Click(w, "btnTestConnection"), "OK"));
        w.Close();
    }

    [Fact]
    public void Authorizations_AreAddedEditedDeletedAndCleared()
    {
        var w = OpenAt(2);
        UltraGrid grid = Get<UltraGrid>(w, "gridAuthorization");
        UltraGridRow admin = grid.DisplayLayout.Bands[0].AddNew();   // as the add-new box does: the other cells stay empty
        admin.Cells["Name"].Value = "Admin";
        admin.Update();
        grid.Rows[0].Cells["Name"].Value = "Read";
        // This adds a third row, index 2, which is then made active and deleted after the Yes
        // answer.
        Click(w, "btnAddAuthorization");
        grid.ActiveRow = grid.Rows[2];
        Answering(() => Click(w, "btnDeleteAccess"), "Yes");
        // Two Next clicks leave page 2 for page 4. The list then holds the edited first row and
        // Admin in grid order, without the deleted row.
        Click(w, "btnNext");
        Click(w, "btnNext");
        Assert.Equal(new[] { "Read", "Admin" }, Get<List<MinoLix.SecureMe.WizardLib.Authorization>>(w, "authorization").Select(a => a.AuthorizationName));
        Click(w, "btnBack");
        Click(w, "btnBack");
        // After the Yes answer, the grid keeps one row and the authorization list is empty at
        // once.
        Answering(() => Click(w, "btnClearGrid"), "Yes");
        Assert.Equal(1, grid.Rows.Count);
        Assert.Empty(Get<List<MinoLix.SecureMe.WizardLib.Authorization>>(w, "authorization"));
        w.Close();
    }

    [Fact]
    public void CustomFields_AreAddedEditedDeletedAndCleared()
    {
        var w = OpenAt(3);
        UltraGrid grid = Get<UltraGrid>(w, "gridCustomField");
        Click(w, "btnAddCustomField");
        grid.Rows[1].Cells["Caption"].Value = "Born";
        grid.Rows[1].Cells["FieldType"].Value = "Date";
        Click(w, "btnAddCustomField");
        grid.ActiveRow = grid.Rows[2];
        Answering(() => Click(w, "btnDeleteCustomField"), "Yes");
        Click(w, "btnNext");
        // The first row's type reads Text, since only its caption Phone was set. The deleted third
        // row is not in the list.
        Assert.Equal(new[] { "Phone Text", "Born Date" }, Get<List<MinoLix.SecureMe.WizardLib.CustomField>>(w, "customField").Select(f => f.Caption + " " + f.CustomFieldType));
        Click(w, "btnBack");
        Answering(() => Click(w, "btnClearCustomField"), "Yes");
        Assert.Equal(1, grid.Rows.Count);
        Assert.Empty(Get<List<MinoLix.SecureMe.WizardLib.CustomField>>(w, "customField"));
        w.Close();
    }

    [Fact]
    public void CustomFields_AKeyThatIsNoNumber_GivesTheDataErrorWhenTheGridIsLeft_AndKeepsTheOldKey()
    {
        var w = OpenAt(3);
        UltraGrid grid = Get<UltraGrid>(w, "gridCustomField");
        UltraGridCell key = grid.Rows[0].Cells["Key"];
        grid.Focus();
        key.Activate();
        // OnKeyPress is protected, so reflection sends an 'a' keystroke into the active cell.
        // SelText then puts "bc" in place of the selection, leaving text that is no number.
        typeof(Control).GetMethod("OnKeyPress", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(grid, new object[] { new KeyPressEventArgs('a') });
        key.SelText = "bc";
        // Focusing another button leaves the grid, which is when the grid reports the data error
        // in a box answered with OK.
        Assert.StartsWith("Unable to update the cell value", Answering(() => Get<Button>(w, "btnDeleteCustomField").Focus(), "OK").Single());
        // The key keeps 1000, the first row's value before the edit.
        Assert.Equal(1000, key.Value);
        w.Close();
    }

    [Fact]
    public void Encryption_RefusesAShortPassPhraseOrInitialVector()
    {
        // Going to page 5 and back one page leaves page 4 with the valid values OpenAt typed, so
        // each change below is judged alone.
        var w = OpenAt(5);
        Click(w, "btnBack");
        // Nine characters disable Next. Eleven characters with a 15-character initial vector still
        // do. The 16-character vector enables Next again.
        Type(w, "txtPassPhrase", "too short");
        Assert.False(Get<Button>(w, "btnNext").Enabled);
        Type(w, "txtPassPhrase", "long enough");
        Type(w, "txtInitialVector", "0123456789abcde");
        Assert.False(Get<Button>(w, "btnNext").Enabled);
        Type(w, "txtInitialVector", "0123456789abcdef");
        Assert.True(Get<Button>(w, "btnNext").Enabled);
        w.Close();
    }

    [Fact]
    public void Account_OpensTheSecurityConsoleAndTheLogOnTest()
    {
        var w = OpenAt(5);
        // Each button opens a modal window, answered through its Close button. The single names
        // returned show that no message box came before it.
        Assert.Equal(new[] { "MainForm" }, Answering(() => Click(w, "btnSecurityConsole"), "Close"));
        Assert.Equal(new[] { "frmTestLogin" }, Answering(() => Click(w, "btnTestLogonScreen"), "Close"));
        w.Close();
    }

    [Fact]
    public void ProxyClass_InCSharpAndVB_IsShownCopiedAndWrittenOnFinish()
    {
        string cs = TempFile(".cs");
        var w = OpenAt(7, cs);
        // A blank authorization row is left out, and a quote or backslash in the keys stays as typed.
        for (int tab = 6; tab >= 2; tab--)
            Click(w, "btnBack");
        // AddNew followed by Update stores a row with every cell empty.
        Get<UltraGrid>(w, "gridAuthorization").DisplayLayout.Bands[0].AddNew().Update();
        Click(w, "btnNext");
        Click(w, "btnNext");
        Type(w, "txtPassPhrase", "a \"pass\" phrase\\");
        // Three Next clicks go from page 4 to page 7, where the proxy code box is filled again.
        for (int tab = 5; tab <= 7; tab++)
            Click(w, "btnNext");
        var code = Get<RichTextBox>(w, "txtProxyCode");
        // C# output uses verbatim strings: quotes are doubled and the backslash stays single. Read
        // Only becomes the enum member Read_Only.
        Assert.Contains("component.InitializeEncryption( @\"a \"\"pass\"\" phrase\\\", @\"salt\"", code.Text);
        Assert.Contains("component.AddAuthorization((int)AuthorizationList.Read_Only,\"Read Only\",\"Can read\",\"General\");", code.Text);
        using (var compiler = CodeDomProvider.CreateProvider("CSharp"))
        {
            // The written .cs file is compiled in memory against System.dll and the component's
            // assembly. Only errors fail the test; warnings are dropped.
            var options = new CompilerParameters(new[] { "System.dll", typeof(ISecureMe).Assembly.Location }) { GenerateInMemory = true };
            Assert.Empty(compiler.CompileAssemblyFromFile(options, cs).Errors.Cast<CompilerError>().Where(e => !e.IsWarning).Select(e => e.ToString()));
        }
        Click(w, "btnCopy");
        Assert.Equal(code.Text, Clipboard.GetText());

        Click(w, "btnBack");
        Get<RadioButton>(w, "radVB_Net").Checked = true;
        Click(w, "btnNext");
        // Choosing VB and moving to page 7 writes a .vb file with the same base name.
        string vb = Path.ChangeExtension(cs, ".vb");
        Assert.Contains("components.AddAuthorization(AuthorizationList.Read_Only,\"Read Only\",\"Can read\",\"General\")", File.ReadAllText(vb));
        // VB literals only double the quotes, so the backslash appears once here too.
        Assert.Contains("components.InitializeEncryption( \"a \"\"pass\"\" phrase\\\", \"salt\"", File.ReadAllText(vb));
        // A VB comment appended to the box after generation ends the file once Finish runs, so
        // Finish writes the box's text rather than generating it again.
        code.Text += "' Reviewed";
        Answering(() => Click(w, "btnFinish"), "OK");   // opening the folder fails where no file manager is installed
        Assert.True(w.IsDisposed);
        Assert.EndsWith("' Reviewed", File.ReadAllText(vb));
        File.Delete(cs);
        File.Delete(vb);
    }
}
