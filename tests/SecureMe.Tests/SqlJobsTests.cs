/*
 * Runs the component's users, logon, roles, policies and log against a real SQL Server. Every test
 * first calls NewComponentOnDatabase, which builds a new database from two embedded scripts and
 * gives the component its client type, connection string and two authorizations. The
 * ServiceCreator services used afterwards get no connection of their own here, so that call must
 * come first. AddUser stores users through the user service. Logon runs one attempt on a session.
 * Execute writes rows directly when a test needs a state the services do not offer.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;
using UserModels;
using Xunit;

// The component's data jobs against the SQL Server named by SECUREME_SQL_SERVER, SECUREME_SQL_USER and
// SECUREME_SQL_PASSWORD. Each test makes its own database with the wizard's two scripts.
public partial class SecureMeTests
{
    /// <summary>
    /// The catalog name carries a new GUID in "N" form, 32 hex digits without hyphens, so each call
    /// targets its own database and no test sees another's users, roles or log. Edit as 1 and
    /// Delete as 2 are the authorizations the role and IsAuthorized tests refer to by name and
    /// number.
    /// </summary>
    private static ISecureMe NewComponentOnDatabase()
    {
        string server = Environment.GetEnvironmentVariable("SECUREME_SQL_SERVER");
        Assert.False(string.IsNullOrEmpty(server), "SECUREME_SQL_SERVER is not set");
        SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
        builder.DataSource = server;
        builder.InitialCatalog = "SecureMeTest" + Guid.NewGuid().ToString("N");
        builder.UserID = Environment.GetEnvironmentVariable("SECUREME_SQL_USER");
        builder.Password = Environment.GetEnvironmentVariable("SECUREME_SQL_PASSWORD");
        foreach (string script in new[] { "ScriptCreateTables", "ScriptCreateStoredProcedure" })
        {
            // The resource name must match exactly. GetManifestResourceStream returns null for an
            // unknown name, and the StreamReader constructor then throws ArgumentNullException.
            using (StreamReader reader = new StreamReader(typeof(SecureMeTests).Assembly.GetManifestResourceStream(script)))
                Execute(builder.ConnectionString, reader.ReadToEnd());
        }

        ISecureMe component = ComponentCreator.NewComponent();
        component.DatabaseClient = DBClientType.SqlClient;
        component.ConnectionString = builder.ConnectionString;
        component.AddAuthorization(1, "Edit", "Change records", "Records");
        component.AddAuthorization(2, "Delete", "Remove records", "Records");
        return component;
    }

    /// <summary>
    /// Opens a new connection for each statement, and disposes connection and command even when the
    /// statement throws. SqlCommand sends the text as one batch, so a script given here cannot use
    /// batch separators such as GO.
    /// </summary>
    private static void Execute(string connectionString, string sql, params SqlParameter[] parameters)
    {
        using (SqlConnection connection = new SqlConnection(connectionString))
        using (SqlCommand command = new SqlCommand(sql, connection))
        {
            command.Parameters.AddRange(parameters);
            connection.Open();
            command.ExecuteNonQuery();
        }
    }

    // Stores a user as the user editor does, then changes the other fields through UpdateUser.
    private static SecureUser AddUser(string userName, string password, Action<SecureUser> change = null)
    {
        // InsertUser's result is not checked. With a name that already exists, the stored user is
        // read back and changed instead of a new one being added.
        IUserService users = ServiceCreator.GetUserService();
        users.InsertUser(new SecureUser { UserName = userName, Password = password });
        // Reading back by name makes change and UpdateUser act on the stored record. This
        // read-back object is also what is returned, and the shared-password test copies its
        // EncryptedPassword.
        SecureUser user = (SecureUser)users.GetUser(userName);
        if (change != null)
        {
            change(user);
            users.UpdateUser(user);
        }
        return user;
    }

    private static LogonAttemptResult Logon(ILogonSession session, string userName, string password)
    {
        IUser user;
        return session.UserLogon(userName, password, out user, true);
    }

    [Fact]
    public void Logon_WithTheRightPassword_SetsTheCurrentUserUntilLogOff()
    {
        ISecureMe component = NewComponentOnDatabase();
        AddUser("ann", "Secret1!");

        Assert.Equal(LogonAttemptResult.LogOnSuccessful, Logon(component.GetLogonSession(), "ann", "Secret1!"));
        Assert.Equal("ann", component.CurrentUser.UserName);
        component.LogOff();
        Assert.Null(component.CurrentUser);
        // Exactly two entries under ann are expected after one successful logon and one LogOff.
        Assert.Equal(2, ServiceCreator.GetLogService().GetLogByUser("ann").Count);
    }

    [Fact]
    public void Logon_RefusesAWrongPasswordAnUnknownUserADisabledUserAndASharedStoredPassword()
    {
        ISecureMe component = NewComponentOnDatabase();
        SecureUser ann = AddUser("ann", "Secret1!");
        AddUser("bob", "Secret2!", u => u.Disabled = true);

        // Each attempt here opens a new session, unlike the lockout test, which repeats failures
        // on one session.
        Assert.Equal(LogonAttemptResult.PasswordIncorrect, Logon(component.GetLogonSession(), "ann", "wrong"));
        Assert.Equal(LogonAttemptResult.UserDoestNotExists, Logon(component.GetLogonSession(), "nobody", "Secret1!"));
        Assert.Equal(LogonAttemptResult.UserIsDisabled, Logon(component.GetLogonSession(), "bob", "Secret2!"));
        AddUser("carl", "Secret3!");
        // Copying ann's stored password into carl's row makes two users share one stored value.
        // Ann's right password is then refused as PasswordNotUnique, and nobody becomes the
        // current user.
        Execute(component.ConnectionString, "UPDATE SecurityUsers SET SecurityUsers_Password = @password WHERE SecurityUsers_UserName = @name",
            new SqlParameter("@password", ann.EncryptedPassword), new SqlParameter("@name", "carl"));
        Assert.Equal(LogonAttemptResult.PasswordNotUnique, Logon(component.GetLogonSession(), "ann", "Secret1!"));
        Assert.Null(component.CurrentUser);
    }

    [Fact]
    public void Logon_LocksTheAccountAfterThePolicysAttempts()
    {
        ISecureMe component = NewComponentOnDatabase();
        component.Policies.AccountLockoutThreshold = 3;
        AddUser("ann", "Secret1!");
        ILogonSession session = component.GetLogonSession();

        Assert.Equal(LogonAttemptResult.PasswordIncorrect, Logon(session, "ann", "wrong"));
        Assert.Equal(LogonAttemptResult.PasswordIncorrect, Logon(session, "ann", "wrong"));
        Assert.Equal(LogonAttemptResult.AccountWasLocked, Logon(session, "ann", "wrong"));
        // With a threshold of 3, the third failure returned AccountWasLocked. A new session with
        // the right password still gets AccountIsLocked, so the lock outlives the session that set
        // it.
        Assert.Equal(LogonAttemptResult.AccountIsLocked, Logon(component.GetLogonSession(), "ann", "Secret1!"));

        // The right password on the threshold's attempt logs on and locks nothing.
        AddUser("bob", "Secret2!");
        ILogonSession bobs = component.GetLogonSession();
        Assert.Equal(LogonAttemptResult.PasswordIncorrect, Logon(bobs, "bob", "wrong"));
        Assert.Equal(LogonAttemptResult.PasswordIncorrect, Logon(bobs, "bob", "wrong"));
        Assert.Equal(LogonAttemptResult.LogOnSuccessful, Logon(bobs, "bob", "Secret2!"));
    }

    [Fact]
    public void Logon_WithAResetPassword_AsksForANewOne_ThatThenWorks()
    {
        ISecureMe component = NewComponentOnDatabase();
        AddUser("ann", "Secret1!", u => u.ResetPassword = true);
        ILogonSession session = component.GetLogonSession();

        Assert.Equal(LogonAttemptResult.PasswordNeedsReset, Logon(session, "ann", "Secret1!"));
        // UpdatePassword runs on the same session that got PasswordNeedsReset. Afterwards, new
        // sessions accept only the new password.
        Assert.Equal(PasswordUpdateAttemptResult.PasswordWasUpdated, session.UpdatePassword("ann", "Newer2!x"));
        Assert.Equal(LogonAttemptResult.LogOnSuccessful, Logon(component.GetLogonSession(), "ann", "Newer2!x"));
        Assert.Equal(LogonAttemptResult.PasswordIncorrect, Logon(component.GetLogonSession(), "ann", "Secret1!"));
    }

    [Fact]
    public void UpdatePassword_RefusesAPasswordStillInTheHistory()
    {
        ISecureMe component = NewComponentOnDatabase();
        component.Policies.EnforcePasswordHistory = 3;
        AddUser("ann", "Secret1!");
        ILogonSession session = component.GetLogonSession();

        Assert.Equal(PasswordUpdateAttemptResult.PasswordWasUpdated, session.UpdatePassword("ann", "Second2!"));
        Assert.Equal(PasswordUpdateAttemptResult.PasswordWasUpdated, session.UpdatePassword("ann", "Third3!"));
        // With EnforcePasswordHistory at 3, both the earlier new password and the current one
        // count as used.
        Assert.Equal(PasswordUpdateAttemptResult.PasswordWasAlreadyUsed, session.UpdatePassword("ann", "Second2!"));
        Assert.Equal(PasswordUpdateAttemptResult.PasswordWasAlreadyUsed, session.UpdatePassword("ann", "Third3!"));
    }

    [Fact]
    public void NewUser_IsStored()
    {
        // The returned component is not needed, but the call still creates the database and sets
        // the connection the user service works on.
        NewComponentOnDatabase();
        IUserService users = ServiceCreator.GetUserService();

        Assert.True(users.InsertUser(new SecureUser { UserName = "ann", Password = "Secret1!" }));
        // A second insert with the same name returns false rather than storing a duplicate.
        Assert.False(users.InsertUser(new SecureUser { UserName = "ann", Password = "Secret1!" }));
        Assert.Equal("Secret1!", ((SecureUser)users.GetUser("ann")).Password);
    }

    [Fact]
    public void EditUser_IsStored_AndDeleteUser_RemovesIt()
    {
        ISecureMe component = NewComponentOnDatabase();
        AddUser("ann", "Secret1!", u => { u.FirstName = "Ann"; u.Initial = "B"; u.Notes = "Front desk"; });
        AddUser("bob", "Secret2!");

        IUser ann = ServiceCreator.GetUserService().GetUser("ann");
        // Joining the three fields with spaces lets one assertion check them all: Ann, B and Front
        // desk give "Ann B Front desk".
        Assert.Equal("Ann B Front desk", ann.FirstName + " " + ann.Initial + " " + ann.Notes);
        component.DataDeleteUser("ann");
        Assert.Null(ServiceCreator.GetUserService().GetUser("ann"));
        Assert.Equal(new[] { "bob" }, ServiceCreator.GetUserService().GetUserList());
    }

    [Fact]
    public void Unlicensed_ShowNewUserRefusesAFourthUser_AndLogonRefusesMoreThanThree()
    {
        ISecureMe component = NewComponentOnDatabase();
        foreach (string name in new[] { "ann", "bob", "carl" })
            AddUser(name, "Secret1!");
        string shown = null;
        // A Windows Forms timer ticks on the message loop, so it fires only while a window from
        // ShowNewUser pumps messages. It records the first open form's type name and closes it, so
        // a window shown modally returns. If no form opens, shown stays null and the assertion
        // below fails.
        Timer timer = new Timer { Interval = 200 };
        timer.Tick += delegate
        {
            Form form = Application.OpenForms.Cast<Form>().FirstOrDefault();
            if (form == null)
                return;
            timer.Stop();
            shown = form.GetType().Name;
            form.Close();
        };
        timer.Start();

        component.ShowNewUser();
        Assert.NotNull(shown);
        // Any form passes except one whose type name contains UserEdit, so the user editor itself
        // must not have opened.
        Assert.DoesNotContain("UserEdit", shown);
        Assert.Equal(LogonAttemptResult.LogOnSuccessful, Logon(component.GetLogonSession(), "ann", "Secret1!"));
        AddUser("dora", "Secret1!");
        // Three users were accepted. Once dora makes four, even ann, who logged on before, gets
        // InvalidRegistrationStatus.
        Assert.Equal(LogonAttemptResult.InvalidRegistrationStatus, Logon(component.GetLogonSession(), "ann", "Secret1!"));
    }

    [Fact]
    public void Roles_AreAddedEditedAndDeleted_WithTheirAuthorizations()
    {
        ISecureMe component = NewComponentOnDatabase();
        IRoleService roles = ServiceCreator.GetRoleService();
        Roles.Role clerks = new Roles.Role { Name = "Clerks", Description = "Front desk" };
        clerks.Authorizations.AddAuthorization("Edit", 1);

        Assert.True(roles.InsertRole(clerks));
        Assert.False(roles.InsertRole(new Roles.Role { Name = "Clerks" }));
        IRole stored = roles.GetRole("Clerks");
        stored.Authorizations.AddAuthorization("Delete", 2);
        // Delete 2 is added to the copy read back, and that copy is saved with UpdateRole. The
        // names then come back in the order Edit, Delete.
        roles.UpdateRole(stored);
        Assert.Equal(new[] { "Edit", "Delete" }, roles.GetRole("Clerks").Authorizations.Select(a => a.Name));
        Assert.Equal("Front desk", component.DataGetGlobalRoles().Single().Description);
        component.DataDeleteRole("Clerks");
        Assert.Null(roles.GetRole("Clerks"));
    }

    [Fact]
    public void IsAuthorized_FollowsTheAuthorizationsOfTheUsersRoles()
    {
        ISecureMe component = NewComponentOnDatabase();
        Roles.Role clerks = new Roles.Role { Name = "Clerks" };
        clerks.Authorizations.AddAuthorization("Edit", 1);
        ServiceCreator.GetRoleService().InsertRole(clerks);
        // The role is read back from the service before it is added to ann, and UpdateUser then
        // stores the link.
        AddUser("ann", "Secret1!", u => u.Roles.Add(ServiceCreator.GetRoleService().GetRole("Clerks")));

        Assert.Equal(LogonAttemptResult.LogOnSuccessful, Logon(component.GetLogonSession(), "ann", "Secret1!"));
        Assert.True(component.CurrentUser.Authorizations.IsAuthorized("Edit"));
        // Number 1 is the Edit authorization registered by NewComponentOnDatabase, so the checks
        // by number and by name agree. Delete was registered but is not in Clerks.
        Assert.True(component.CurrentUser.Authorizations.IsAuthorized(1));
        Assert.False(component.CurrentUser.Authorizations.IsAuthorized("Delete"));
    }

    [Fact]
    public void Policies_AreSavedAndLoadedAgain()
    {
        ISecureMe component = NewComponentOnDatabase();
        component.Policies.AccountLockoutThreshold = 4;
        component.Policies.LogFailedLogins = true;
        component.Policies.WelcomeMessage = "Hello";
        component.Policies.SavePolicies();

        // A separate component with the same client and connection string reads the values back.
        // The test therefore fails if they lived only in the first object.
        ISecureMe again = ComponentCreator.NewComponent();
        again.DatabaseClient = DBClientType.SqlClient;
        again.ConnectionString = component.ConnectionString;
        again.Policies.LoadPolicies();
        Assert.Equal(4, again.Policies.AccountLockoutThreshold);
        Assert.True(again.Policies.LogFailedLogins);
        Assert.Equal("Hello", again.Policies.WelcomeMessage);
    }

    [Fact]
    public void Log_TakesTheThreeEntryForms_IsSearched_AndPurged()
    {
        ISecureMe component = NewComponentOnDatabase();
        // Only this form names a user, carl, so it alone is found by GetLogByUser. The shorter
        // forms give no user, and the last gives only a description.
        component.NewLogEntry(LogType.Warning, DateTime.Now, DateTime.Now, "Test", "Jobs", "carl", "pc1", "first entry", "data");
        component.NewLogEntry(LogType.Error, DateTime.Now, DateTime.Now, "Test", "Jobs", "second entry", "data");
        component.NewLogEntry("third entry");
        ILogService log = ServiceCreator.GetLogService();

        Assert.Equal(LogType.Warning, log.GetLogByUser("carl").Single().Type);
        Assert.Equal("second entry", log.GetLogByDescription("second").Single().Description);
        // All three entries fall between today at midnight and tomorrow, and none fall in the two
        // days before.
        Assert.Equal(3, log.GetLogByDate(DateTime.Today, DateTime.Today.AddDays(1)).Count);
        Assert.Empty(log.GetLogByDate(DateTime.Today.AddDays(-2), DateTime.Today.AddDays(-1)));
        component.ClearLog();
        // After ClearLog, even "entry", which matched all three descriptions, finds nothing.
        Assert.Empty(log.GetLogByDescription("entry"));
    }
}
