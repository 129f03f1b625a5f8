/*
 * Runs the same session-cached role checks and role-list matching as R, but takes the granting
 * role lists for admin and audit from BookConst instead of local strings.
 */
using System;
using System.Web;
using Book.BLL;

public class RoleHelper {

    public static bool IsAdmin
    {
        get
        {
            return GetRole("isadmin", BookConst.Admin);
        }
    }

    public static bool IsAudit
    {
        get { return GetRole("isaudit", BookConst.Audit); }
    }
    /// <summary>
    /// Uses the same Session keys "isadmin" and "isaudit" as R, so a true cached by either class
    /// answers both.
    /// </summary>
    private static bool GetRole(string key, string rolelist)
    {
        bool b = false;
        if (HttpContext.Current.Session[key] != null)
            b = bool.Parse(HttpContext.Current.Session[key].ToString());
        else
        {
            if (UserHelper.IsInAnyRoles(rolelist))
            {
                b = true;
                HttpContext.Current.Session[key] = true;
            }
        }
        return b;
    }
    /// <summary>
    /// Returns true when SearchRole contains "all roles", or when any non-empty MyRole entry equals
    /// a search entry, ignoring case.
    /// </summary>
    public static bool IsInAnyRoles(string SearchRole, string MyRole)
    {
        if (SearchRole.ToLower().Contains("all roles"))
        {
            return true;
        }
        string[] roles = MyRole.ToLower().Split(';');
        string[] searchroles = SearchRole.ToLower().Split(';');

        foreach (string role in roles)
        {

            if (!string.IsNullOrEmpty(role))
            {
                foreach (string r in searchroles)
                {
                    if (role == r.ToLower())
                        return true;
                }
            }
        }
        return false;
    }
}
