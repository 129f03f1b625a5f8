/*
 * Reads and writes rows of the book_booklist table through DBHelper.Instance. It offers a lookup
 * by id, a filtered list for one user or for everyone, an insert that returns the new identity, a
 * status change and a full update. The insert and the update bind every value as a named
 * SqlParameter, while the reads and the status change place integer ids and the sort column
 * straight into the SQL text. DeleteBooklist does not remove a row: it rewrites process, so any
 * listing that filters on process decides what counts as gone.
 */
using System;
using System.Data;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
namespace Book.BLL
{
    public class Booklisthelper
    {
        /// <summary>
        /// Returns every column of the row whose id matches, wrapped in a DataSet; an unknown id
        /// gives a table with no rows.
        /// </summary>
        public static DataSet GetBooklistById(int id)
        {
            return DBHelper.Instance.ExeDataSet(" select * from book_booklist where id=" + id.ToString() + " order by id desc");
        }
        /// <summary>
        /// Builds one select from three switches. A uid above zero restricts the rows to that user,
        /// autohide drops bookings whose endtime has passed by the database clock, and orderby
        /// names the column to sort on. For uid 5 with autohide true the WHERE is
        /// getdate()&lt;endtime and userid=5; for uid 0 with autohide false there is no WHERE and
        /// every booking is listed.
        /// </summary>
        public static DataSet GetBooklistByUid(int uid,string orderby,bool  autohide)
        {
            string sql = "  select id,roomname,process, username,createdate,begintime,endtime,intro from  book_booklist  ";

            if (autohide == true)
            {
                if (uid > 0)
                {
                    sql = sql + "  where getdate()<endtime and userid=" + uid.ToString();
                }
                else
                {
                    sql += "  where endtime>getdate() ";
                }
            }
            else if (uid > 0)
            {
                sql = sql + "  where userid=" + uid.ToString();
            }
            // orderby is spliced into the SQL text, so only a bare identifier is kept: letters,
            // digits and underscores, not starting with a digit. For example begintime passes,
            // while "begintime asc", an empty string or null falls back to id.
            if (string.IsNullOrEmpty(orderby) || !Regex.IsMatch(orderby, "^[A-Za-z_][A-Za-z0-9_]*$"))
            {
                orderby = "id";
            }
            sql = sql + " order by " + orderby + " desc ";

            return DBHelper.Instance.ExeDataSet(sql);
        }
        /// <summary>
        /// Inserts one booking and returns what ExeScalar yields for the select scope_identity()
        /// run in the same batch, which is the identity of the row just inserted. others2 must not
        /// be null, because Replace is called on it.
        /// </summary>
        public static object InsertBooklist(string username, int userid,
             DateTime createdate, DateTime bookdate, DateTime begintime,
            DateTime endtime, string contactname, string contactdept,
            string contacttel, string contactemail, string numbers, string intro,
            string roomname, string roomid, string pcname, string pcid, string projectorname, string projectorid,
            string others1, string others2, string attend, string attendtext,
            string notice, string specialrequire, string cc,
            int process, string guid,string aid)
        {
            // Only an exact empty string gets the default category; whitespace is kept as given.
            if (others2 == "")
            {
                others2 = "内部会议";
            }

            string sql = @"
insert into book_booklist( 
username, userid,
createdate,bookdate,begintime,endtime,
contactname,contactdept,contacttel,contactemail, numbers, intro,
roomname,roomid,pcname,pcid,projectorname,projectorid,
others1,others2,attend,attendtext,notice,
specialrequire,cc,
process, guid,aid
)
values
(

@username, @userid,
@createdate,@bookdate,@begintime,@endtime,
@contactname,@contactdept,@contacttel,@contactemail, @numbers, @intro,
@roomname,@roomid,@pcname,@pcid,@projectorname,@projectorid,
@others1,@others2,@attend,@attendtext,@notice,
@specialrequire,@cc,
@process, @guid,@aid
)

 select scope_identity();

";
            // Parameters are matched by name, so their order here need not follow the column list,
            // but each placeholder in the SQL needs an entry. Semicolons are stripped from others2
            // after the empty check, so the stored value never contains one.
            SqlParameter[] p = new SqlParameter[]{
                 new SqlParameter("@username",  username),
                     new SqlParameter("@userid",userid),

                     new SqlParameter("@createdate",createdate),
                     new SqlParameter("@bookdate",bookdate),
                     new SqlParameter("@begintime",begintime),
                     new SqlParameter("@endtime",endtime),

                     new SqlParameter("@contactname",contactname),
                     new SqlParameter("@contactdept",contactdept),
                     new SqlParameter("@contactemail",contactemail),
                     new SqlParameter("@contacttel",contacttel),

                     new SqlParameter("@numbers",numbers),
                     new SqlParameter("@intro",intro),

                     new SqlParameter("@roomname",roomname),
                     new SqlParameter("@roomid",roomid),
                     new SqlParameter("@pcname",pcname),
                     new SqlParameter("@pcid",pcid),
                     new SqlParameter("@projectorname",projectorname),
                     new SqlParameter("@projectorid",projectorid),

                     new SqlParameter("@others1",others1),
                     new SqlParameter("@others2",others2.Replace(";","")),
                     new SqlParameter("@attend",attend),
                     new SqlParameter("@attendtext",attendtext),
                     new SqlParameter("@notice",notice),

                     new SqlParameter("@specialrequire",specialrequire),
                     new SqlParameter("@cc",cc),

                     new SqlParameter("@process",process),
                     new SqlParameter("@guid",guid),
                     new SqlParameter("@aid",aid)
            };
            return DBHelper.Instance.ExeScalar(sql, p);
        }

