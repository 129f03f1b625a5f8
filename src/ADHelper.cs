using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.Text;

/// <summary>
/// Users of the directory at the LDAP address of the ldappath setting (Active Directory or any LDAP server).
/// </summary>
public class ADHelper
{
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
        List<SearchResult> results = Search("(|(sAMAccountName=" + Escape(AccountName(account)) + ")(uid=" + Escape(AccountName(account)) + "))");
        if (results.Count == 0)
        {
            return false;
        }
        string path = results[0].Path;
        try
        {
            using (DirectoryEntry de = new DirectoryEntry(Helper.GetWebconfig("ldappath"), path.Substring(path.IndexOf('/', 7) + 1), pwd, AuthenticationTypes.None))
            {
                // Reading the name binds with the credentials.
                string name = de.Name;
            }
            return true;
        }
        catch
        {
            return false;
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
        foreach (SearchResult r in Search(filter))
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
    /// The entries of the filter; the connections are closed at once, as Mono's LDAP reader thread
    /// left open brings the whole web server down when the application restarts.
    /// </summary>
    static List<SearchResult> Search(string filter)
    {
        using (DirectoryEntry root = new DirectoryEntry(Helper.GetWebconfig("ldappath")))
        using (DirectorySearcher searcher = new DirectorySearcher(root, filter))
        {
            searcher.SearchScope = SearchScope.Subtree;
            List<SearchResult> list = new List<SearchResult>();
            foreach (SearchResult r in searcher.FindAll())
            {
                list.Add(r);
            }
            return list;
        }
    }

    static string Prop(SearchResult r, string name, string name2)
    {
        foreach (string n in new string[] { name, name2 })
        {
            if (r.Properties.Contains(n) && r.Properties[n].Count > 0)
            {
                return r.Properties[n][0].ToString();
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
