/*
 * Daily booking list page. It shows booking counts for each day from yesterday through three days
 * ahead, and each count links back to this page with that day in dt. It also lists the bookings of
 * the chosen day, or of today when no dt is given. Bookings with process 2 or 4 are left out of
 * both the counts and the list.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.Report
{
    public partial class data_list : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            



            //根据今天，显示昨天，今天，明一，明二，明三
            DateTime dt=System.DateTime.Now;
            DateTime yestoday = dt.AddDays(-1);
            DateTime tomorroy = dt.AddDays(1);
            DateTime today2 = dt.AddDays(2);
            DateTime today3 = dt.AddDays(3);

            // Each label is month/day followed by the weekday text from DtHelper.Week.
            lbl_yestoday.Text = yestoday.ToString("M/d") + "," + DtHelper.Week(yestoday);
            lbl_today.Text = dt.ToString("M/d") + "," + DtHelper.Week(dt);
            lbl_tomorroy.Text = tomorroy.ToString("M/d") + "," + DtHelper.Week(tomorroy);
            lbl_today2.Text = today2.ToString("M/d") + "," + DtHelper.Week(today2);
            lbl_today3.Text = today3.ToString("M/d") + "," + DtHelper.Week(today3);


            // Five SELECT statements in one batch return five result tables in day order, and the
            // hl_* assignments below depend on that order. DateDiff(d, ...)=0 matches any time on
            // that calendar day.
            DataSet ds = DBHelper.Instance.ExeDataSet("" +

                " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'"+yestoday.ToString()+"')=0   "+

                " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + dt.ToString() + "')=0   " +

                " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + tomorroy.ToString() + "')=0   " +

                " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + today2.ToString() + "')=0   " +

                " select count(*) from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'" + today3.ToString() + "')=0   " );



            // COUNT(*) always returns one row, so Rows[0][0] exists in every table.
            hl_yestoday.Text = ds.Tables[0].Rows[0][0].ToString();
            hl_today.Text = ds.Tables[1].Rows[0][0].ToString();
            hl_tomorroy.Text = ds.Tables[2].Rows[0][0].ToString();
            hl_today2.Text = ds.Tables[3].Rows[0][0].ToString();
            hl_today3.Text = ds.Tables[4].Rows[0][0].ToString();


            // The links carry the day as yyyy-MM-dd, the same form GetData later receives from the
            // query string.
            hl_yestoday.NavigateUrl = "data_list.aspx?dt=" + Server.UrlEncode(yestoday.ToString("yyyy-MM-dd"));
            hl_today.NavigateUrl = "data_list.aspx?dt=" + Server.UrlEncode(dt.ToString("yyyy-MM-dd"));
            hl_tomorroy.NavigateUrl = "data_list.aspx?dt=" + Server.UrlEncode(tomorroy.ToString("yyyy-MM-dd"));
            hl_today2.NavigateUrl = "data_list.aspx?dt=" + Server.UrlEncode(today2.ToString("yyyy-MM-dd"));
            hl_today3.NavigateUrl = "data_list.aspx?dt=" + Server.UrlEncode(today3.ToString("yyyy-MM-dd"));

            hl_yestoday.Attributes.Add("data", yestoday.ToString("yyyy-MM-dd"));
            hl_today.Attributes.Add("data", dt.ToString("yyyy-MM-dd"));
            hl_tomorroy.Attributes.Add("data", tomorroy.ToString("yyyy-MM-dd"));
            hl_today2.Attributes.Add("data", today2.ToString("yyyy-MM-dd"));
            hl_today3.Attributes.Add("data", today3.ToString("yyyy-MM-dd"));





            //列表
            _dt = DateTime.Now.ToString("yyyy-MM-dd");
           
            // There is no postback check, so the counts and the list reload on every request.
            if (!string.IsNullOrEmpty(Request.QueryString["dt"]))
            {
                _dt = Server.UrlDecode(Request.QueryString["dt"]);
            }

            this.GetData(_dt);
        }


        public string _dt = "";
        public void GetData(string _dt)
        {
            // The parameter shadows the _dt field, quotes are doubled, and null becomes empty.
            // Convert style 108 gives hh:mi:ss, and char(5) keeps only hours and minutes.
            DataSet ds = DBHelper.Instance.ExeDataSet(" select ID,  convert(char(5),begintime,108) as 开始时间,contactname 联系人,contactdept 联系部门, contacttel 联系电话, numbers 人数, intro 会议主题, roomname 会议室, others1 IT资源,others2 行政资源, pcname 笔记本, projectorname 投影仪  from book_booklist where process<>2 and process<>4 and DateDiff(d,begintime,'"+(_dt ?? "").Replace("'", "''")+"')=0 order by begintime asc ");

            this.gv_lists.DataSource = ds;
            this.gv_lists.DataBind();

        }
        

    }
}
