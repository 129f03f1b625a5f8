/*
 * Returns, as plain-text JSON, the bookings in every room that have not ended yet, began today or
 * later, and end within 24 hours of now, sorted by start. GetOutlookCalendarExt2 reads the raw
 * rows from book_booklist. GetOutlookCalendarExt expands the recurring rows over the same window
 * with RecurrenceExpander. Page_Load then filters the result, adds HH:mm and intro columns, and
 * serializes it with JsonHelper.DataTableToJson, writing "[]" for an empty result.
 */
using System;
using System.Web;
using System.Data;

using System.Web.Security;
using System.Web.SessionState;
using DayPilot.Web.Ui.Recurrence;
 

namespace Book.Wap.ajax
{
    public partial class GetAllBook : System.Web.UI.Page
    {
      

        protected void Page_Load(object sender, EventArgs e)
        {
            Response.ContentType = "text/plain"; 
            // The window runs from yesterday to two days ahead, so every occurrence the filter
            // below might keep is already expanded.
            DataView datatable = new DataView( GetOutlookCalendarExt(DateTime.Now.AddDays(-1),DateTime.Now.AddDays(2), "room"));
            datatable.Sort = "begintime asc ";
            // At 10:00, a booking today from 09:00 to 11:00 is kept. One today from 08:00 to 09:30
            // is dropped because it has ended. One tomorrow from 09:00 to 10:30 is dropped because
            // it ends after now plus one day.
            datatable.RowFilter = " not ( endtime<='" + DateTime.Now.ToString() + "')  and  begintime>='" + DateTime.Today + "' and endtime<='" +  DateTime.Now.AddDays(1)+ "' ";     //设置过滤条件
            DataTable datatable2 = datatable.ToTable();
            datatable2.Columns.Add("begintime1", typeof(String));
            datatable2.Columns.Add("endtime1",typeof(String));
            datatable2.Columns.Add("intro",typeof(string));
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
        /// <summary>
        /// Hands the raw rows to RecurrenceExpander.Expand with the column names for the rule
        /// (rec), the span (begintime, endtime) and the key (id), plus "Mid", and clips the
        /// expansion to the same dtstart–dtend bounds.
        /// </summary>
        public static DataTable GetOutlookCalendarExt( DateTime dtstart, DateTime dtend, string cattype)
        {
            return RecurrenceExpander.Expand(GetOutlookCalendarExt2(  dtstart,   dtend,   cattype), "rec", "begintime", "endtime", "id", "Mid", dtstart, dtend);
        }
        /// <summary>
        /// The first part of the UNION takes single bookings (rec empty) that start after dtstart.
        /// The second takes every recurring series (rec set) that begins before the day after
        /// dtend, because a series started long ago can still have occurrences inside the window.
        /// Both parts leave out process 2 and 4, and UNION also drops rows that appear in both
        /// parts.
        /// </summary>
        private static DataTable GetOutlookCalendarExt2(  DateTime dtstart, DateTime dtend, string cattype)
        {
            DataTable dt = new DataTable();

            string strSql = "";
            string con = @" select  id, rec, begintime, endtime, roomname,
                      intro AS title, userid, contactname  ";
          
            strSql = con + " from book_booklist   where begintime>'" + dtstart + "' and process<>2 and process<>4 and    rec=''  union  ";
            strSql = strSql + con + " from book_booklist   where process<>2 and process<>4 and  rec<>''  and begintime<'" + dtend.AddDays(1) + "'";

            // The adapter opens and closes the connection itself around Fill.
            System.Data.SqlClient.SqlDataAdapter sda = new System.Data.SqlClient.SqlDataAdapter(strSql, Helper.GetCon("connectionstring"));

            sda.Fill(dt);

            return dt;
        }
    }
}
