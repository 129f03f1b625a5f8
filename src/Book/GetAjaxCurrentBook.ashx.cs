/*
 * Returns as JSON the bookings in the given room whose span from begintime to endtime contains the
 * database's current time, leaving out process 2 and 4. Overlapping bookings give several rows,
 * and no match gives [].
 */
using System;
using System.Linq;
using System.Web;
using System.Data;

namespace Book
{
    public class GetAjaxCurrentBook : WapBase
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
            // ends carries the full endtime next to the hh:mi copy; roomid is compared as a quoted
            // string here.
            DataTable dt = DBHelper.Instance.ExeDataSet(@"  
select 
id,
endtime as ends,
convert(char(5),begintime,108) as begintime,
convert(char(5),endtime,108) as endtime,
contactname,
contactdept,
intro,

(
CASE others2
WHEN '外部会议' THEN '外部会议;'
ELSE '内部会议' END) as prop  
from book_booklist   
where  begintime<=getdate() and endtime>=getdate() and  process<>'2' and process<>'4'     and roomid='" + roomid.ToString() + "'").Tables[0];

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