        /// <summary>
        /// Marks a booking rather than deleting it: process is set to bp, lastupdate to the
        /// database's current time and updateuser to who. The row stays in the table; the AJAX
        /// handlers in this program skip rows whose process is 2 or 4. An id that matches no row
        /// changes nothing.
        /// </summary>
        public static void DeleteBooklist(int id, int bp,string who)
        {

            // id and bp are integers, so their text goes straight into the statement; only who is
            // passed as a parameter.
            string sql = " update book_booklist set process="+bp.ToString() + ", lastupdate=getdate(), updateuser=@who  where id=" + id.ToString();



            SqlParameter[] p = new SqlParameter[]{
                      new SqlParameter("@who",who)                     
                     
            };
            DBHelper.Instance.ExeNonquery(sql, p);
        }




        /// <summary>
        /// Overwrites the editable columns of the booking with the given id, including process, aid
        /// and seq. The username, userid, createdate and guid columns written by InsertBooklist are
        /// left as they are. Unlike DeleteBooklist, lastupdate comes from the caller rather than
        /// the database clock.
        /// </summary>
        public static void UpdateBooklist(int id, string updateuser, DateTime lastupdate,
            DateTime bookdate, DateTime begintime, DateTime endtime,
            string contactname, string contactdept, string contacttel, string contactemail, string numbers, string intro,
            string roomname, string roomid, string pcname, string pcid, string projectorname, string projectorid,
            string others1, string others2,
            string attend, string attendtext, string notice,
            string specialrequire, string cc,
            int process, string aid,int seq)
        {
            // Uses the same default as InsertBooklist, so an empty category is stored the same way
            // on both paths; others2 must not be null here either.
            if (others2 == "")
            {
                others2 = "内部会议";
            }

            string sql = @"
update  book_booklist
 set updateuser=@updateuser,lastupdate=@lastupdate,
bookdate=@bookdate,begintime=@begintime,endtime=@endtime,
contactname=@contactname,contactdept=@contactdept,contacttel=@contacttel,contactemail=@contactemail,numbers=@numbers,intro=@intro,
roomname=@roomname,roomid=@roomid,pcname=@pcname,pcid=@pcid,projectorname=@projectorname,projectorid=@projectorid,
others1=@others1,others2=@others2, 
attend=@attend,attendtext=@attendtext,notice=@notice,
specialrequire=@specialrequire,cc=@cc,
process=@process , aid=@aid, seq=@seq  where id=@id
";


            // @id is bound here as well, so the WHERE clause also uses a parameter.
            SqlParameter[] p = new SqlParameter[]{ 
                     new SqlParameter("@id",id),
                 new SqlParameter("@updateuser",updateuser),
                     new SqlParameter("@lastupdate",lastupdate),
                     
                     new SqlParameter("@bookdate",bookdate),
                     new SqlParameter("@begintime",begintime),
                     new SqlParameter("@endtime",endtime),

                     new SqlParameter("@contactname",contactname),
                     new SqlParameter("@contactdept",contactdept),
                     new SqlParameter("@contactemail",contactemail),
                     new SqlParameter("@contacttel",contacttel),
                     new SqlParameter("@numbers",numbers),
                     new SqlParameter("@intro",intro),

                     new SqlParameter("@roomname",roomname),
                     new SqlParameter("@roomid",roomid),
                     new SqlParameter("@pcname",pcname),
                     new SqlParameter("@pcid",pcid),
                     new SqlParameter("@projectorname",projectorname),
                     new SqlParameter("@projectorid",projectorid),

                     new SqlParameter("@others1",others1),
                     new SqlParameter("@others2",others2.Replace(";","")),
                     new SqlParameter("@attend",attend),
                     new SqlParameter("@attendtext",attendtext),
                     new SqlParameter("@notice",notice),
                     new SqlParameter("@cc",cc),
                     new SqlParameter("@specialrequire",specialrequire),
                     new SqlParameter("@aid",aid),
                     new SqlParameter("@seq",seq),

                     new SqlParameter("@process",process)
            };
            DBHelper.Instance.ExeNonquery(sql, p);
        }

    }
}
