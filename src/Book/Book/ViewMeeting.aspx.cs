/*
 * Lists one department's bookings on one day, both taken from the query string, skipping those
 * whose process is 2 or 4.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Book.Book
{
    public class ViewMeeting : System.Web.UI.Page
    {
        protected HtmlForm form1;

        protected Repeater rpt_list;

        protected void Page_Load(object sender, EventArgs e)
        {
            string todept = (Request.QueryString["dept"] ?? "").Replace("'", "''");
            string dt = (Server.UrlDecode(Request.QueryString["dt"]) ?? "").Replace("'", "''");

            // DATEDIFF(HOUR) counts hour boundaries crossed, so a meeting from 9:30 to 11:00 shows
            // 2 in during.
            string sql = @" select contactname,intro,contactdept,numbers, DATEDIFF(HOUR,begintime,endtime) as during from book_booklist where process<>2 and process<>4 and contactdept='" + todept + "' and DATEDIFF(d,begintime,'"+dt+"')=0 ";
            DataSet ds =DBHelper.Instance.ExeDataSet (sql );
            rpt_list.DataSource = ds ;
            rpt_list.DataBind();

        }
    }
}
