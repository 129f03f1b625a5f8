/*
 * Login page that signs users in either against a directory or against the local user table,
 * depending on Helper.IsUseAd. On first load with directory login on, it shows the area selector
 * and fills it from app_data/ad.xml, which is read as semicolon-separated text lines rather than
 * parsed as XML. On submit the session is abandoned first, then the credentials are checked. A
 * successful login redirects to FormsAuthentication.GetRedirectUrl, using the user id as the name.
 */
using System;

using System.Web.UI;
using System.Web.Security;

using System.IO;
 

namespace Helpdesk
{
    public partial class Login : System.Web.UI.Page
    {
      
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                if (Helper.IsUseAd)
                {
                    this.ph_ad.Visible = true;
                  string[]   lines = File.ReadAllLines(System.Web.HttpContext.Current.Server.MapPath("~/app_data/ad.xml"));
                  string adstring = "";
                    for (int i = 0; i < lines.Length; i++)
                    {
                  
                        string line = lines[i];
                        // Each non-empty line adds its trimmed second ;-separated field to the
                        // dropdown, so "x; corp ;y" adds "corp". A non-empty line without a
                        // semicolon makes parts[1] throw IndexOutOfRangeException.
                        if (line != "")
                        {
                            string[] parts = line.Split(';');
                            if (parts[1].Trim().ToLower()!="")
                            {
                                adstring =   parts[1].Trim();
                                ddl_area.Items.Add(adstring);
                            }
                        }
                       
                    }

                }
            }
        }



        protected void Button1_Click(object sender, EventArgs e)
        {
            Session.Abandon();

            if (Helper.IsUseAd)
            {
                if (ADHelper.LoginByAccount(ddl_area.SelectedItem.Value + "\\" + this.txt_username.Text, this.txt_pwd.Text) == false)
                {
                    Helper.Result(this, "登录失败");
                    return;
                }

                // Once the directory accepts the password, LoginAd maps the same account name to a
                // local numeric user id.
                int uid = UsersHelper.LoginAd(ddl_area.SelectedItem.Value+"\\"+this.txt_username.Text);

                // GetRedirectUrl returns the ReturnUrl from the query string, or the configured
                // default page when there is none.
                Response.Redirect(FormsAuthentication.GetRedirectUrl( uid.ToString(), true));

             }
            else
            {
                LoginForm();
            }
            
        }


        public void LoginForm()
        {
            // A positive id means success. Zero or a negative id shows an error message on the
            // page through Helper.Result.
            int uid = UsersHelper.Login(this.txt_username.Text, this.txt_pwd.Text);
            if (uid > 0)
            {
                Response.Redirect(FormsAuthentication.GetRedirectUrl(uid.ToString(), true));
            }
            else
            {
                Helper.Result(this, "用户名或者密码错误");
            }
        }
 
    }
}
