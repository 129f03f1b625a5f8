/*
 * Checks whether a room, pc or projector is free for a time span, and lists a resource's bookings
 * for a calendar view. isFree and isFreeEdit ask the database to count overlapping bookings in
 * process 1, 3 or 5; isFreeEdit leaves out the booking being edited. ValidDateIsOk applies the
 * same overlap rule to rows already loaded in a DataTable. GetOutlookCalendar returns a resource's
 * active bookings that start after the day before a given date.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;

public class MOService
{
    /// <summary>
    /// Returns true only when the count of clashing bookings comes back as "0". A null scalar
    /// becomes "" and so counts as busy.
    /// </summary>
    public static bool isFree(DateTime _start, DateTime _end, string cattype, string catid)
    {

        string sql = @"
            declare @start datetime
            declare @end datetime
            set @start='" + _start.ToString() + "'\r\n            set @end='" + _end.ToString() + "'\r\n\r\n            select count(*)  from book_booklist where 1=1 ";
        // catid must parse as an int or int.Parse throws. An unrecognised cattype adds no resource
        // filter, so bookings of every resource are counted.
        switch (cattype)
        {
            case "room":
                
                sql+= "  and roomid=" + int.Parse(catid).ToString();
                break;
            case "pc":
                sql += "  and pcid=" + int.Parse(catid).ToString();

                break;

            case "projector":
                sql += "  and projectorid=" + int.Parse(catid).ToString();
                break;

            default:
                break;
          }
       // Two spans clash unless one ends at or before the other starts, so touching spans are
       // free. For example, an existing booking 9:00–10:00 and a request 10:00–11:00 make
       // @start>=endtime true, the NOT turns that false, and nothing is counted. Only process 1, 3
       // or 5 counts, which StatusHelper shows as normal or updated; cancelled bookings (2, 4)
       // never block.
       sql+=" and (not ( @start>=endtime  or @end<=begintime ) ) and (process=1 or process=3 or process=5) ";

        string result = DBHelper.Instance.ExeScalar(sql)?.ToString()??"";
      
        return result == "0";
    }
    public static bool isFreeEdit(DateTime _start, DateTime _end, string cattype, string catid,string bookid)
    {
        // A catid of "0" is reported free without querying.
        if (catid == "0") return true;

        // The booking with id bookid is left out so an edited booking does not clash with its own
        // stored times. bookid must parse as an int.
        string sql = @"
                 declare @start datetime
                 declare @end datetime
                 set @start='" + _start.ToString() + "'\r\n                set @end='" + _end.ToString() + "' \r\n               \r\n" +
                
               "               select count(*)  from book_booklist where id<>" + int.Parse(bookid).ToString() + " ";
        switch (cattype)
        {
            case "room":

                sql += "  and roomid=" + int.Parse(catid).ToString();
                break;
            case "pc":
                sql += "  and pcid=" + int.Parse(catid).ToString();

                break;

            case "projector":
                sql += "  and projectorid=" + int.Parse(catid).ToString();
                break;

            default:
                break;
        }
        sql += " and (not ( @start>=endtime  or @end<=begintime ) ) and (process=1 or process=3 or process=5) ";
        string result = DBHelper.Instance.ExeScalar(sql)?.ToString() ?? "";
        return result == "0";
    }

    /// <summary>
    /// Returns false on the first row whose begintime–endtime span overlaps dtstart–dtend, using
    /// the same touching-is-free rule as the SQL checks. An empty table gives true and a null one
    /// gives false.
    /// </summary>
    public static bool ValidDateIsOk(DateTime dtstart, DateTime dtend, DataTable dt)
    {

        if (dt != null)
        {
            bool IsValid = true;
            foreach (DataRow dr in dt.Rows)
            {
                if (dtstart >= Convert.ToDateTime(dr["endtime"]) || dtend <= Convert.ToDateTime(dr["begintime"]))
                {
                    IsValid = true;
                }
                else
                    return false;
            }
            return IsValid;
        }
        else
            return false;

    }


    public static DataTable GetOutlookCalendar(int catid, DateTime dt, string cattype)
    {
        // Keeps bookings whose begintime is later than dt minus one day. For example, dt at noon
        // keeps those starting after noon of the previous day.
        string _start = dt.AddDays(-1).ToString();
        string sql = "";
        // title joins intro, contact department, name, phone and the booking id, e.g. "intro[dept
        // name tel,ID42]".
        sql = @"   select
                     id, 
                     rec, 
                     begintime, 
                     endtime, 
                     intro+'['+contactdept +' '+ contactname+' '+contacttel+',ID'+Convert(nvarchar(20),id)+']' as title, 
                     userid,  
                     others2  ";

        // The FROM and WHERE clauses are appended only for room, pc or projector, so cattype must
        // be one of these for the statement to be complete.
        if (cattype == "room")
        {

            sql = sql + " from book_booklist   where begintime>'" + _start + "' and roomid=" + catid.ToString() + " and process in (1,3,5)   ";
        }
        if (cattype == "pc")
        {
            sql = sql + " from book_booklist   where begintime>'" + _start + "' and pcid=" + catid.ToString() + "  and  process in (1,3,5) ";
        }
        if (cattype == "projector")
        {

            sql = sql + " from book_booklist   where begintime>'" + _start + "' and projectorid=" + catid.ToString() + "  and process in (1,3,5)  ";
        }

        return DBHelper.Instance.ExeDataSet(sql).Tables[0];
    }
}
