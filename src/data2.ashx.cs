/*
 * Works like data1 but lets the caller set the range. It reads dayspan days from the day before dt
 * through the span overload of MOService.GetOutlookCalendarExt, and writes start and end as time
 * only, next to a separate day1 date.
 */
using System;
using System.Web;
using System.Data;

using System.Web.Security;
using System.Web.SessionState;
using System.Collections.Generic;
using System.Runtime.Serialization.Json;

public class api_data2 : System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // dayspan defaults to 31 days and dt defaults to now. Either way the lookup begins one day
        // before the given date.
        int span = 31;
        if (Request["dayspan"] != null)
        {
            span = int.Parse(Request["dayspan"]);
        }
        DateTime dt = DateTime.Now.AddDays(-1);
        if (Request["dt"] != null)
        {
            // dt must parse as a date under the server's culture; otherwise DateTime.Parse throws.
            dt = DateTime.Parse(Request["dt"]).AddDays(-1);
        }

        DataTable dt1 = Book.BLL.MOService.GetOutlookCalendarExt(int.Parse(Request["roomid"]), dt, span, "room");

          

        List<object> list = new List<object>();
        foreach (DataRow row in dt1.Rows)
        {

            string id = row["id"].ToString();
            string title = row["title"].ToString()+" "+row["contactname"].ToString();
            string day1 = DateTime.Parse(row["begintime"].ToString()).ToString("yyyy-MM-dd");
            // Start and end keep only the time because day1 carries the date. A booking that
            // crosses midnight is listed under its start day.
            string starttime = DateTime.Parse(row["begintime"].ToString()).ToString("HH:mm:ss");
            string endtime = DateTime.Parse(row["endtime"].ToString()).ToString("HH:mm:ss");

            list.Add(new CalendarItem<string, string, string, string, string>(id, title, day1, starttime, endtime));

        }

        var json = new System.Web.Script.Serialization.JavaScriptSerializer();
        var json_string = json.Serialize(list);
        Response.Write(json_string);

    }
}
