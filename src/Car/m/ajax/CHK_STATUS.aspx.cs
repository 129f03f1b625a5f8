/*
 * Answers a request with a JSON list of booking resources, either rooms or projectors, each marked
 * with one of two status labels for a date range. Page_Load checks the two dates from the request,
 * picks GetRoomAll or GetProjectorAll by the "types" value, and writes the serialized list as the
 * response body. Each Get method first loads the undeleted categories of its kind. It then reuses
 * one open connection and one command to count, for each category, the active bookings that
 * overlap the range.
 */
using Dd;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Web;

namespace Car.m.ajax
{
    public partial class chk_status : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // The request values replace these defaults straight away, so a request missing a
            // field yields null here.
            string types = "room";
            string dt1 = "2018-5-10";
            string dt2 = "2018-5-17";
            
            types = Request["types"];
            dt1 = Request["dt1"];
            dt2 = Request["dt2"];

            // Both dates must parse. A missing or malformed value makes DateTime.Parse throw, and
            // the page returns with an empty response body. The queries receive the original
            // strings, not the parsed values.
            try
            {
                DateTime.Parse(dt1);
                DateTime.Parse(dt2);
            }
            catch {

                return;
            }
            List<Item> ret = new List<Item>();
            // Only the exact value "room" selects rooms; any other value, including a missing one,
            // lists projectors.
            if (types == "room")
            {
                ret=GetRoomAll(dt1, dt2);
            }
            else
            {
                ret = GetProjectorAll(dt1, dt2);
            }
            // The output is a JSON array of objects with id, name and status members, as marked on
            // Item.
            DataContractJsonSerializer json = new DataContractJsonSerializer(typeof(List<Item>));
            MemoryStream stream = new MemoryStream();
            json.WriteObject(stream, ret);
            // The stream must be rewound after writing, or the reader would start at the end and
            // read nothing.
            stream.Position = 0;

            StreamReader sr = new StreamReader(stream, Encoding.UTF8);
            string ret2 = sr.ReadToEnd();
            sr.Close();
            stream.Close();
            Response.Write(ret2);

        }

        public List<Item> GetRoomAll(string _start, string _end)
        {
            // Room names carry their num column in parentheses, e.g. catname "A" with num 12
            // becomes "A(12)".
            string sql = $" select id, catname+'('+ convert(nvarchar(20), num)+')' as name from book_categories where cattype='room' and isdelete=0 order by catname asc ; ";
            System.Data.DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            System.Data.DataTable dt = ds.Tables[0];
            List<Item> ret = new List<Item>();

            System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
            System.Data.SqlClient.SqlConnection con = new System.Data.SqlClient.SqlConnection(Helper.GetCon());
            cmd.Connection = con;

            con.Open();
            foreach (System.Data.DataRow dr in ds.Tables[0].Rows)
            {
                Item i = new Item();
                i.id = dr["id"].ToString();
                i.name = dr["name"].ToString();
                // A booking overlaps unless it ends at or before the range start or begins at or
                // after the range end. Ranges that only touch don't count: a booking from 17 to 18
                // does not clash with a range ending at 17. Only bookings whose process is 1, 3 or
                // 5 are counted.
                sql = "select count(*)  from book_booklist   where  not (@end<=begintime   or @start>=endtime )   and   (process=1 or process=3 or process=5) and   roomid=@id";
                cmd.CommandText = sql;
                // The same command is reused for every category, so the previous row's parameters
                // must be cleared before the new ones are added.
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@end", (object)_end ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@start", (object)_start ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@id", dr["id"] ?? DBNull.Value);
                // A count of zero gives the first label; any other result gives the second.
                if (cmd.ExecuteScalar()?.ToString() == "0")
                {
                    i.status = "空闲";
                }
                else
                {
                    i.status = "繁忙";
                }
                ret.Add(i);
            }
            con.Close();
            return ret;

        }

        public List<Item> GetProjectorAll(string _start, string _end)
        {
            // Unlike rooms, projector names are the bare catname with no count appended.
            string sql = $" select id, catname  as name from book_categories where cattype='projector' and isdelete=0 order by catname asc ; ";
            System.Data.DataSet ds = DBHelper.Instance.ExeDataSet(sql);

            System.Data.DataTable dt = ds.Tables[0];
            List<Item> ret = new List<Item>();

            System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
            System.Data.SqlClient.SqlConnection con = new System.Data.SqlClient.SqlConnection(Helper.GetCon());
            cmd.Connection = con;
            con.Open();
            foreach (System.Data.DataRow dr in ds.Tables[0].Rows)
            {
                Item i = new Item();
                i.id = dr["id"].ToString();
                i.name = dr["name"].ToString();
                // Same overlap and process test as for rooms, but matched on projectorid.
                sql = "select count(*)  from book_booklist   where  not (@end<=begintime   or @start>=endtime )   and   (process=1 or process=3 or process=5) and   projectorid=@id";
                cmd.CommandText = sql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@end", (object)_end ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@start", (object)_start ?? DBNull.Value);
                cmd.Parameters.AddWithValue("@id", dr["id"] ?? DBNull.Value);
                if (cmd.ExecuteScalar()?.ToString() == "0")
                {
                    i.status = "空闲";
                }
                else
                {
                    i.status = "繁忙";
                }
                ret.Add(i);
            }
            con.Close();
            return ret;

        }

    }



    /// <summary>
    /// Fields default to "", and the JSON serializer emits all three.
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class Item
    {
        [System.Runtime.Serialization.DataMember]
        public string id = "";
        [System.Runtime.Serialization.DataMember]
        public string name = "";
        [System.Runtime.Serialization.DataMember]
        public string status = "";
    }

}
