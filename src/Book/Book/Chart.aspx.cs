/*
 * Produces chart data for each room in the area chosen in the area user control, showing how much
 * of its current booking is still left to run. getDataSource reads the area id from the control's
 * ddl_area list, runs one query and serializes NAME/count pairs into the public dataSource field.
 * It runs in the first request's PreRender and again whenever the area changes.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Data.SqlClient;
namespace Book.Book
{
    public partial class Chart : System.Web.UI.Page
    {
        /// <summary>
        /// Stays empty on postbacks other than an area change.
        /// </summary>
        public string dataSource = "";
        protected void Page_PreRender(object sender, EventArgs e)
        {

            if (!Page.IsPostBack)
            {
                dataSource = getDataSource();
            }
        }
        public void area1_changed(object sender, EventArgs e)
        {
            dataSource = getDataSource();
        }
        public void GetRoom()
        {
            int areid = 0;
            DropDownList ddl = area1.FindControl("ddl_area") as DropDownList;

            if (ddl.SelectedItem != null)
            {
                areid = int.Parse(ddl.SelectedItem.Value);
            }
            if (areid > 0)
            {
                string strwhere = " select catname from book_categories where cattype='room' and areaid=" + areid.ToString() + " order by orderid asc ";
            }

           
        }



        public string getDataSource()
        {
            int areid = 0;
            DropDownList ddl = area1.FindControl("ddl_area") as DropDownList;

            // With nothing selected, areid stays 0 and the query filters on areaid=0.
            if (ddl.SelectedItem != null)
            {
                areid = int.Parse(ddl.SelectedItem.Value);
            }
          
            // count is the percentage of the booking still to run, computed with integer math: a
            // booking from 10:00 to 11:30 checked at 10:10 gives 100*80/90 = 88. Only bookings
            // that began today and span the current moment are joined, with process 2 and 4 left
            // out, and rooms without such a booking get 0.
            string strwhere = @"
select A.roomname AS NAME, 
(case when value IS null then 0 else value end) as count 
from
(select id as roomid ,catname as roomname  from book_categories where cattype='room' and areaid=" + areid.ToString() + @") AS A
left join (
select   roomid,  100*(DATEDIFF(minute,GETDATE(),endtime))/(DATEDIFF(minute,begintime,endtime)) as value from book_booklist where  process<>2 and process<>4 and DateDiff(dd,begintime,getdate())=0  and begintime<=GETDATE() and endtime>=GETDATE()  
) as B
on A.roomid=B.roomid

";

           
           System.Data.DataSet bookCount = DBHelper.Instance.ExeDataSet(strwhere);
           List<object> chartData = new List<object>();

           // DataRow column lookup ignores case, so the NAME alias is found under "name".
           foreach (DataRow dataRow in bookCount.Tables[0].Rows)
           {
               chartData.Add(new
               {
                   NAME = dataRow["name"],
                   count = dataRow["count"]
               });
           }

           JavaScriptSerializer serializer = new JavaScriptSerializer();
         

          return serializer.Serialize(chartData);
      
        }

    }
}
