/*
 * Exposes one SecureMe component to COM clients as a late-bound object whose members forward
 * one-to-one to that component. The constructor creates the component once, and every property and
 * method then reads, writes or calls it, so settings and the logged-on user persist for the life
 * of the COM object. Only three members add logic: ShowLogOn turns the dialog's result into a
 * bool, and IsAuthorized and IsAuthorizedGui refuse to answer when no user is logged on.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using MinoLix.SecureMe.Base;
using MinoLix.SecureMe.Base.Exceptions;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Forms;
using MinoLix.SecureMe.Properties;
using MinoLix.SecureMe.Utils;

namespace MinoLix.SecureMe.Wrapper
{
  /// <summary>
  /// With ClassInterfaceType.None no class interface is generated, so COM clients see only the
  /// members of _SecureMeInterop; the ProgId and Guid are what registration records and what
  /// clients create the object by, so changing them breaks existing registrations.
  /// </summary>
  [ProgId("MinoLix.SecureMe.Wrapper")]
  [GuidAttribute("935F0E58-8EB5-4281-B0F1-C21E12F72EC0")]
  [ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	public class SecureMeInterop: _SecureMeInterop
	{
    #region Fields

    /// <summary>
    /// The only state of the wrapper; it is assigned once in the constructor and never replaced, so
    /// every call works on the same component.
    /// </summary>
    private readonly ISecureMe m_SecureMe;

    #endregion
    #region Methods

    /// <summary>
    /// COM creates the object through its ProgId, which needs this public parameterless
    /// constructor; no setting is applied here, so clients set the properties before using the
    /// component.
    /// </summary>
    public SecureMeInterop()
	  {
      m_SecureMe = ComponentCreator.NewComponent();
	  }

    #endregion
    #region Properties

    /// <summary>
    /// The properties do no checking of their own; each value goes straight to the component and is
    /// read back from it.
    /// </summary>
    [ComVisible(true)]
	  public string Language
    {
      get { return m_SecureMe.Language; }
      set { m_SecureMe.Language = value; }
    }

    [ComVisible(true)]
	  public HashAlgorithmType HashAlgorithm
    {
      get { return m_SecureMe.HashAlgorithm; }
      set { m_SecureMe.HashAlgorithm = value; }
    }

    [ComVisible(true)]
	  public string ConnectionString
    {
      get { return m_SecureMe.ConnectionString; }
      set { m_SecureMe.ConnectionString = value; }
    }

    [ComVisible(true)]
	  public string ApplicationKey
    {
	    get { return m_SecureMe.ApplicationKey; }
	    set { m_SecureMe.ApplicationKey = value; }
    }

    [ComVisible(true)]
	  public DBClientType DatabaseClient
    {
      get { return m_SecureMe.DatabaseClient; }
      set { m_SecureMe.DatabaseClient = value; }
    }

    #endregion
    #region Methods

    [ComVisible(true)]
	  public void AddUserCustomField(string key, string caption, FieldType fieldType)
    {
      m_SecureMe.AddUserCustomField(key, caption, fieldType);
    }

    [ComVisible(true)]
	  public void AddAuthorization(int id, string name, string description, string category)
    {
      m_SecureMe.AddAuthorization(id, name, description, category);
    }

    [ComVisible(true)]
	  public void SetLicenseKey(string licenseKey)
    {
      m_SecureMe.SetLicenseKey(licenseKey);
    }

    [ComVisible(true)]
	  public void LogOff()
    {
      m_SecureMe.LogOff();
    }

    [ComVisible(true)]
    public void InitializeEncryption(string passPhrase, string saltValue, string initVector, bool decryptValues)
    {
      m_SecureMe.InitializeEncryption(passPhrase, saltValue, initVector, decryptValues);
    }

    [ComVisible(true)]
	  public void DataDeleteUser(string userName)
    {
      m_SecureMe.DataDeleteUser(userName);
    }

    [ComVisible(true)]
    public void DataDeleteRole(string roleName)
    {
      m_SecureMe.DataDeleteRole(roleName);
    }

    [ComVisible(true)]
	  public void NewLogEntry(LogType type, DateTime date, DateTime time, string source, string category, string user, string computer, string description, string data)
    {
      m_SecureMe.NewLogEntry(type, date, time, source, category, user, computer, description, data);
    }

    /// <summary>
    /// Calls the NewLogEntry overload that takes no user or computer arguments, so how those fields
    /// are filled is decided by the component.
    /// </summary>
    [ComVisible(true)]
	  public void NewLogEntryCurrentUser(LogType type, DateTime date, DateTime time, string source, string category, string description, string data)
    {
      m_SecureMe.NewLogEntry(type, date, time, source, category, description, data);
    }

    [ComVisible(true)]
	  public void ClearLog()
    {
      m_SecureMe.ClearLog();
    }

    /// <summary>
    /// The component's result is not passed to COM; the client gets only true when ShowLogOn
    /// returned an object and false when it returned null.
    /// </summary>
    [ComVisible(true)]
	  public bool ShowLogOn()
    {
      return m_SecureMe.ShowLogOn() != null;
    }

    [ComVisible(true)]
	  public void ShowEditUser(string userName)
    {
      m_SecureMe.ShowEditUser(userName);
    }

    [ComVisible(true)]
	  public void ShowSecurityConsoleCustom(string caption, bool enableUsers, bool enableRoles, bool enablePolicies, bool enableAuditTrail)
    {
      m_SecureMe.ShowSecurityConsole(caption, enableUsers, enableRoles, enablePolicies, enableAuditTrail);
	  }

    [ComVisible(true)]
	  public void ShowSecurityConsole()
    {
      m_SecureMe.ShowSecurityConsole();
    }

    [ComVisible(true)]
    public void ShowNewUser()
    {
      m_SecureMe.ShowNewUser();
    }

    [ComVisible(true)]
    public void ShowEditRole(string roleName)
    {
      m_SecureMe.ShowEditRole(roleName);
    }

    [ComVisible(true)]
    public void ShowNewRole()
    {
      m_SecureMe.ShowNewRole();
    }

    [ComVisible(true)]
    public SecureMeStrings Strings
    {
      get { return m_SecureMe.Strings; }
    }

    /// <summary>
    /// Policies are loaded through the component's Policies object rather than the component
    /// itself.
    /// </summary>
    [ComVisible(true)]
    public void LoadPolicies()
    {
      m_SecureMe.Policies.LoadPolicies();
    }

    /// <summary>
    /// Throws instead of returning false when no user is logged on; through COM interop a thrown
    /// exception reaches the client as a failed call, so callers should log on first.
    /// </summary>
    [ComVisible(true)]
    public bool IsAuthorized(string authorization)
    {
      if (m_SecureMe.CurrentUser == null)
        throw new Exception("No user is logged in the system");

      return m_SecureMe.CurrentUser.Authorizations.IsAuthorized(authorization);
    }

    /// <summary>
    /// Carries no ComVisible attribute of its own, but the class is COM-visible and the interface
    /// declares it as DispId 26, so COM clients still reach it; it uses the same no-user guard as
    /// IsAuthorized.
    /// </summary>
    public bool IsAuthorizedGui(string authorization)
    {
      if (m_SecureMe.CurrentUser == null)
        throw new Exception("No user is logged in the system");

      return m_SecureMe.CurrentUser.Authorizations.IsAuthorizedGui(authorization);
    }

    #endregion
  }
}
