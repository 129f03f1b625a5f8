/*
 * Profile page for the signed-in user. On the first GET it sends visitors with no user id to
 * login.aspx and fills the form from UsersHelper.GetUserInfoById. The submit button writes the
 * form back through UsersHelper.UpdateUser for the same user id. In directory mode
 * (Helper.IsUseAd) the save still happens, but the user is warned that the directory will
 * overwrite it at the next sign-in.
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
    public partial class MyProfile : System.Web.UI.Page
    {
        /// <summary>
        /// Avatar path used by the markup; it is filled only on the first load, so on postbacks it
        /// stays empty.
        /// </summary>
        public string avtor = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                // Response.Redirect with one argument ends the response, so nothing below runs for
                // a visitor without a user id.
                if (UserHelper.GetUserId <= 0)
                    Response.Redirect("login.aspx");
                if (!Page.IsPostBack)
                {
                    DataTable dt = UsersHelper.GetUserInfoById(UserHelper.GetUserId);
                    if (dt.Rows.Count > 0)
                    {
                        DataRow dr = dt.Rows[0];
                        username.Text = dr["username"].ToString(); 
                        email.Text = dr["email"].ToString();
                        department.Text = dr["department"].ToString();
                        txt_displayname.Text = dr["displayname"].ToString();
                        tel.Text = dr["tel"].ToString();
                        fax.Text = dr["fax"].ToString();
                        office.Text = dr["office"].ToString();
                        txt_title.Text = dr["title"].ToString();
                        txt_staffcode.Text = dr["staffcode"].ToString();
                        avtor = image_small.Text = dr["avtor"].ToString(); 
                        txt_intro.Text = dr["intro"].ToString();
                        mobile.Text = dr["mobile"].ToString();

                        // Flags are stored as text; only the exact value 1 checks a box, and any
                        // other value, including a database null, leaves it clear.
                        cb_issec.Checked = (dr["issec"].ToString() == "1");
                        cb_ismgr.Checked = (dr["ismgr"].ToString() == "1");
                        cb_isstaff.Checked = (dr["isstaff"].ToString() == "1"); 

                        try
                        {
                            // FindByValue returns null when no item has the stored value, and the
                            // empty catch swallows the resulting exception, so the list keeps its
                            // default selection.
                            ddl_sex.Items.FindByValue(dr["sex"].ToString()).Selected = true;
                        }
                        catch { }
                    }
                }
            }
        }
        protected void submit_Click(object sender, EventArgs e)
        {
            bool isstaff = cb_isstaff.Checked;
            bool ismgr = cb_ismgr.Checked;
            bool issec = cb_issec.Checked;
            // Both branches send the same values; they differ only in the message shown and the
            // early return.
            if (Helper.IsUseAd)
            {
                UsersHelper.UpdateUser(UserHelper.GetUserId, username.Text, password.Text, email.Text, department.Text,
                      txt_displayname.Text, tel.Text, fax.Text, office.Text, txt_title.Text,
                      txt_staffcode.Text,
                      image_small.Text, ddl_sex.SelectedItem.Value,
                      txt_intro.Text, mobile.Text,"");
                Helper.Result(this, "本地更新成功,但是在集成域AD模式下，windows server会在下次登录时，再次覆盖本次更新，请联系管理员在服务器上更新。");
                return;
            }
            UsersHelper.UpdateUser(UserHelper.GetUserId, username.Text, password.Text, email.Text, department.Text,
                    txt_displayname.Text, tel.Text, fax.Text, office.Text, txt_title.Text,
                    txt_staffcode.Text,
                    image_small.Text, ddl_sex.SelectedItem.Value,
                    txt_intro.Text, mobile.Text,"");
                 Helper.Result(this, "操作成功");
          
            Helper.Result(this, "更新成功");
        }


    }
    
}
