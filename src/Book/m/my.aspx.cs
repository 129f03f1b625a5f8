/*
 * Lists the signed-in user's bookings from today onward, earliest first, skipping those whose
 * process is 2 or 4.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.m
{
    public class _mybook : System.Web.UI.Page
    {
        protected global::Book.m.menu._menuascx _menuascx1;

        protected Repeater rpt_list;

        protected void Page_Load(object sender, EventArgs e)
        {
            int id = 0;
            id = UserHelper.GetUserId;

            // DATEDIFF(day, GETDATE(), begintime) > -1 keeps today and later: a booking that
            // started yesterday gives -1 and drops out.
            string sql = @"  select id, begintime, endtime, roomname , numbers, intro  from book_booklist where  DATEDIFF(day,GETDATE(),begintime)>-1 and  userid=" + id + " and process<>2 and process<>4 order by begintime asc ";
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            DataTable dt = ds.Tables[0];

            rpt_list.DataSource = dt;
            rpt_list.DataBind();
        }
    }
}
