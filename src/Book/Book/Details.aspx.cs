/*
 * Shows one booking, chosen by the id query string, in FormView1 and decides whether the pl_cancel
 * placeholder appears. It is hidden when the booking's process is 2 or 4. Otherwise it is shown to
 * users in the administrators or audit role, and to the user who made the booking.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Book.BLL;

namespace Book.Book
{
    /// <summary>
    /// 预定详细信息View
    /// </summary>
    public partial class Details : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (Request.QueryString["id"] != null)
            {
                // int.Parse throws when the id is not numeric; without an id nothing is bound.
                DataSet ds = Booklisthelper.GetBooklistById(int.Parse(Request.QueryString["id"]));
                FormView1.DataSource = ds;
                FormView1.DataBind();
                // Process is compared as text, so only the exact values "2" and "4" hide the
                // button.
                if (ds.Tables[0].Rows[0]["process"].ToString() == "2" || ds.Tables[0].Rows[0]["process"].ToString() == "4")
                {
                    //判断是否为已删除，如果为已删除则详细信息里不会显示取消预定按钮.
                    pl_cancel.Visible = false;
                }
                else
                {
                if (UserHelper.IsInAnyRoles("administrators;audit"))
                {
                    pl_cancel.Visible = true;
                }
                else {
                    // Both user ids are compared as strings, so a logged-out user id of 0 matches
                    // only a booking stored with userid 0.
                    if (UserHelper.GetUserId.ToString() == ds.Tables[0].Rows[0]["userid"].ToString())
                    {
                        pl_cancel.Visible = true;
                    }
                    else
                    {
                        pl_cancel.Visible = false;
                    }
                }
                }
            }

        }
    }
}
