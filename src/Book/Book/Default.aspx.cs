/*
 * For a logged-in user, shows the name of the area linked to their account in lt_area, or "无" when
 * there is none. The query result is cached in Session under "myarea".
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Book.Book
{
    public partial class Default : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack) {
                // A user id above 0 is treated as logged in; otherwise pnl_area keeps its default
                // visibility.
                int uid = UserHelper.GetUserId;
                if (uid > 0)//用户存在
                {
                    pnl_area.Visible = true;
                    lt_area.Text = "无";
                    // The cached DataSet is reused for the rest of the session, so a change to the
                    // user's area is not seen until the session is new.
                    DataSet ds = Session["myarea"] as DataSet;
                    if (ds == null)
                    {
                        ds = DBHelper.Instance.ExeDataSet("select id,areaname from  book_category_area inner join users_users on book_category_area.id=users_users.aid where uid=" + uid);
                        Session["myarea"] = ds;
                    }
                    // Only the first joined row is shown when a user matches more than one area.
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        lt_area.Text = ds.Tables[0].Rows[0]["areaname"].ToString();
                    }
                }


            }
        }
    }
}
