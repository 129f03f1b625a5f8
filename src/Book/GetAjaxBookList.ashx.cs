/*
 * HTTP handler that writes, as JSON text, the bookings in one room that start later today,
 * earliest first, leaving out process 2 and 4. A missing or non-numeric roomid returns an empty
 * body, and no match gives [].
 */
using System;
using System.Linq;
using System.Web;
using System.Data;

namespace Book
{
    public class GetAjaxBookList : WapBase
    { 
        protected void Page_Load(object sender, EventArgs e)
        {


            Response.ContentType = "text/plain";
            int roomid = 0;
            string theme = Request["theme"];

            try
            {
                roomid = int.Parse(Request["roomid"]);

            }
            catch
            {
                return;
            }
            // Style 108 gives hh:mi:ss and char(5) cuts it to hh:mi, so 09:30:00 becomes 09:30;
            // contactdept has every space removed.
            DataTable dt = DBHelper.Instance.ExeDataSet(@" select  
convert(char(5),begintime,108) as begintime,
convert(char(5),endtime,108) as endtime,
contactname,
ltrim(rtrim(replace(contactdept,' ',''))) as contactdept,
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
