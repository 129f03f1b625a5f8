/*
 * Signs a user in from the ddusername cookie. The cookie is decrypted into a username and the
 * matching users_users row is loaded. If the account is enabled, the userinfo cookie and a
 * forms-authentication ticket are written and the browser goes to default.aspx. An unknown
 * username expires the cookie and asks the user to log in again. Without the cookie, the request
 * goes to GetCode_dd.aspx to get a code, or to AutoLogin2.aspx when an authcode is already in the
 * query string.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Book;
using System.Data;
using System.Web.Security;
using System.IO;
using System.Xml.Serialization;
using System.Net.Mail;

namespace Book.dingtalk
{
    public partial class autologin : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // Cookie paths default to the application path; a non-empty apppath setting in
            // web.config replaces it.
            string apppath = System.Web.HttpContext.Current.Request.ApplicationPath;
            if (Helper.GetWebconfig("apppath") != "")
            {
                apppath = Helper.GetWebconfig("apppath");
            }
            string userName = "";
            if (Request.Cookies["ddusername"] != null && !String.IsNullOrEmpty(Request.Cookies["ddusername"].Value))
            {
                // The cookie value is URL-decoded and then passed through SimpleDecryptStr; quotes
                // in the result are doubled before it goes into the query.
                userName = Helper.SimpleDecryptStr(Server.UrlDecode(Request.Cookies["ddusername"].Value));
                DataTable dt = DBHelper.Instance.ExeDataSet(" select * from users_users where username='" + (userName ?? "").Replace("'", "''") + "'").Tables[0];

                if (dt.Rows.Count > 0)
                {
                    DataRow dr = dt.Rows[0];

                    // A disabled account stops here with a message, before any cookie is written.
                    if (dr["isenable"].ToString() == "0")
                    {
                        dt = null;
                        Response.Write("账户被禁用");
                        return;
                    }

                    // Clears these session values so ones from an earlier sign-in don't carry over
                    // to this user.
                    Session["SessionMyUsername"] = null;
                    Session["SessionMyID"] = null;
                    Session["MyRole"] = null;


                    string roles = R.GetUserRolesString(dr["uid"].ToString());

                    // Each userinfo value is URL-encoded, the password entry is left empty, and
                    // the cookie lasts 30 days.
                    HttpContext.Current.Response.Cookies["userinfo"]["userid"] = dr["uid"].ToString();
                    HttpContext.Current.Response.Cookies["userinfo"]["username"] = HttpContext.Current.Server.UrlEncode(dr["username"].ToString());
                    HttpContext.Current.Response.Cookies["userinfo"]["avtor"] = HttpContext.Current.Server.UrlEncode(dr["avtor"].ToString());
                    HttpContext.Current.Response.Cookies["userinfo"]["displayname"] = HttpContext.Current.Server.UrlEncode(dr["displayname"].ToString());
                    HttpContext.Current.Response.Cookies["userinfo"]["deptname"] = HttpContext.Current.Server.UrlEncode(dr["department"].ToString());
                    HttpContext.Current.Response.Cookies["userinfo"]["roles"] = HttpContext.Current.Server.UrlEncode(roles);
                    HttpContext.Current.Response.Cookies["userinfo"]["password"] = "";

                    HttpContext.Current.Response.Cookies["userinfo"].Expires = DateTime.Now.AddDays(30);
                    HttpContext.Current.Response.Cookies["userinfo"].Path = apppath;
                    // Version 1 ticket named by uid, persistent, with the roles string as user
                    // data. It expires after 7 days, so sign-in lapses then even though the cookie
                    // itself lasts 30 days.
                    string userData = FormsAuthentication.Encrypt(new FormsAuthenticationTicket(1, dr["uid"].ToString(), DateTime.Now, DateTime.Now.AddDays(7), true, roles));
                    HttpCookie authCookies = new HttpCookie(FormsAuthentication.FormsCookieName, userData);

                    authCookies.Path = apppath;
                    authCookies.Expires = DateTime.Now.AddDays(30);
                    HttpContext.Current.Response.Cookies.Add(authCookies);

                    Response.Redirect("../default.aspx");
                }
                else
                {
                    HttpCookie dingduser = new HttpCookie("ddusername");
                    dingduser.Value = Server.UrlEncode(Helper.SimpleEncryptStr(userName));

                    // An expiry in the past makes the browser drop the cookie, so the next visit
                    // takes the code route.
                    dingduser.Expires = DateTime.Now.AddDays(-7);
                    dingduser.Path = apppath;
                    Response.Cookies.Add(dingduser);

                    Response.Write("账户错误，请重新登录来修复账户");
                }



            }
            else
            {


                string tmpCode = Request.QueryString["authcode"];

                // With no authcode, a code is fetched first; otherwise it is passed on to
                // AutoLogin2.aspx as code.
                if (string.IsNullOrEmpty(tmpCode))
                {
                    Response.Redirect("GetCode_dd.aspx");
                }
                else
                {
                    Response.Redirect("AutoLogin2.aspx?code=" + tmpCode);
                    
                }




            }


        }
    }
}
