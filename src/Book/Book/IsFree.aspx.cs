/*
 * Answers a room availability check in plain text, writing "1" when the requested start–end range
 * is free and "0" when it is not. With mod=edit it also reads the booking's original ostart and
 * oend, and MOService.IsRoomFree judges against calendar data loaded from one day before start.
 * Otherwise ValidDateIsOk judges against data loaded from two days before start, and type is
 * passed on to the calendar lookup in both cases.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Book.BLL;
using System.Data.SqlClient;
namespace Book.Book
{
    public partial class IsFree : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            Response.ContentType = "text/plain";

            // int.Parse and DateTime.Parse throw on a missing or malformed value, so such a
            // request ends in an error rather than 0 or 1.
            int id = int.Parse(Request["roomid"]);

            DateTime start = DateTime.Parse(Request["start"]);

            DateTime end = DateTime.Parse(Request["end"]);
            string type = Request["type"];
            string mod = Request["mod"];
            if (Request["mod"] == "edit")
            {
                DateTime ostart = DateTime.Parse(Request["ostart"]);



                DateTime oend = DateTime.Parse(Request["oend"]);



                DataTable datanow = global::Book.BLL.MOService.GetOutlookCalendarExt(id, start.AddDays(-1), type);

                if (!global::Book.BLL.MOService.IsRoomFree(ostart, oend, start, end, datanow))
                {
                    Response.Write("0");

                }
                else
                {
                    Response.Write("1");
                }

            }
            else
            {
                DataTable data = global::Book.BLL.MOService.GetOutlookCalendarExt(id, start.AddDays(-2), type);

                if (!MOService.ValidDateIsOk(start, end, data))
                {
                    Response.Write("0");

                }
                else
                {
                    Response.Write("1");
                }
            }



        }






    }
}
