using System;
using System.Data;
using System.Data.SqlClient;

public class Logs
{
    /// <summary>
    /// Live bookings that the user made or attends, beginning in the days days from start:
    /// id, title (the subject), begintime, endtime and others2 (the meeting type).
    /// </summary>
    public static DataSet GetLogData(int uid, string loginname, DateTime start, int days)
    {
        return DBHelper.Instance.ExeDataSet(@"select id, intro as title, begintime, endtime, others2 from book_booklist
where (userid=@uid or ';'+attend like @attend) and process in (1,3,5) and begintime>=@start and begintime<@end order by begintime",
            new SqlParameter[] { new SqlParameter("@uid", uid), new SqlParameter("@attend", "%;" + loginname + ";%"),
                new SqlParameter("@start", start.Date), new SqlParameter("@end", start.Date.AddDays(days)) });
    }
}
