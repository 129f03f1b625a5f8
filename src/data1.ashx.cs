/*
 * Returns one room's bookings as a JSON array written by JavaScriptSerializer. Each element is a
 * CalendarItem with five string properties: the id, a title made of the booking title and the
 * contact name, the start day, and full start and end timestamps. Every row MOService returns from
 * yesterday onward is emitted, with no filtering.
 */
using System;
using System.Web;
using System.Data;

using System.Web.Security;
using System.Web.SessionState;
using System.Collections.Generic;
using System.Runtime.Serialization.Json;
using Book.BLL;

/// <summary>
/// A generic holder of five properties. The serializer writes them under the names id, title, day1,
/// starttime and endtime whatever types are used.
/// </summary>
public  class CalendarItem<T0, T1, T2, T3,T4>
{
   
    public T0 id { get; set; }
    public T1 title { get; set; }

    public T2 day1 { get; set; }
    public T3 starttime { get; set; }
    public T4 endtime { get; set; }
   
 




    public CalendarItem(T0 id, T1 title, T2 day1, T3 starttime, T4 endtime)
    {
        this.id = id;
        this.title = title;
        this.day1 = day1;
        this.starttime = starttime;
        this.endtime = endtime; 
 

    }



}

public class api_data1: System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // roomid is required and must be numeric; int.Parse throws otherwise.
        DataTable dt = Book.BLL.MOService.GetOutlookCalendarExt(int.Parse(Request["roomid"]),DateTime.Now.AddDays(-1),"room");
          

        List<object> list = new List<object>();
        foreach (DataRow row in dt.Rows)
        {

            string id = row["id"].ToString();
            string title = row["title"].ToString() +" "+ row["contactname"].ToString();
            // day1 holds only the date in yyyy-MM-dd form, while starttime and endtime keep the
            // date and the seconds.
            string day1 = DateTime.Parse(row["begintime"].ToString()).ToString("yyyy-MM-dd");
            string starttime = DateTime.Parse(row["begintime"].ToString()).ToString("yyyy-MM-dd HH:mm:ss");
            string endtime = DateTime.Parse(row["endtime"].ToString()).ToString("yyyy-MM-dd HH:mm:ss");

            list.Add(new CalendarItem<string, string, string,  string, string>(id, title, day1, starttime, endtime));

        }

        var json = new System.Web.Script.Serialization.JavaScriptSerializer();
        var json_string = json.Serialize(list);
        Response.Write(json_string);

    }
}
