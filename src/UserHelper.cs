using System;
using System.Data;
using System.Data.SqlClient;
using System.Security.Principal;
using System.Web;
using System.Web.Security;

/// <summary>
/// The signed-in user: the forms ticket carries the uid as its name and the roles as its user data.
/// </summary>
public class UserHelper
{
    /// <summary>
    /// uid of the signed-in user, 0 when anonymous.
    /// </summary>
    public static int GetUserId
    {
        get
        {
            int uid = 0;
            HttpContext c = HttpContext.Current;
            if (c.User != null && c.User.Identity.IsAuthenticated)
            {
                int.TryParse(c.User.Identity.Name, out uid);
            }
            return uid;
        }
    }

    /// <summary>
    /// Display name.
    /// </summary>
    public static string GetUserName
    {
        get { return GetUserInfo("displayname"); }
    }

    /// <summary>
    /// Login name (users_users.username).
    /// </summary>
    public static string GetLoginName
    {
        get { return GetUserInfo("username"); }
    }

    /// <summary>
    /// Roles of the signed-in user, "r1;r2".
    /// </summary>
    public static string MyRole
    {
        get
        {
            // IIdentity, not FormsIdentity, answers IsAuthenticated: Mono's FormsIdentity has another base class.
            IPrincipal user = HttpContext.Current.User;
            FormsIdentity id = user != null && user.Identity.IsAuthenticated ? user.Identity as FormsIdentity : null;
            return id == null ? "" : id.Ticket.UserData;
        }
    }

    public static bool IsInAnyRoles(string roles)
    {
        return RoleHelper.IsInAnyRoles(roles, MyRole);
    }

    public static bool IsInRole(string role)
    {
        return IsInAnyRoles(role);
    }

    static string GetUserInfo(string column)
    {
        HttpContext c = HttpContext.Current;
        DataTable dt = c.Items["userinfo"] as DataTable;
        if (dt == null)
        {
            dt = DBHelper.Instance.ExeDataSet("select username, displayname from users_users where uid=@uid",
                new SqlParameter[] { new SqlParameter("@uid", GetUserId) }).Tables[0];
            c.Items["userinfo"] = dt;
        }
        return dt.Rows.Count > 0 ? dt.Rows[0][column].ToString() : "";
    }
}
