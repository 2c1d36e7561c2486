/*
 * Tests of the component's non-window API: refusal of duplicate authorization ids, checks on
 * encryption setup, stored values read back, licence key handling, language switching and the COM
 * wrapper. Each test starts from a fresh component from ComponentCreator and checks
 * ComponentCreator.Client. The wrapper test shows that calls made through SecureMeInterop land on
 * that same Client.
 */
using System;
using System.Globalization;
using System.Security.Cryptography;
using System.Threading;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Exceptions;
using MinoLix.SecureMe.Wrapper;
using Xunit;

// One class, so the tests that share the process-wide component never run at the same time.
public partial class SecureMeTests
{
    // Nothing listens on port 1, so every data call fails at once with a SqlException.
    private const string NoServer = "Server=localhost,1;Database=none;User Id=sa;Password=none;Connect Timeout=2";

    [Fact]
    public void AddAuthorization_RefusesAnIdTwice()
    {
        ISecureMe component = ComponentCreator.NewComponent();
        component.AddAuthorization(1, "Edit", "Change records", "Records");

        Assert.Throws<AuthorizationAlreadyExistsException>(() => component.AddAuthorization(1, "Delete", "Remove records", "Records"));
        // The refused duplicate does not overwrite the first registration under id 1.
        Assert.Equal("Edit", component.GlobalAuthorizations.FindName(1));
    }

    [Fact]
    public void InitializeEncryption_RefusesShortPassPhraseAndWrongInitVector()
    {
        ISecureMe component = ComponentCreator.NewComponent();

        // The init vector here is 16 characters, so the five-character pass phrase alone causes
        // the refusal. The next call gives a long phrase and a ten-character vector.
        Assert.Throws<InvalidOperationException>(() => component.InitializeEncryption("short", "salt value", "0123456789abcdef", false));
        Assert.Throws<InvalidOperationException>(() => component.InitializeEncryption("a long pass phrase", "salt value", "0123456789", false));
    }

    [Fact]
    public void StoredValues_ReadBack_AndNeedTheKeyTheyWereMadeWith()
    {
        ComponentCreator.NewComponent();
        // Decrypt produces the stored form here and Encrypt turns it back, the reverse of what the
        // names suggest.
        string stored = ComponentCreator.Client.Decrypt("secret:history");

        Assert.NotEqual("secret:history", stored);
        Assert.Equal("secret:history", ComponentCreator.Client.Encrypt(stored));

        ComponentCreator.Client.InitializeEncryption("another pass phrase", "another salt", "fedcba9876543210", false);
        // Once a different phrase, salt and vector are set, reading the old value fails with
        // CryptographicException instead of returning wrong text.
        Assert.Throws<CryptographicException>(() => ComponentCreator.Client.Encrypt(stored));
    }

    [Fact]
    public void SetLicenseKey_IgnoresEmptyKeyAndRefusesMalformedOne()
    {
        ComponentCreator.NewComponent();

        ComponentCreator.Client.SetLicenseKey(string.Empty);
        Assert.False(ComponentCreator.Client.IsLicensed);

        Assert.Throws<SecureMeException>(() => ComponentCreator.Client.SetLicenseKey("not a licence key"));
        Assert.False(ComponentCreator.Client.IsLicensed);
    }

    [Fact]
    public void Language_SwitchesTheUiCulture()
    {
        ISecureMe component = ComponentCreator.NewComponent();

        component.Language = "es";
        Assert.Equal("es", Thread.CurrentThread.CurrentUICulture.Name);

        component.Language = string.Empty;
        // An empty language falls back to "EN" for both the property and the thread's UI culture.
        Assert.Equal("EN", component.Language);
        Assert.Equal(new CultureInfo("EN").Name, Thread.CurrentThread.CurrentUICulture.Name);
    }

    [Fact]
    public void ComWrapper_ForwardsToTheComponent()
    {
        SecureMeInterop wrapper = new SecureMeInterop();
        wrapper.ConnectionString = NoServer;
        wrapper.DatabaseClient = DBClientType.SqlClient;
        wrapper.AddAuthorization(7, "Print", "Print reports", "Reports");
        wrapper.AddUserCustomField("Phone", "Phone number", FieldType.Text);

        Assert.Equal("Print", ComponentCreator.Client.GlobalAuthorizations.FindName(7));
        Assert.Equal("Phone", ComponentCreator.Client.UserCustomFields[0].Name);
        Assert.Equal(NoServer, ComponentCreator.Client.ConnectionString);
        // The role path wraps the failed call in DataConnectionException; the user path would
        // raise UserRetrievalException.
        Assert.Throws<DataConnectionException>(() => wrapper.ShowEditRole("Admin"));
    }
}
