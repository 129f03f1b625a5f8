/*
 * Reads and writes a user's personal schedule entries in book_schedular. The full list for a user
 * is fetched through Helper.GetSession under key, and every insert, update and delete then calls
 * Helper.RefreshSession(key) so the list is fetched again. The other queries go to the database
 * directly. Writes match both id and uid, so an entry changes only when its uid matches too.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Web.Configuration;

namespace Book.BLL
{
    public class SchedularHelper
    {

        /// <summary>
        /// The session key of GetLogData(uid); static, so shared by every request, and only read.
        /// </summary>
        public static string key = "myoutlook_";

        
        public static DataSet GetLogData(int uid)
        {
            string _sql = " select * from book_schedular where uid=" + uid;
            return (DataSet)Helper.GetSession(key, _sql);
        }
        public static DataSet GetLogData(int uid, DateTime dt)
        {
            // Returns only entries lying entirely within four days before and four days after dt,
            // read afresh on every call, since the refresh methods clear only key.
            DateTime dt1 = dt.AddDays(-4);
            DateTime dt2 = dt.AddDays(+4);
            string _sql = " select * from book_schedular where uid=" + uid + " and begintime>='" + dt1.ToString("s") + "' and endtime<='" + dt2.ToString("s") + "' ";
            return DBHelper.Instance.ExeDataSet(_sql);
        }
        public static void DeleteLogData(int id, int uid)
        {
            // If no row has both this id and this uid, nothing is deleted, but the entry under key
            // is still refreshed.
            string _sql = " delete from book_schedular  where id=" + id + " and uid=" + uid;
            DBHelper.Instance.ExeNonquery(_sql);
            Helper.RefreshSession(key);
        }
        public static void UpdateLogDateData(int id, DateTime start, DateTime end, int uid)
        {
            string _sql = " update book_schedular set begintime='" + start.ToString("s") + "' , endtime='" + end.ToString("s") + "' where id=" + id + " and uid=" + uid;
            DBHelper.Instance.ExeNonquery(_sql);
            Helper.RefreshSession(key);
        }
        public static void UpdateLogContentsData(int id, string contents, int uid)
        {
            // A null value becomes an empty title, single quotes are doubled for the SQL literal,
            // and the N prefix keeps non-Latin text.
            string _sql = " update book_schedular set title=N'" + (contents ?? "").Replace("'", "''") + "' where id=" + id + " and uid=" + uid;
            DBHelper.Instance.ExeNonquery(_sql);
            Helper.RefreshSession(key);
        }
        public static void InsertLogData(string name, DateTime starttime, DateTime endtime, int uid)
        {
            string _sql = "insert into book_schedular(title,begintime,endtime,uid) values(N'" + (name ?? "").Replace("'", "''") + "','" + starttime.ToString("s") + "','" + endtime.ToString("s") + "','" + uid + "')";
            DBHelper.Instance.ExeNonquery(_sql);
            Helper.RefreshSession(key);
        }
        /// <summary>
        /// Counts entries with ispop=1 that overlap [begin, end). Touching ends do not count, so an
        /// entry from 9:00 to 10:00 falls outside a window from 10:00 to 11:00.
        /// </summary>
        public static int GetSchedularCount(int uid, DateTime begin, DateTime end)
        {
            return int.Parse(DBHelper.Instance.ExeScalar("select count(*) from book_schedular where (uid=" + uid + ") and (ispop=1) and  NOT (([endtime] <= '" + begin.ToString("s") + "') OR ([begintime] >= '" + end.ToString("s") + "'))").ToString());
        }
        /// <summary>
        /// Applies the same filter as GetSchedularCount and returns the rows instead of the count.
        /// </summary>
        public static DataSet GetSchedularData(int uid, DateTime begin, DateTime end)
        {
            return DBHelper.Instance.ExeDataSet("select *  from book_schedular where (uid=" + uid + ") and (ispop=1) and  NOT (([endtime] <= '" + begin.ToString("s") + "') OR ([begintime] >= '" + end.ToString("s") + "'))");
        }
    }
}
