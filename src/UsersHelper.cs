/*
 * Manages the users_users accounts and the sign-in state of the current request. Login, LoginAd
 * and Register all end in SignIn, which writes a forms-authentication cookie and a userinfo
 * cookie. The ticket's name is the uid and its user data is the role string, which UserHelper
 * reads back on later requests. Logout expires both cookies and abandons the session. UpdateUser,
 * GetUserInfoById and GetAllUsers work on the table directly. GetPwd sets a password only when
 * users_getpwd holds a matching code less than a day old.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;

/// <summary>
/// Accounts of users_users: sign-in, registration, profile and password reset.
/// </summary>
public class UsersHelper
{
    /// <summary>
    /// Signs the user in; returns the uid, or 0 for a wrong name or password or a disabled account.
    /// </summary>
    public static int Login(string username, string password)
    {
        // The password is compared exactly as passed, so it must reach this method in the same
        // form that Register, UpdateUser and GetPwd store it.
        DataTable dt = DBHelper.Instance.ExeDataSet("select * from users_users where username=@username and password=@password",
            new SqlParameter[] { new SqlParameter("@username", username), new SqlParameter("@password", password) }).Tables[0];
        // isenable is read as text, so only the value "0" blocks sign-in; a NULL column gives ""
        // and the user is let in.
        if (dt.Rows.Count == 0 || dt.Rows[0]["isenable"].ToString() == "0")
        {
            return 0;
        }
        return SignIn(dt.Rows[0]);
    }

    /// <summary>
    /// Signs in a directory account the directory has accepted; its local row is made or
    /// refreshed from the directory.
    /// </summary>
    public static int LoginAd(string account)
    {
        // This form of the account is the key for both the directory search and the local row.
        string username = ADHelper.AccountName(account);
        // Find returns null when no entry's name equals username ignoring case; the local row is
        // then left as it is.
        ADUserInfo info = ADHelper.SearchAdUsers(username).Find(u => u.Username.ToLower() == username.ToLower());
        // A new row gets only its username; every other column takes the table default.
        if (UserByName(username) == null)
        {
            DBHelper.Instance.ExeNonquery("insert into users_users(username) values(@username)", new SqlParameter[] { new SqlParameter("@username", username) });
        }
        // Each directory sign-in overwrites these five columns, so local edits to them do not
        // survive the next LoginAd.
        if (info != null)
        {
            DBHelper.Instance.ExeNonquery("update users_users set displayname=@displayname, email=@email, department=@department, tel=@tel, staffcode=@staffcode where username=@username",
                new SqlParameter[] { new SqlParameter("@username", username), new SqlParameter("@displayname", info.DisplayName), new SqlParameter("@email", info.Email),
                    new SqlParameter("@department", info.Department), new SqlParameter("@tel", info.Tel), new SqlParameter("@staffcode", info.Staffcode) });
        }
        // The row is read again after the insert and update so SignIn sees the refreshed values;
        // it exists here because a missing row was just inserted.
        DataRow dr = UserByName(username);
        if (dr["isenable"].ToString() == "0")
        {
            return 0;
        }
        return SignIn(dr);
    }

    /// <summary>
    /// The users_users row of username, null when there is none.
    /// </summary>
    static DataRow UserByName(string username)
    {
        // If several rows share the name, the first one returned is used.
        DataTable dt = DBHelper.Instance.ExeDataSet("select * from users_users where username=@username",
            new SqlParameter[] { new SqlParameter("@username", username) }).Tables[0];
        return dt.Rows.Count == 0 ? null : dt.Rows[0];
    }

    /// <summary>
    /// Issues the forms ticket (named by the uid, the roles as its user data) and the userinfo cookie.
    /// </summary>
    static int SignIn(DataRow dr)
    {
        // SignIn needs a session and a response; it clears these three session keys so values held
        // for an earlier user do not carry over.
        HttpContext context = HttpContext.Current;
        string apppath = AppHelper.GetAppPath();
        context.Session["SessionMyUsername"] = null;
        context.Session["SessionMyID"] = null;
        context.Session["MyRole"] = null;

        // The same role string goes into the userinfo cookie and into the ticket's user data,
        // which UserHelper.MyRole returns.
        string roles = R.GetUserRolesString(dr["uid"].ToString());
        // Indexing Response.Cookies by name creates the cookie if needed and adds it to the
        // response. The assignments below become subkeys, URL-encoded so that "&" or "=" in a
        // value cannot break the subkey format.
        HttpCookie userinfo = context.Response.Cookies["userinfo"];
        userinfo["userid"] = dr["uid"].ToString();
        userinfo["username"] = context.Server.UrlEncode(dr["username"].ToString());
        userinfo["avtor"] = context.Server.UrlEncode(dr["avtor"].ToString());
        userinfo["displayname"] = context.Server.UrlEncode(dr["displayname"].ToString());
        userinfo["deptname"] = context.Server.UrlEncode(dr["department"].ToString());
        userinfo["roles"] = context.Server.UrlEncode(roles);
        userinfo["password"] = "";
        // The cookie lives 30 days but the ticket expires after 7, so after a week the browser
        // still sends it while forms authentication treats the user as signed out.
        userinfo.Expires = DateTime.Now.AddDays(30);
        userinfo.Path = apppath;

        // Version 1, named by the uid (UserHelper.GetUserId parses it back), issued now, expiring
        // in 7 days, persistent, with the roles as user data.
        string ticket = FormsAuthentication.Encrypt(new FormsAuthenticationTicket(1, dr["uid"].ToString(), DateTime.Now, DateTime.Now.AddDays(7), true, roles));
        HttpCookie authCookie = new HttpCookie(FormsAuthentication.FormsCookieName, ticket);
        // The path is set to the app path; Logout must use the same path to overwrite this cookie.
        authCookie.Path = apppath;
        authCookie.Expires = DateTime.Now.AddDays(30);
        context.Response.Cookies.Add(authCookie);
        // The uid is parsed from its text form; a non-integer value would throw here, after the
        // cookies are already set.
        return int.Parse(dr["uid"].ToString());
    }

    public static void Logout()
    {
        HttpContext context = HttpContext.Current;
        // Each cookie is replaced by an empty one with the same name and path and an expiry in the
        // past. This makes the browser drop it; a different path would leave the original in
        // place.
        foreach (string name in new string[] { FormsAuthentication.FormsCookieName, "userinfo" })
        {
            HttpCookie cookie = new HttpCookie(name, "");
            cookie.Path = AppHelper.GetAppPath();
            cookie.Expires = DateTime.Now.AddDays(-1);
            context.Response.Cookies.Add(cookie);
        }
        context.Session.Abandon();
    }

    /// <summary>
    /// Creates the account and signs it in; returns the new uid, or 0 when the username is taken.
    /// </summary>
    public static int Register(string username, string password, string displayname, string office, string fax, string tel, string email,
        string department, string avtor, string sex, string title, string staffcode, string intro, string mobile, string other)
    {
        // Returns 0 before any insert when the name already exists.
        if (UserByName(username) != null)
        {
            return 0;
        }
        // The new uid is not returned by this insert; it is read back through UserByName below.
        DBHelper.Instance.ExeNonquery(@"insert into users_users(username, password, displayname, office, fax, tel, email, department, avtor, sex, title, staffcode, intro, mobile)
values(@username, @password, @displayname, @office, @fax, @tel, @email, @department, @avtor, @sex, @title, @staffcode, @intro, @mobile)",
            new SqlParameter[] { new SqlParameter("@username", username), new SqlParameter("@password", password), new SqlParameter("@displayname", displayname),
                new SqlParameter("@office", office), new SqlParameter("@fax", fax), new SqlParameter("@tel", tel), new SqlParameter("@email", email),
                new SqlParameter("@department", department), new SqlParameter("@avtor", avtor), new SqlParameter("@sex", sex), new SqlParameter("@title", title),
                new SqlParameter("@staffcode", staffcode), new SqlParameter("@intro", intro), new SqlParameter("@mobile", mobile) });
        // Registration also signs the new account in on the current request, replacing any
        // existing sign-in.
        return SignIn(UserByName(username));
    }

    /// <summary>
    /// Updates the profile; an empty password keeps the old one.
    /// </summary>
    public static void UpdateUser(int uid, string username, string password, string email, string department, string displayname, string tel, string fax,
        string office, string title, string staffcode, string avtor, string sex, string intro, string mobile, string other)
    {
        // Only the password column is optional. The @password parameter is sent in both cases, and
        // SQL Server ignores a parameter the command text does not use.
        string sql = @"update users_users set username=@username, email=@email, department=@department, displayname=@displayname, tel=@tel, fax=@fax,
office=@office, title=@title, staffcode=@staffcode, avtor=@avtor, sex=@sex, intro=@intro, mobile=@mobile";
        // Only the exact empty string keeps the old password; any other value, even spaces,
        // replaces it.
        if (password != "")
        {
            sql += ", password=@password";
        }
        // An unknown uid updates no rows and raises no error.
        DBHelper.Instance.ExeNonquery(sql + " where uid=@uid",
            new SqlParameter[] { new SqlParameter("@uid", uid), new SqlParameter("@username", username), new SqlParameter("@password", password),
                new SqlParameter("@email", email), new SqlParameter("@department", department), new SqlParameter("@displayname", displayname),
                new SqlParameter("@tel", tel), new SqlParameter("@fax", fax), new SqlParameter("@office", office), new SqlParameter("@title", title),
                new SqlParameter("@staffcode", staffcode), new SqlParameter("@avtor", avtor), new SqlParameter("@sex", sex),
                new SqlParameter("@intro", intro), new SqlParameter("@mobile", mobile) });
    }

    public static DataTable GetUserInfoById(int uid)
    {
        // Gives an empty table when the uid does not exist.
        return DBHelper.Instance.ExeDataSet("select * from users_users where uid=@uid", new SqlParameter[] { new SqlParameter("@uid", uid) }).Tables[0];
    }

    /// <summary>
    /// Users whose username or display name contains search.
    /// </summary>
    public static DataSet GetAllUsers(string search)
    {
        // The search text is wrapped in "%". An empty search, "%%", lists every user, and "%" or
        // "_" typed in search act as wildcards, so "a_c" also matches "abc".
        return DBHelper.Instance.ExeDataSet("select * from users_users where username like @search or displayname like @search order by displayname asc",
            new SqlParameter[] { new SqlParameter("@search", "%" + search + "%") });
    }

    /// <summary>
    /// Sets the new password when code is the user's reset code of the last 24 hours.
    /// </summary>
    public static bool GetPwd(int uid, string code, string password)
    {
        int display;
        // The code is compared as a number. For example, "00123" matches a stored display of 123,
        // while a non-numeric code returns false without querying the database.
        if (!int.TryParse(code, out display))
        {
            return false;
        }
        // The code counts only if createdate is later than this moment minus one day. A code
        // created 25 hours ago fails; one created 23 hours ago passes.
        object o = DBHelper.Instance.ExeScalar("select count(*) from users_getpwd where uid=@uid and display=@display and createdate>@createdate",
            new SqlParameter[] { new SqlParameter("@uid", uid), new SqlParameter("@display", display), new SqlParameter("@createdate", DateTime.Now.AddDays(-1)) });
        if (Convert.ToInt32(o) == 0)
        {
            return false;
        }
        // The password is written as given, in the same form Login compares it.
        DBHelper.Instance.ExeNonquery("update users_users set password=@password where uid=@uid",
            new SqlParameter[] { new SqlParameter("@uid", uid), new SqlParameter("@password", password) });
        return true;
    }
}
