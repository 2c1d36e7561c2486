/*
 * Declares the dispatch-only COM interface that SecureMeInterop implements, fixing the number by
 * which a late-bound client invokes each member.
 */
using System;
using System.Runtime.InteropServices;

using MinoLix.SecureMe.Entities;

namespace MinoLix.SecureMe.Wrapper {

  /// <summary>
  /// The Guid identifies the interface to COM, and InterfaceIsIDispatch means clients call only
  /// through IDispatch by DispId, with no vtable binding.
  /// </summary>
  [Guid("1D033383-18F1-4392-A553-CABDE0908669")]
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
  public interface _SecureMeInterop {

    /// <summary>
    /// DispIds 1 to 22 follow the member names in case-insensitive alphabetical order, and 23 to 26
    /// were appended after them; clients may cache these numbers, so renumbering a member breaks
    /// them.
    /// </summary>
    [DispId(1)]
    void AddAuthorization(int id, string name, string description, string category);

    [DispId(2)]
    void AddUserCustomField(string key, string caption, FieldType fieldType);

    [DispId(3)]
    string ApplicationKey { get; set; }

    [DispId(4)]
    void ClearLog();

    [DispId(5)]
    string ConnectionString { get; set; }

    [DispId(6)]
    DBClientType DatabaseClient { get; set; }

    [DispId(7)]
    void DataDeleteRole(string roleName);

    [DispId(8)]
    void DataDeleteUser(string userName);

    [DispId(9)]
    HashAlgorithmType HashAlgorithm { get; set; }

    [DispId(10)]
    void InitializeEncryption(string passPhrase, string saltValue, string initVector, bool decryptValues);

    [DispId(11)]
    string Language { get; set; }

    [DispId(12)]
    void LogOff();

    [DispId(13)]
    void NewLogEntry(LogType type, DateTime date, DateTime time, string source, string category, string user, string computer, string description, string data);

    [DispId(14)]
    void NewLogEntryCurrentUser(LogType type, DateTime date, DateTime time, string source, string category, string description, string data);

    [DispId(15)]
    void SetLicenseKey(string licenseKey);

    [DispId(16)]
    void ShowEditRole(string roleName);

    [DispId(17)]
    void ShowEditUser(string userName);

    /// <summary>
    /// Returns true only when the log-on dialog produced a result.
    /// </summary>
    [DispId(18)]
    bool ShowLogOn();

    [DispId(19)]
    void ShowNewRole();

    [DispId(20)]
    void ShowNewUser();

    [DispId(21)]
    void ShowSecurityConsole();

    [DispId(22)]
    void ShowSecurityConsoleCustom(string caption, bool enableUsers, bool enableRoles, bool enablePolicies, bool enableAuditTrail);

    [DispId(23)]
    SecureMeStrings Strings { get; }

    [DispId(24)]
    void LoadPolicies();
    
    /// <summary>
    /// Both authorization checks fail with an error, not false, when no user is logged on.
    /// </summary>
    [DispId(25)]
    bool IsAuthorized(string authorization);

    [DispId(26)]
    bool IsAuthorizedGui(string authorization);
    
  }
}
