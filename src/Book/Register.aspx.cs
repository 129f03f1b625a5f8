/*
 * Self-registration page that works only while the isallowregister setting is 1. The first load
 * lists the departments as div menu items. Submit creates the account through
 * UsersHelper.Register, then redirects on success or reports that the user name exists.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
namespace Book
{
    public partial class Register : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // This check runs on every request, postbacks included; any value other than exactly 1
            // shows the refusal and leaves Page_Load.
            if (Helper.GetWebconfig("isallowregister") != "1")
            {
                Helper.Result(this, "系统禁止注册", "default.aspx");
                return;
            }

            if (!Page.IsPostBack)
            {
                DataSet ds = DBHelper.Instance.ExeDataSet(@" select catname from users_dept order by orderid asc");
                int i = 0;
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    // Items get ids dept0, dept1 and so on in orderid order, with each department
                    // name placed in the markup as stored.
                    lt_dept.Text = lt_dept.Text + "     <DIV class=menuItem id=dept" + i.ToString() + ">" + dr["catname"].ToString() + "</DIV>";
                    i++;
                }
            }
        }

        protected void submit_Click(object sender, EventArgs e)
        {

            string user = username.Text;
            string pwd = password.Text;
            string email_ = email.Text;
            string dpt = txt_department.Text;
            string tel_ = tel.Text;
            string office_ = office.Text;

            string fax_ = fax.Text;

            // A positive id means the account was created; zero or less is reported as a duplicate
            // user name.
            int id =
                       UsersHelper.Register(user, pwd, txt_displayname.Text, office_, fax_, tel_, email_,
                      dpt, image_small.Text, "", txt_title.Text,
                      txt_staffcode.Text,
                      txt_intro.Text, txt_mobile.Text,
                       "");

            if (id > 0)
            {
                // The redirect leaves the response open, so the cache is refreshed; the browser
                // follows the redirect and does not show the alert.
                Response.Redirect(FormsAuthentication.GetRedirectUrl(id.ToString(), true), false);
                Helper.Refresh("users_users_");
                Helper.Result(this, "注册成功", "default.aspx");
            }
            else
            {
                Helper.Result(this, "用户名存在");
            }
        }

    }
}
