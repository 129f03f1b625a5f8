/*
 * Returns as JSON at most one booking: the next one in the given room to start later today,
 * leaving out process 2 and 4. A bad or missing roomid ends with an empty body, and no booking
 * gives [].
 */
using System;
using System.Linq;
using System.Web;
using System.Data;

namespace Book.Wap
{
    public class GetNextBook : WapBase
    { 
        protected void Page_Load(object sender, EventArgs e)
        { 

            Response.ContentType = "text/plain";

            int roomid = 0;
            try
            {
                roomid = int.Parse(Request["roomid"]);
            }
            catch
            {
                return;
            }
            // top 1 with order by begintime asc picks the earliest future start; when two bookings
            // share that start, either may be returned.
            DataTable dt = DBHelper.Instance.ExeDataSet(@" select top 1   
convert(char(5),begintime,108) as begintime,
convert(char(5),endtime,108) as endtime,
contactname,
contactdept,
intro  ,

(
CASE others2
WHEN '外部会议' THEN '外部会议'
ELSE '内部会议' END) as prop 
from book_booklist  where   datediff(day,begintime,getdate())=0 and   begintime>getdate()    and process<>'2' and process<>'4'  and roomid=" + roomid.ToString() + "   order by begintime asc   ").Tables[0];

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
