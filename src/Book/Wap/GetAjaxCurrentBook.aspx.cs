/*
 * Reports the booking that is running right now in one room as a single hand-built JSON object.
 * Bookings from MOService.GetOutlookCalendarExt, read from yesterday onward, are filtered to those
 * where begintime <= now <= endtime. The first row supplies the full end time, HH:mm times, the
 * title, the contact fields and the id. When no booking is running, the same seven keys are
 * written with placeholders ("0", or empty for contactdept), so the client gets one shape in both
 * cases.
 */
using System;
using System.Data;
using System.Web;

using System.Web.UI;
using Book.BLL;
namespace Book.Wap
{

    public partial class GetAjaxCurrentBook : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            Response.ContentType = "text/plain";
            // roomid has no default here, and int.Parse below throws if it is missing or not
            // numeric.
            string roomid = Request["roomid"];

            string bookid = "0";
            
            DataView dv = new DataView(global::Book.BLL.MOService.GetOutlookCalendarExt(int.Parse(roomid), DateTime.Now.AddDays(-1), "room"));

            dv.RowFilter = "begintime<='" + DateTime.Now.ToString() + "' and  endtime>='" + DateTime.Now.ToString() + "'";
            string str = "{";
            if (dv.Count>0)
            {
                // If several bookings overlap the current time, only the first in view order is
                // reported, and no sort is set on the view.
                var dr1 = dv[0];
                // ends keeps the date and the seconds in MM/dd/yyyy HH:mm:ss form, while begintime
                // and endtime below keep only hours and minutes.
                string ends = DateTime.Parse(dr1["endtime"].ToString()).ToString("MM/dd/yyyy HH:mm:ss");

                string begintime = DateTime.Parse(dr1["begintime"].ToString()).ToString("HH:mm");
                string endtime = DateTime.Parse(dr1["endtime"].ToString()).ToString("HH:mm");
                string intro = dr1["title"].ToString(); 
                string contactname = dr1["contactname"].ToString();

                string contactdept = dr1["contactdept"].ToString();
                bookid = dr1["id"].ToString();
                str = str + " \"ends\":\"" + ends + "\",";

                 
                    str = str + " \"begintime\":\"" + begintime + "\",";
                    str = str + " \"endtime\":\"" + endtime + "\",";
                    // Free-text fields go through JavaScriptStringEncode so that quotes or
                    // backslashes in them cannot end the JSON string early; the times and the id
                    // are inserted as they are.
                    str = str + " \"intro\":\"" + HttpUtility.JavaScriptStringEncode(intro) + "\",";
                    str = str + " \"bookid\":\"" + bookid + "\",";
                    str = str + " \"contactdept\":\"" + HttpUtility.JavaScriptStringEncode(contactdept) + "\",";
                    str = str + " \"contactname\":\"" + HttpUtility.JavaScriptStringEncode(contactname) + "\"";

            }
            else
            {
                str = str + " \"ends\":\"" + 0 + "\",";


                str = str + " \"begintime\":\"" + 0 + "\",";
                str = str + " \"endtime\":\"" + 0 + "\",";
                str = str + " \"intro\":\"" + 0 + "\",";
                str = str + " \"bookid\":\"" + bookid + "\",";
                str = str + " \"contactdept\":\"" + "" + "\",";

                str = str + " \"contactname\":\"" + 0 + "\"";

            }
            
            str = str + "}";


            Response.Write(str);
        }
    }
}
