/*
 * Returns, as plain-text JSON, one room's bookings that start from now on and end no later than
 * tomorrow at midnight, sorted by start time. Rows come from MOService.GetOutlookCalendarExt, read
 * from yesterday onward, and are filtered through a DataView and copied to a new table. HH:mm
 * copies of the times and an intro copy of the title are added, and the table is serialized with
 * JsonHelper.DataTableToJson; "[]" is written when nothing remains.
 */
using System;

using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using System.Data;
using Book.BLL;

namespace Book.Wap
{
    public partial class GetAjaxBookList : System.Web.UI.Page
    {
       

        protected void Page_Load(object sender, EventArgs e)
        {
            Response.ContentType = "text/plain";
            string roomid = "0";
            string theme = Request["theme"];
            // A missing or empty roomid falls back to room 0.
            if (string.IsNullOrEmpty(Request["roomid"]))
            {
                string ip = Request.UserHostAddress;
                roomid = "0";
            }
            else
            {
                roomid = Request["roomid"];
            }



            // int.Parse throws on a non-numeric roomid, so such a request fails instead of
            // defaulting.
            int iroomid = int.Parse(roomid);


         

            DataView datatable = new DataView(global::Book.BLL.MOService.GetOutlookCalendarExt(iroomid, DateTime.Now.AddDays(-1), "room"));
            datatable.Sort = "begintime asc ";
            // At 10:00, a booking today from 14:00 to 15:00 passes, while one ending tomorrow at
            // 09:00 is dropped because endtime must not pass tomorrow 00:00.
            datatable.RowFilter = " begintime>='" + DateTime.Now.ToString() + "' and endtime<='" + DateTime.Today.AddDays(1) + "'";     //设置过滤条件
            DataTable datatable2 = datatable.ToTable();
            // The columns are added to the filtered copy, so the source table returned by
            // MOService is left as it was.
            datatable2.Columns.Add("begintime1", typeof(String));
            datatable2.Columns.Add("endtime1", typeof(String));
            datatable2.Columns.Add("intro", typeof(string));
            foreach (DataRow row in datatable2.Rows)
            {

                row["begintime1"] = DateTime.Parse(row["begintime"].ToString()).ToString("HH:mm");

                row["endtime1"] = DateTime.Parse(row["endtime"].ToString()).ToString("HH:mm");
                
                row["intro"] = row["title"].ToString();

            }

            if (datatable2.Rows.Count > 0)
            {
                Response.Write(JsonHelper.DataTableToJson(datatable2));

            }
            else
            {
                Response.Write("[]");
            }


        }

    }
}
