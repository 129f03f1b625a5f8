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
                  string[]   strArr3 = File.ReadAllLines(System.Web.HttpContext.Current.Server.MapPath("~/app_data/ad.xml"));
                  string adstring = "";
                    for (int i1 = 0; i1 < strArr3.Length; i1++)
                    {
                  
                        string line = strArr3[i1];
                        if (line != "")
                        {
                            string[] ee = line.Split(';');
                            if (ee[1].Trim().ToLower()!="")
                            {
                                adstring =   ee[1].Trim();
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

                int i = UsersHelper.LoginAd(ddl_area.SelectedItem.Value+"\\"+this.txt_username.Text);

                Response.Redirect(FormsAuthentication.GetRedirectUrl( i.ToString(), true));

             }
            else
            {
                LoginForm();
            }
            
        }


        public void LoginForm()
        {
            int rolename = UsersHelper.Login(this.txt_username.Text, this.txt_pwd.Text);
            if (rolename > 0)
            {
                Response.Redirect(FormsAuthentication.GetRedirectUrl(rolename.ToString(), true));
            }
            else
            {
                Helper.Result(this, "用户名或者密码错误");
            }
        }
 
    }
}
