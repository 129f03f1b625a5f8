/*
 * Shows a five-day booking summary, from yesterday to three days ahead, above a grid of one day's
 * bookings. Page_Load sets each day's label to month/day and weekday and runs five count queries
 * in one batch. It puts the counts into hyperlinks that reopen this page with that day in dt. It
 * then lists the day from dt, or today when dt is absent, through GetData. Only bookings whose
 * process is neither 2 nor 4 are counted or listed.
 */
using Book.BLL;
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.Report
{
    public class _default : System.Web.UI.Page
    {
        protected Label lbl_yestoday;

        protected Label lbl_today;

        protected Label lbl_tomorroy;

        protected Label lbl_today2;

        protected Label lbl_today3;

        protected HyperLink hl_yestoday;

        protected HyperLink hl_today;

        protected HyperLink hl_tomorroy;

        protected HyperLink hl_today2;

        protected HyperLink hl_today3;

        protected GridView gv_lists;

        #region 公共参数
        /// <summary>
        /// Date of the grid as yyyy-MM-dd text, from today or the dt query value; Page_Load sets it
        /// before calling GetData.
        /// </summary>
        public string _dt = "";
        #endregion
        protected void Page_Load(object sender, EventArgs e)
        {
            DateTime today = DateTime.Now;
            DateTime yesterday = today.AddDays(-1);
            DateTime tomorrow = today.AddDays(1);
            DateTime today2 = today.AddDays(2);
            DateTime today3 = today.AddDays(3);

            lbl_yestoday.Text = yesterday.ToString("M/d") + "," + BookHelper.Week(yesterday);
            lbl_today.Text = today.ToString("M/d") + "," + BookHelper.Week(today);
            lbl_tomorroy.Text = tomorrow.ToString("M/d") + "," + BookHelper.Week(tomorrow);
            lbl_today2.Text = today2.ToString("M/d") + "," + BookHelper.Week(today2);
            lbl_today3.Text = today3.ToString("M/d") + "," + BookHelper.Week(today3);

            string sql = "";
            // The days go in as DateTime's default, culture-formatted text for SQL Server to
            // parse; DATEDIFF(d) compares calendar days only, so a booking starting at any hour of
            // tomorrow counts for tomorrow.
            sql += " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + yesterday + "')=0   ";
            sql += " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + today + "')=0   ";
            sql += " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + tomorrow + "')=0   ";
            sql += " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + today2 + "')=0   ";
            sql += " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + today3 + "')=0   ";
            // The batch returns one table per SELECT in order, so table 0 is yesterday and table 4
            // is three days ahead, each holding a single count row.
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            hl_yestoday.Text = ds.Tables[0].Rows[0][0].ToString();
            hl_today.Text = ds.Tables[1].Rows[0][0].ToString();
            hl_tomorroy.Text = ds.Tables[2].Rows[0][0].ToString();
            hl_today2.Text = ds.Tables[3].Rows[0][0].ToString();
            hl_today3.Text = ds.Tables[4].Rows[0][0].ToString();

            hl_yestoday.NavigateUrl = "default.2.aspx?dt=" + Server.UrlEncode(yesterday.ToString("yyyy-MM-dd"));
            hl_today.NavigateUrl = "default.2.aspx?dt=" + Server.UrlEncode(today.ToString("yyyy-MM-dd"));
            hl_tomorroy.NavigateUrl = "default.2.aspx?dt=" + Server.UrlEncode(tomorrow.ToString("yyyy-MM-dd"));
            hl_today2.NavigateUrl = "default.2.aspx?dt=" + Server.UrlEncode(today2.ToString("yyyy-MM-dd"));
            hl_today3.NavigateUrl = "default.2.aspx?dt=" + Server.UrlEncode(today3.ToString("yyyy-MM-dd"));

            // The data attribute carries the same date as the link's dt value.
            hl_yestoday.Attributes.Add("data", yesterday.ToString("yyyy-MM-dd"));
            hl_today.Attributes.Add("data", today.ToString("yyyy-MM-dd"));
            hl_tomorroy.Attributes.Add("data", tomorrow.ToString("yyyy-MM-dd"));
            hl_today2.Attributes.Add("data", today2.ToString("yyyy-MM-dd"));
            hl_today3.Attributes.Add("data", today3.ToString("yyyy-MM-dd"));

            _dt = DateTime.Now.ToString("yyyy-MM-dd");
            if (!string.IsNullOrEmpty(Request.QueryString["dt"]))
            {
                _dt = Server.UrlDecode(Request.QueryString["dt"]);
            }
            GetData(_dt);
        }

        public void GetData(string _dt)
        {

            // convert(char(5), begintime, 108) cuts hh:mi:ss to hh:mi, so 14:05:00 shows as 14:05;
            // the aliases become the grid's column names, and rows are sorted by start time.
            string sql = @" select ID,  convert(char(5),begintime,108) as 开始时间,contactname 联系人,contactdept 联系部门, contacttel 联系电话, numbers 人数, intro 会议主题, roomname 会议室, others1 IT资源,others2 行政资源, pcname 笔记本, projectorname 投影仪  from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + (_dt ?? "").Replace("'", "''") + "')=0 order by begintime asc ";
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            gv_lists.DataSource = ds;
            gv_lists.DataBind();
        }
    }
}
