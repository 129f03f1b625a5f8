/*
 * Lists every booking on the day given by the dt query value, across all rooms, in start-time
 * order, skipping bookings whose process is 2 or 4.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Book.m
{
    public class meeting : System.Web.UI.Page
    {
        protected HtmlForm form1;

        protected Repeater rpt_list;

        protected void Page_Load(object sender, EventArgs e)
        {

            // datediff(day) compares calendar days only, and quotes in dt are doubled to keep it
            // inside the literal.
            string sql = @"
select   begintime, roomname,
  endtime, contactname,
contactdept, intro from book_booklist
where process<>2 and process<>4 and  (datediff(day,begintime,'" + (Server.UrlDecode(Request.QueryString["dt"]) ?? "").Replace("'", "''") + "')=0)  order by begintime asc ";
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            rpt_list.DataSource = ds;
            rpt_list.DataBind();
        }
    }
}
