/*
 * Turns the first two arguments into the wrapper's connection settings, then walks the rest as
 * command words, each optionally followed by one argument. Call maps a lowercased word to one
 * wrapper member. A bool answer is printed, anything else prints "done", and an exception is
 * printed without stopping the run. The exit code is 2 for too few arguments, 1 when any word
 * failed, and 0 otherwise.
 */
using System;
using MinoLix.SecureMe;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Wrapper;

// A host program of the security component: it creates the COM wrapper as a COM client would,
// sets the connection, then calls the member each command word names and prints the answer.
// Usage: SecureMeHost CONNECTIONSTRING SqlClient|OleDB [licence KEY] WORD [ARG] [WORD [ARG]]...
internal static class Program
{
    /// <summary>
    /// The commands open Windows Forms dialogs, which need a single-threaded apartment.
    /// </summary>
    [STAThread]
    private static int Main(string[] args)
    {
        if (args.Length < 3)
        {
            Console.WriteLine("usage: SecureMeHost CONNECTIONSTRING SqlClient|OleDB [licence KEY] WORD [ARG]...");
            return 2;
        }

        SecureMeInterop secureMe = new SecureMeInterop();
        secureMe.ConnectionString = args[0];
        // Parsed case-insensitively, so "sqlclient" works. An unknown name throws here, outside
        // the per-word handler, and ends the program.
        secureMe.DatabaseClient = (DBClientType)Enum.Parse(typeof(DBClientType), args[1], true);

        int result = 0;
        for (int i = 2; i < args.Length; i++)
        {
            string word = args[i].ToLowerInvariant();
            // The next token is read ahead whether or not the word uses it, and is empty at the
            // end of the list.
            string arg = i + 1 < args.Length ? args[i + 1] : string.Empty;
            try
            {
                object answer = Call(secureMe, word, arg);
                if (answer is bool)
                    Console.WriteLine("{0}: {1}", word, answer);
                else
                    Console.WriteLine("{0}: done", word);
            }
            catch (Exception ex)
            {
                // The failure is reported and recorded in the exit code, but the remaining words
                // still run.
                Console.WriteLine("{0}: {1}: {2}", word, ex.GetType().Name, ex.Message);
                result = 1;
            }
            // The argument is skipped even after a failure, so it never runs as a word. An unknown
            // word is not in the list, so the token after it is read as the next word.
            if (TakesArgument(word))
                i++;
        }
        return result;
    }

    private static bool TakesArgument(string word)
    {
        // Words missing from this list take no argument, so the list must match the words in Call
        // that use arg.
        return Array.IndexOf(new[] { "licence", "addauthorization", "addfield", "edituser", "editrole", "deleteuser", "deleterole", "log", "authorized", "authorizedgui" }, word) >= 0;
    }

    // Authorizations get the ids 1, 2, ... in the order the words give them.
    private static int authorizations;

    private static object Call(SecureMeInterop secureMe, string word, string arg)
    {
        switch (word)
        {
            case "licence": secureMe.SetLicenseKey(arg); return null;
            // For example, "addauthorization Edit addauthorization Print" registers Edit as id 1
            // and Print as id 2.
            case "addauthorization": secureMe.AddAuthorization(++authorizations, arg, string.Empty, string.Empty); return null;
            // The same text is passed as both of the first two arguments, and the field type is
            // always Text.
            case "addfield": secureMe.AddUserCustomField(arg, arg, FieldType.Text); return null;
            case "logon": return secureMe.ShowLogOn();
            case "logoff": secureMe.LogOff(); return null;
            case "console": secureMe.ShowSecurityConsole(); return null;
            case "newuser": secureMe.ShowNewUser(); return null;
            case "edituser": secureMe.ShowEditUser(arg); return null;
            case "newrole": secureMe.ShowNewRole(); return null;
            case "editrole": secureMe.ShowEditRole(arg); return null;
            case "deleteuser": secureMe.DataDeleteUser(arg); return null;
            case "deleterole": secureMe.DataDeleteRole(arg); return null;
            case "log": secureMe.NewLogEntryCurrentUser(LogType.Information, DateTime.Now, DateTime.Now, "SecureMeHost", string.Empty, arg, string.Empty); return null;
            case "clearlog": secureMe.ClearLog(); return null;
            case "authorized": return secureMe.IsAuthorized(arg);
            case "authorizedgui": return secureMe.IsAuthorizedGui(arg);
            case "loadpolicies": secureMe.LoadPolicies(); return null;
            default: throw new ArgumentException("unknown command word " + word);
        }
    }
}
