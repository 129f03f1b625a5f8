/*
 * Answers role questions for the current user. The three public strings list, for each level, the
 * roles that grant it: Audit also passes administrators, and Supporter passes all three. GetRole
 * caches a positive answer in Session. IsInAnyRoles and GetUserRolesString work on
 * semicolon-separated role lists.
 */
using System;
using System.Linq;
using System.Web;
using System.Data;
using Book.BLL;

public class R
{
    public static string Administrators = "Administrators";
    public static string Audit = "Administrators;Audit";
    public static string Supporter = "Administrators;Audit;Supporter";
    public static bool IsAdmin
    {
        get{
            return GetRole("isadmin", Administrators);
        }
    }

    public static  string GetUserRolesString(string uid)
    {
        // Single quotes in uid are doubled before it goes into the statement, and a null uid
        // becomes empty.
        string sql = "select * from users_usersinroles   where uid='"+(uid ?? "").Replace("'", "''")+"'";
        DataSet ds = DBHelper.Instance.ExeDataSet(sql);

        string  r = "";
        foreach (DataRow dr in ds.Tables[0].Rows)
        {
            r += dr["rolename"].ToString() + ";";
        }

        // Drops the trailing separator, so roles Administrators and Audit give
        // "Administrators;Audit"; no rows give "".
        if (r.EndsWith(";")) 
            r = r.Substring(0, r.Length - 1);

        return r;
    }

   public static bool IsAudit
    {
        get { return GetRole("isaudit", Audit); }
    }
   public static bool IsSupporter
   {
       get { return GetRole("issupporter", Supporter); }
   }
   /// <summary>
   /// Only a true result is stored under key, so a user without the roles is checked again through
   /// UserHelper on every call. A stored value must parse with bool.Parse.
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
    public static bool IsInAnyRoles(string SearchRole, string MyRole)
    {
        
        // A search list containing "all roles" anywhere matches every user, even one with no
        // roles.
        if (SearchRole.ToLower().Contains("all roles"))
        {
            return true;
        }
        string[] roles = MyRole.ToLower().Split(';');
        string[] searchroles = SearchRole.ToLower().Split(';');

        // Matches any entry exactly, ignoring case, and skips empty entries from doubled or
        // trailing semicolons in MyRole. For example, "audit;" against "Administrators;Audit"
        // returns true.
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
