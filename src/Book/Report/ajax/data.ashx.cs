/*
 * Chart data endpoint for a date range given by dt1 and dt2. It writes JSON chosen by t: bookings
 * or hours per room or per department, monthly counts, and counts per meeting length. Only
 * bookings with process 1, 3 or 5 are counted. The times and depttimes cases fold long lists into
 * ten pie slices and return early. The other cases only set sql and fall through to the shared
 * query and JSON output at the end.
 */
using System;
using System.Collections;
using System.Web;
using System.Data;
using System.Web.Script.Serialization;
using Book;
using Book.BLL;

namespace Book.Report.ajax
{
    /// <summary>
    /// data 的摘要说明
    /// </summary>
    public class data : System.Web.UI.Page
    {

        protected void Page_Load(object sender, EventArgs e)
        {
            string dt1 = Server.UrlDecode( Request["dt1"]);
            string dt2 = Server.UrlDecode(Request["dt2"]);

            // A missing dt1 defaults to 1 January three years back, and a missing dt2 to 1 January
            // of next year. So in year Y the range runs from (Y-3)-01-01 through the whole of
            // (Y+1)-01-01.
            if (string.IsNullOrEmpty(dt1))
            {
                int year = System.DateTime.Now.Year-3;
                dt1 = year.ToString()+"-01-01";
            }

            if (string.IsNullOrEmpty(dt2))
            {
                int year = System.DateTime.Now.Year +1;
                dt2 = year.ToString()+"-01-01";
            }
   
           
            string sql = "";

            string t = Request["t"];

            DataSet ds = new DataSet();


            int strlen1 = dt1.Length;
            int strlen2 = dt2.Length;

            // Values longer than 20 characters are cut to 19.
            if (strlen1 > 20)
            {
                dt1 = dt1.Substring(0, 19);
            }

            if (strlen2 > 20)
            {
                dt2 = dt2.Substring(0, 19);
            }

            // Only dt1 needs quote doubling, because dt2 reaches the SQL only after
            // DateTime.Parse, which throws FormatException on text it cannot parse.
            dt1 = dt1.Replace("'", "''");

            // The upper bound is the day after dt2, so begintime < nextday includes all of dt2's
            // own day; e.g. a dt2 of 03-31 gives a bound of 04-01.
            string nextday = DateTime.Parse(dt2).AddDays(1).ToString("yyyy-MM-dd");


            switch (t)
            {
                    #region Charts_Page

                    //饼图
                    #region 某个时间段各个会议室的使用情况-次数
                case "times":
                    //因为饼图的数据太多，需要在前端做处理


                    ArrayList al1 = new ArrayList();

                    sql = "select roomname as name, count(*) as value from book_booklist   where begintime>='" + dt1 + "'  and begintime<'" + nextday + "' and process in (1,3,5)  group by roomname order by count(*) desc ";
                    ds = DBHelper.Instance.ExeDataSet(sql);




                    // With ten or more rooms the chart gets exactly ten slices: the nine largest
                    // counts (rows arrive in descending order) plus one 其它 slice that sums the
                    // rest. For example, 12 rooms give 9 items plus one slice holding rows 10 to
                    // 12.
                    if (ds.Tables[0].Rows.Count >= 10)
                    {
                        int count = ds.Tables[0].Rows.Count;
                        for (int i = 0; i < 9; i++)
                        {
                            ChartItem item = new ChartItem();
                            item.name = ds.Tables[0].Rows[i]["name"].ToString();
                            item.value = int.Parse(ds.Tables[0].Rows[i]["value"].ToString());
                            al1.Add(item);
                        }



                        //构建第10个，"其它"
                        ChartItem other = new ChartItem();
                        other.name = "其它";

                        int sum = 0;
                        // The sum starts at index 9, so with exactly 10 rows the 其它 slice holds
                        // only the tenth room.
                        for (int i = 9; i < count; i++)
                        {
                            sum += int.Parse(ds.Tables[0].Rows[i]["value"].ToString());
                        }
                        other.value = sum;

                        //加入第10个，其它的
                        al1.Add(other);



                        

                        JavaScriptSerializer jss = new JavaScriptSerializer();
                        // JavaScriptSerializer writes each ChartItem as an object with name and
                        // value.
                        Response.Write(jss.Serialize(al1));



                    }
                    else
                    {
                        Response.Write(JsonHelper.DataTableToJson(ds.Tables[0]));
                    }


                    // Returning here keeps the shared query at the end of the method from running.
                    return;
                    
                #endregion


                #region 某个时间段各个会议室的使用情况-时长--饼图

                case "during":


                    //因为饼图的数据太多，需要在前端做处理
                    sql = "  select roomname as name,  sum(datediff(Hour,begintime,endtime))   as value  from book_booklist   where begintime>='" + dt1 + "'  and begintime<'" + nextday + "' and process in (1,3,5)  group by roomname order by  sum(datediff(Hour,begintime,endtime))  desc ";
                    break;
                
                #endregion



                #region 某个时间段各个部门的使用情况

                case "depttimes":


                    //因为饼图的数据太多，需要在前端做处理
                    ArrayList al2 = new ArrayList();

                    sql = "select contactdept as name, count(*) as value from book_booklist   where begintime>='" + dt1 + "'  and begintime<'" + nextday + "' and process in (1,3,5)  group by contactdept order by count(*) desc ";
                    ds = DBHelper.Instance.ExeDataSet(sql);




                    // Same ten-slice folding as the times case, grouped by contactdept.
                    if (ds.Tables[0].Rows.Count >= 10)
                    {
                        int count = ds.Tables[0].Rows.Count;
                        for (int i = 0; i < 9; i++)
                        {
                            ChartItem item = new ChartItem();
                            item.name = ds.Tables[0].Rows[i]["name"].ToString();
                            item.value = int.Parse(ds.Tables[0].Rows[i]["value"].ToString());
                            al2.Add(item);
                        }



                        //构建第10个，"其它"
                        ChartItem other = new ChartItem();
                        other.name = "其它";

                        int sum = 0;
                        for (int i = 9; i < count; i++)
                        {
                            sum += int.Parse(ds.Tables[0].Rows[i]["value"].ToString());
                        }
                        other.value = sum;

                        //加入第10个，其它的
                        al2.Add(other);





                        JavaScriptSerializer jss = new JavaScriptSerializer();
                        Response.Write(jss.Serialize(al2));



                    }
                    else
                    {
                        Response.Write(JsonHelper.DataTableToJson(ds.Tables[0]));
                    }


                    return;
                    

                case "deptduring":


                    //因为饼图的数据太多，需要在前端做处理
                    sql = "  select contactdept as name,  sum(datediff(Hour,begintime,endtime))   as value  from book_booklist   where begintime>='" + dt1 + "'  and begintime<'" + nextday + "' and process in (1,3,5)  group by contactdept order by  sum(datediff(Hour,begintime,endtime))  desc ";
                    break;
                
                #endregion




                #region 不同月份的使用情况

                case "trending":
                //不同月份的使用情况
                sql = "  select CONVERT(NVARCHAR(7),begintime,120)  as name,  count(*) as value   from book_booklist   where begintime>='" + dt1 + "'  and begintime<'" + nextday + "' and process in (1,3,5)   group by CONVERT(NVARCHAR(7),begintime ,120)  ";
                break;
                #endregion


                #region  柱状图

                //柱状图
                //不同时长的会议在所有会议中所占的个数（不同的times的数量）

                case "meetingduring":


                  

                    //堆叠柱形图，是会议分布数据，与规模无关
                    //设置前端分组，显示为：时长！ 

                    sql = "  select  CONVERT(nvarchar(20), datediff(MINUTE,begintime,endtime))+'分钟' as name ,    count(*) as value,  '时长' as [group] from book_booklist   where  begintime>='" + dt1 + "'  and begintime<'" + nextday + "' and process in (1,3,5)   group by  CONVERT(nvarchar(20), datediff(MINUTE,begintime,endtime))+'分钟'     ";
                    break;

                    #endregion
                #endregion

            }

         
            // This runs for the cases that only set sql; an unmatched t leaves sql empty.
            ds = DBHelper.Instance.ExeDataSet(sql);
            Response.Write(JsonHelper.DataTableToJson(ds.Tables[0]));







        }
    }

    //为了输出到json中，需要定义一个类
    public class ChartItem
    { 
        /// <summary>
        /// Together with value, this is what JavaScriptSerializer emits for one pie slice.
        /// </summary>
        public string name;
        public int value;
    }
}
