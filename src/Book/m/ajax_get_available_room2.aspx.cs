/*
 * Answers whether a booking can move from its old slot and room to a new slot and room. It writes
 * "1" when the target is free and "0" when it is not; a missing or malformed time throws instead.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using Book.BLL;

namespace Book.m
{
    public partial class ajax_get_available_room2 : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            DateTime oStart = DateTime.Parse(Request["oStart"]);
            DateTime oEnd = DateTime.Parse(Request["oEnd"]);
            DateTime start = DateTime.Parse(Request["Start"]);
            DateTime end = DateTime.Parse(Request["End"]);
            string oroomid = Request["oRoomid"];
            string roomid = Request["Roomid"];

            DataTable dt = new DataTable();
            bool isRoomChange = false;
            // Room ids are compared as raw strings, so any difference in the text counts as a room
            // change.
            if (oroomid == roomid)
            {
                isRoomChange = false;
            }
            else
            {
                isRoomChange = true;
            }
            // Loads the target room's bookings, with recurrences expanded, from a day before the
            // new start to a day after its end, which covers the day filter in ValidDateIsOk.
            dt = global::Book.BLL.MOService.GetOutlookCalendarExt(int.Parse(roomid), start.AddDays(-1), end.AddDays(+1), "room");
            if (global::Book.BLL.MOService.IsRoomFree2(oStart, oEnd, start, end, dt, isRoomChange))
            {
                Response.Write("1");
            }
            else
            {
                Response.Write("0");
            }
        }
    }
}
