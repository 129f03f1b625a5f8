/*
 * Password recovery by email. The button handler cleans the address and calls SendCode. SendCode
 * finds the first user with that email and builds a link to chagepwd.aspx carrying the uid and a
 * 6-character code. It then stores the uid and code in users_getpwd, after pruning old rows, and
 * mails the link. SendCode returns false when the address lacks "@", when no user matches, or when
 * sending throws.
 */
namespace Book
{
    using System;
    using System.Data.SqlClient;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    public class getpassword : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlHead Head1;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected TextBox myemail;
        protected RequiredFieldValidator RequiredFieldValidator1;
        protected RegularExpressionValidator RegularExpressionValidator1;
        protected System.Web.UI.WebControls.Button btn_getpassword;

        protected void Page_Load(object sender, EventArgs e)
        {
        }

        protected void btn_getpassword_Click(object sender, EventArgs e)
        {
            // Every space and "%" is stripped from the address before the lookup.
            if (SendCode(myemail.Text.Replace(" ", "").Replace("%", "")))
            {
                Helper.Result(this, "系统已经把账户发送到您的邮件里，由于网络延时，可能需要几分钟");
            }
            else
            {
                Helper.Result(this, "该邮件对应的账户不存在或者系统发生错误");
            }
        }

        public static bool SendCode(string email)
        {
            if (!email.Contains("@"))
            {
                return false;
            }
            string sql = "select uid,username,displayname from users_users where email=@email ";
            SqlParameter[] cmdParms = new SqlParameter[] { new SqlParameter("@email", email) };
            SqlDataReader sdr = DBHelper.Instance.ExeDataReader(sql, cmdParms);
            string httphead = HttpContext.Current.Request.IsSecureConnection ? "https://" : "http://";
            HttpContext context = HttpContext.Current;
            // Read moves to the first row and HasRows reports whether anything matched; if several
            // users share the address, only the first is used.
            sdr.Read();
            if (sdr.HasRows)
            {
                string _uid = sdr["uid"].ToString();
                string _display = sdr["displayname"].ToString();
                string _username = sdr["username"].ToString();
                // The reader is closed before the insert and the send that follow.
                sdr.Close();
                string code = Helper.GetRand(6);
                string appPath = AppHelper.GetAppPath();
                string link = "";
                // For an application at the root, the link is host + "/chagepwd.aspx". For a
                // virtual directory such as "/book", a slash is appended and the link becomes host
                // + "/book/chagepwd.aspx". Port 80 is left out; any other port, such as 8080,
                // appears as "host:8080".
                if (appPath == "/")
                {
                    if (context.Request.Url.Port == 80)
                    {
                        link = httphead + context.Request.Url.Host + "/chagepwd.aspx?uid=" + _uid + "&code=" + code;
                    }
                    else
                    {
                        link = httphead + context.Request.Url.Host + ":" + context.Request.Url.Port + "/chagepwd.aspx?uid=" + _uid + "&code=" + code;
                    }
                }
                else
                {
                    if (!appPath.EndsWith("/"))
                    {
                        appPath = appPath + "/";
                    }
                    if (context.Request.Url.Port == 80)
                    {
                        link = httphead + context.Request.Url.Host + appPath + "chagepwd.aspx?uid=" + _uid + "&code=" + code;
                    }
                    else
                    {
                        link = httphead + context.Request.Url.Host + ":" + context.Request.Url.Port + appPath + "chagepwd.aspx?uid=" + _uid + "&code=" + code;
                    }
                }
                string body = "Dear " + _display + ":<br> 您已经要求取回密码，24小时内有效，您的用户名是" + _username + ", 请单击  <a target=_blank href=" + link + " >" + link + "</a> 更改密码，如果此邮件不是您所申请，可以忽略";
                // datediff(d, getdate(), createdate) is -2 for a row created two days ago, so that
                // row is removed, while a row from yesterday gives -1 and is kept. The code is
                // stored in the display column.
                DBHelper.Instance.ExeNonquery(" delete from users_getpwd where  datediff(d,getdate(),createdate)<-1 ;  insert into users_getpwd(uid,display) values(" + _uid + "," + code + " )");
                try
                {
                    Helper.Sendmail(email, "取回密码", body);
                    return true;
                }
                catch
                {
                    // A failed send returns false, but the users_getpwd row has already been
                    // inserted.
                    return false;
                }
            }
            sdr.Close();
            return false;
        }
    }
}
