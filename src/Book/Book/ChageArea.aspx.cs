/*
 * Lets the signed-in user choose their area. The first load lists all areas and preselects the
 * user's current one, ignoring the error when it isn't in the list. Saving writes the chosen area
 * id to users_users and clears the myarea session entry.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Net.Mail;
using Book;


namespace Book.Book
{
    public partial class ChageArea : System.Web.UI.Page
    {
        public int uid = 0;
        protected void Page_Load(object sender, EventArgs e)
        {
            uid = UserHelper.GetUserId;

            if (!Page.IsPostBack)
            {
                DataSet ds = BLL.CategoryHelper.GetArea();
                ddl_area.DataTextField = "areaname";
                ddl_area.DataValueField = "id";
                ddl_area.DataSource = ds;
                ddl_area.DataBind();
                try
                {
                    ddl_area.Items.FindByValue(BLL.CategoryHelper.GetAidByUid(uid).ToString()).Selected = true;
                }
                catch { }
                
            }

        }

        protected void btn_save_Click(object sender, EventArgs e)
        {
            // int.Parse means only a numeric list value reaches the update.
            int aid = int.Parse(ddl_area.SelectedItem.Value);
            string sql = " update users_users set aid=" + aid.ToString() + " where uid=" + uid.ToString();
            DBHelper.Instance.ExeNonquery(sql);
            // Removes the session value named myarea so the area from before the change isn't kept
            // there.
            Session["myarea"] = null;


            Helper.Result(this, "操作成功");
        }


    }
}
