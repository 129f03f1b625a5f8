/*
 * Builds the mobile home list of the signed-in user's upcoming meetings: those not yet ended,
 * whose process is neither 2 nor 4, that the user booked or attends. One batch returns per-date
 * counts and the meeting rows. Process walks the dates and, under each date's header with its
 * count, writes one list entry per meeting of that date into lt_mymeeting.
 */
using Book.BLL;
using Book.m.menu;
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace m.book
{
    public class _default : System.Web.UI.Page
    {
        protected global::Book.m.menu._menuascx _menuascx1;

        protected Literal lt_mymeeting;

        protected void Page_Load(object sender, EventArgs e)
        {
            int loginId = UserHelper.GetUserId;
            string _loginname = (UserHelper.GetLoginName ?? "").Replace("'", "''");

            // UNION drops rows found by both branches, so a meeting the user booked and also
            // attends counts once. attend is matched as ;-separated login names: the leading ';'
            // lets '%;name;%' match the first entry too, and only whole names match, so ;ab; does
            // not match the name b.
            string sql = @"


select COUNT(*) c, date
from 
(
select id, CONVERT(nvarchar(100), begintime, 23) as date from book_booklist where userid=" + loginId + @" and endtime>GETDATE() and process<>2 and process<>4 
union
select id, CONVERT(nvarchar(100), begintime, 23) as date  from book_booklist where ';'+attend  like '%;" + _loginname + @";%' and endtime>GETDATE() and process<>2 and process<>4   
) B group by date ; 


select * from (
select id,  CONVERT(nvarchar(100), begintime, 23) as date,  specialrequire as sr, numbers, begintime,endtime, attendtext, contactname,roomname,intro from book_booklist with(nolock) where userid=" + loginId + @" and endtime>GETDATE() and process<>2 and process<>4
union   
select id,   CONVERT(nvarchar(100), begintime, 23) as date, specialrequire as sr, numbers, begintime,endtime,attendtext, contactname,roomname,intro from book_booklist  with(nolock) where   ';'+attend like '%;" + _loginname + @";%' and endtime>GETDATE() and process<>2 and process<>4 
) A order by begintime 
";
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            Process(ds.Tables[0], ds.Tables[1]);
        }

        public void Process(DataTable date, DataTable detail)
        {
            StringBuilder strhtml = new StringBuilder();

            string dt = "";
            string _num = "0";

            string itemhtml = "";
            foreach (DataRow dr in date.Rows)
            {
                itemhtml = "";
                dt = dr["date"].ToString();
                _num = dr["c"].ToString();
                string today = DateTime.Now.ToString("yyyy-MM-dd");
                string todaytext = today == dt ? "(今天)" : "";
               
                strhtml.Append(" <li data-role='list-divider'>" + dt + todaytext + " <span class=ui-li-count>" + _num + "</span></li>");

                // Both queries format the date with style 23, yyyy-MM-dd, so it equals this header
                // value and the today string.
                DataRow[] detailitem = detail.Select("date='"+dt+"'");
                foreach (DataRow item in detailitem)
                {
                    DateTime bt = DateTime.Parse(item["begintime"].ToString());
                    DateTime et = DateTime.Parse(item["endtime"].ToString());

                    itemhtml = " <li><a href=# >" + HttpUtility.HtmlEncode(item["contactname"]) + "(" + HttpUtility.HtmlEncode(item["numbers"]) + "人)</h2>";
                    itemhtml += " <p><strong>" + HttpUtility.HtmlEncode(item["roomname"]) + "," + bt.ToString("HH:mm") + "~" + et.ToString("HH:mm") + " &nbsp;&nbsp;" + HttpUtility.HtmlEncode(item["attendtext"]) + " </strong></p>";
                    itemhtml += "   <p>" + HttpUtility.HtmlEncode(item["intro"]) + "</p>";
                    // Duration is in decimal hours, so 90 minutes shows 1.5; the special
                    // requirement is escaped for JavaScript first and for the HTML attribute
                    // second, since the browser decodes the attribute before running the script.
                    itemhtml += " <p class=ui-li-aside><strong>" + (et - bt).TotalMinutes / 60 + "</strong>H</p></a> " +
                                "   <a href=# onclick=\"alert('特别需求:" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(item["sr"].ToString())) + "')\">Purchase album</a> </li>";
                    strhtml.Append(itemhtml);
                }
            }

            lt_mymeeting.Text = strhtml.ToString();
        }
    }
}
