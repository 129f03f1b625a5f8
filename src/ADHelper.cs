using System;
using System.Collections.Generic;
using System.Text;
using Novell.Directory.Ldap;

/// <summary>
/// Users of the directory at the LDAP address of the ldappath setting (Active Directory or any LDAP server).
/// </summary>
public class ADHelper
{
    static readonly object sync = new object();
    static LdapConnection connection;

    /// <summary>
    /// True when the password binds as the account ("DOMAIN\user" or "user").
    /// </summary>
    public static bool LoginByAccount(string account, string pwd)
    {
        // An empty password makes an anonymous bind, which always succeeds.
        if (string.IsNullOrEmpty(pwd))
        {
            return false;
        }
        List<LdapEntry> results = Search("(|(sAMAccountName=" + Escape(AccountName(account)) + ")(uid=" + Escape(AccountName(account)) + "))");
        if (results.Count == 0)
        {
            return false;
        }
        lock (sync)
        {
            try
            {
                Connection().Bind(results[0].DN, pwd);
                return true;
            }
            catch (LdapException)
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Users whose account or name contains search; all users for "".
    /// </summary>
    public static List<ADUserInfo> SearchAdUsers(string search)
    {
        string s = Escape(search);
        string filter = "(objectClass=person)";
        if (search != "")
        {
            filter = "(&" + filter + "(|(sAMAccountName=*" + s + "*)(uid=*" + s + "*)(cn=*" + s + "*)(displayName=*" + s + "*)))";
        }
        List<ADUserInfo> list = new List<ADUserInfo>();
        foreach (LdapEntry r in Search(filter))
        {
            ADUserInfo info = new ADUserInfo();
            info.Username = info.Uid = Prop(r, "sAMAccountName", "uid");
            info.DisplayName = Prop(r, "displayName", "cn");
            info.Department = Prop(r, "department", "ou");
            info.Tel = Prop(r, "telephoneNumber", "mobile");
            info.Email = Prop(r, "mail", "userPrincipalName");
            info.Staffcode = Prop(r, "employeeID", "employeeNumber");
            list.Add(info);
        }
        return list;
    }

    /// <summary>
    /// "user" of "DOMAIN\user".
    /// </summary>
    public static string AccountName(string account)
    {
        return account.Substring(account.LastIndexOf('\\') + 1);
    }

    /// <summary>
    /// The entries of the filter, searched anonymously on the one connection that the application
    /// keeps open: disconnecting aborts Mono's LDAP reader thread, which can bring the whole web server down.
    /// </summary>
    static List<LdapEntry> Search(string filter)
    {
        lock (sync)
        {
            LdapConnection conn = Connection();
            conn.Bind(null, null);
            LdapSearchResults results = conn.Search(Uri.UnescapeDataString(new Uri(Helper.GetWebconfig("ldappath")).AbsolutePath.Substring(1)), LdapConnection.SCOPE_SUB, filter, null, false);
            List<LdapEntry> list = new List<LdapEntry>();
            while (results.hasMore())
            {
                try
                {
                    list.Add(results.next());
                }
                catch (LdapReferralException)
                {
                    // A reference to another directory, as Active Directory sends from the domain's root.
                }
            }
            return list;
        }
    }

    static LdapConnection Connection()
    {
        if (connection == null || !connection.Connected)
        {
            Uri uri = new Uri(Helper.GetWebconfig("ldappath"));
            connection = new LdapConnection();
            connection.Connect(uri.Host, uri.Port);
        }
        return connection;
    }

    static string Prop(LdapEntry r, string name, string name2)
    {
        foreach (string n in new string[] { name, name2 })
        {
            LdapAttribute a = r.getAttribute(n);
            if (a != null && a.StringValue != null)
            {
                return a.StringValue;
            }
        }
        return "";
    }

    static string Escape(string s)
    {
        StringBuilder sb = new StringBuilder();
        foreach (char c in s)
        {
            if (c == '*' || c == '(' || c == ')' || c == '\\' || c == '\0')
            {
                sb.Append("\\" + ((int)c).ToString("x2"));
            }
            else
            {
                sb.Append(c);
            }
        }
        return sb.ToString();
    }
}
