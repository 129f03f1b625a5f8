/*
 * Returns as JSON today's bookings across every room that have not yet ended, with roomname and
 * hh:mi times, earliest start first, leaving out process 2 and 4; no match gives [].
 */
using System;
using System.Linq;
using System.Web;
using System.Data;

namespace Book.Wap
{
    public class GetAllRoom : WapBase
    { 
        protected void Page_Load(object sender, EventArgs e)
        {
            Response.ContentType = "text/plain";

            // datediff(day, begintime, getdate()) = 0 keeps bookings whose start falls on today's
            // calendar date, whatever the hour.
            DataTable dt = DBHelper.Instance.ExeDataSet(@" select  
convert(char(5),begintime,108) as begintime,
convert(char(5),endtime,108) as endtime,
contactname,
contactdept,
roomname,
intro   ,

(
CASE others2
WHEN '外部会议' THEN '外部会议'
ELSE '内部会议' END) as prop 
from book_booklist  where   datediff(day,begintime,getdate())=0 and   endtime>getdate()    and process<>'2' and process<>'4'      order by begintime asc   ").Tables[0];

            if (dt.Rows.Count > 0)
            {
                Response.Write(JsonHelper.DataTableToJson(dt));
            }
            else
            {
                Response.Write("[]");
            }
        }
       
    }
}
