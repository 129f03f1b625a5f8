/*
 * Returns JSON chart data for one area and month, and the t parameter picks the query: hours per
 * room, bookings per day, bookings per meeting length, or bookings per room. Before they go into
 * the SQL, the area id and month text are trimmed, and the month text has its quotes doubled.
 */
using System;
using System.Data;
using System.Web;

namespace Book.Report.ajax
{
    public partial class ajax_getdata : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
          
            //柱状图，饼图，表格 
            string aid = Request["aid"];
            string dt = Server.UrlDecode(Request["dt"]);//2014年2月


            string sql = "";

            string zhu = Request["t"];

            DataSet ds = new DataSet();


            //防止sql注入
            int strlen1 = aid.Length;
            // Both aid and dt must be present, since their Length is read here. An aid longer than
            // 10 characters is cut to 9, and a dt longer than 20 is cut to 19.
            int strlen2 = dt.Length;

            if (strlen1 > 10)
            {
                aid = aid.Substring(0, 9);
            }

            if (strlen2 > 20)
            {
                dt = dt.Substring(0, 19);
            }

            int areaid;
            int.TryParse(aid, out areaid);
            // aid is replaced by its parsed integer, so any non-numeric value becomes "0".
            aid = areaid.ToString();
            dt = dt.Replace("'", "''");
            /////////////////

            switch (zhu)
            {
                    //资源使用率
                case "userate":

                    // The left join keeps every room of the area, so rooms without bookings in the
                    // month still appear, with a NULL value. The column named minute actually
                    // holds hours (minutes/60.0).
                    sql = @"
        select roomid, catname, minute from
     (
     select id, catname from book_categories where areaid="+aid+@" and cattype='room') A
     left join
     (
     select roomid, sum(datediff(n,begintime,endtime))/60.0 as minute from book_booklist where DATEDIFF(m,begintime,'" + dt + @"')=0 and process<>2 and process<>4  group by roomid
     ) B
     on A.id=B.roomid  order by minute desc
    ";
                    break;

                    //趋势图

                case "trending":
                    // Daily counts for the month. Style 120 cut to 10 characters gives yyyy-mm-dd
                    // names, and the busiest day comes first.
                    sql = "  select CONVERT(NVARCHAR(10),begintime,120) as name,    count(*) as value,  '日期' as [group] from book_booklist   where DATEDIFF(m,begintime,'" + dt + "')=0 and aid=" + aid + " and process<>2 and process<>4   group by CONVERT(NVARCHAR(10),begintime,120)  order by count(*) desc  ";//折线图

                    break;

                    //时长图
                case "timing":

              

                    //会议时长图
                    sql = "  select  CONVERT(nvarchar(20), datediff(MINUTE,begintime,endtime))+'分钟' as name ,    count(*) as value,  '时长' as [group] from book_booklist   where DATEDIFF(m,begintime,'" + dt + "')=0 and  process<>2 and process<>4 and  aid=" + aid + "  group by datediff(MINUTE,begintime,endtime)    "; 

                    break;

                    //会议室排行
                case "rating":
                    sql = "select roomname as name, count(*) as value from book_booklist   where DATEDIFF(m,begintime,'" + dt + "')=0 and aid=" + aid + " and  process<>2 and process<>4   group by roomname order by count(*) desc ";//柱状图

                    break;
            }


            // Only the first result table is serialized.
            ds = DBHelper.Instance.ExeDataSet(sql);
            Response.Write(JsonHelper.DataTableToJson(ds.Tables[0]));


        }
    }
}
