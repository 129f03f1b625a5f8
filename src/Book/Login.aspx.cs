/*
 * Signs a user in, either against Active Directory or against the application's own user store,
 * depending on Helper.IsUseAd. On success with "t=quicklogin" in the query, the page is assumed to
 * sit inside a layer iframe, and it emits a script that sends the parent to default.aspx and
 * closes the frame. Otherwise it redirects to the URL that FormsAuthentication.GetRedirectUrl
 * picks. Failures show a message through Helper.Result.
 */
namespace Book
{
    using System;
    using System.Data.SqlClient;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    public class Login :System.Web.UI.Page
    {
        protected HtmlForm form1;
        protected TextBox txt_username;
        protected System.Web.UI.WebControls.Button Button1;
        protected TextBox txt_pwd;
        protected RequiredFieldValidator RequiredFieldValidator2;
        protected RequiredFieldValidator RequiredFieldValidator3;

        protected void Button1_Click(object sender, EventArgs e)
        {
            // Drops any earlier session before authenticating; ASP.NET applies the abandonment at
            // the end of this request.
            base.Session.Abandon();
            if (Helper.IsUseAd)
            {
                if (!ADHelper.LoginByAccount(this.txt_username.Text, this.txt_pwd.Text))
    {
        Helper.Result(this, "登录失败");
    }
    else
    {
        // In the Active Directory path, the account name is mapped to a local uid after the
        // directory check succeeds.
        int uid = UsersHelper.LoginAd(this.txt_username.Text);
        if (base.Request.QueryString["t"] == "quicklogin")
        {
            string js = "<script language=javascript>parent.location.href='default.aspx'; var index = parent.layer.getFrameIndex(window.name);parent.layer.close(index);</script>";
            Page.RegisterClientScriptBlock("close",js);
        }
        else
        {
            // GetRedirectUrl only returns the ReturnUrl query value or the configured default URL;
            // it does not issue the authentication cookie itself.
            base.Response.Redirect(FormsAuthentication.GetRedirectUrl(uid.ToString(), true));
        }
    }
            }
            else
            {
                this.LoginForm();
            }
        }

        public void LoginForm()
        {
            // Any uid of 0 or less is treated as a failed login.
            int uid = UsersHelper.Login(this.txt_username.Text, this.txt_pwd.Text);
            if (uid > 0)
            {
                if (base.Request.QueryString["t"] == "quicklogin")
                {
                    string js = "<script language=javascript>parent.location.href='default.aspx'; var index = parent.layer.getFrameIndex(window.name);parent.layer.close(index);</script>";
                    Page.RegisterClientScriptBlock("close", js);
                }
                else
                {
                    base.Response.Redirect(FormsAuthentication.GetRedirectUrl(uid.ToString(), true));
                }
            }
            else
            {
                Helper.Result(this, "用户名或者密码错误");
            }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
        }
    }
}
