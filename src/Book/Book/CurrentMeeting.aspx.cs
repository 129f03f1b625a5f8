/*
 * Shows, for each room in the area picked in the area1 control, the booking running now and the
 * next booking later today. BindRoom loads both sets of bookings into currMeeting with one batch
 * query, then binds the area's room list to gv_room. GetCurrentStatus and GetNextStatus each take
 * a room id and look it up in currMeeting's first or second table, so BindRoom must have run
 * before either is called. Binding happens on the first render and again whenever the area
 * changes.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
namespace Book.Book
{
    /// <summary>
    /// 大会议室当前状态
    /// </summary>
    public partial class CurrentMeeting : System.Web.UI.Page
    {
        /// <summary>
        /// Holds the two result sets from BindRoom: Tables[0] has meetings in progress and
        /// Tables[1] has meetings later today; both status methods read it.
        /// </summary>
        DataSet currMeeting = new DataSet();
        DataTable dt = new DataTable();
        DataView dv = new DataView();
        /// <summary>
        /// The status methods overwrite these shared fields on every call, so they only ever hold
        /// the values from the last room formatted.
        /// </summary>
        string dt1 = "";
        string dt2 = "";
        string name = "";
        string subject = "";
        protected void Page_PreRender(object sender, EventArgs e)
        {
            // On postbacks the page rebinds only through area1_changed.
            if (!IsPostBack)
            {
                BindRoom();
            }
        }
        public void area1_changed(object sender, EventArgs e)
        {
            BindRoom();
        }
        public void BindRoom()
        {
            //获取当前会议状态
            string sql = " select begintime,endtime,contactname,intro,roomid from book_booklist    where  begintime<getdate() and endtime>=getdate() and  process in (1,3,5) ";
            // The ';' joins two SELECTs so one ExeDataSet call returns both tables, in the order
            // the status methods index them.
            sql += " ; ";
            // begintime>GETDATE() keeps bookings not yet started, and
            // DATEDIFF(d,endtime,GETDATE())=0 keeps those ending on today's date. Ordering by
            // begintime makes a room's first row its earliest upcoming booking.
            sql += " select  begintime,endtime,contactname,intro,roomid from book_booklist    where   begintime>GETDATE()  and  DATEDIFF(d,endtime,GETDATE())=0    and   process in (1,3,5)      order by begintime asc  ";

            currMeeting = DBHelper.Instance.ExeDataSet(sql);
            gv_room.DataSource = GetRoomData();
            gv_room.DataBind();
        }

        private DataTable GetRoomData()
        {
            //获取会议室列表
            int areaid = 0;
            // With no selected item, areaid stays 0 and the query asks for rooms whose areaid is
            // 0. int.Parse throws if the selected value is not numeric.
            DropDownList ddl = area1.FindControl("ddl_area") as DropDownList;
            if (ddl.SelectedItem != null)
            {
                areaid = int.Parse(ddl.SelectedItem.Value);
            }
            string sql = " select catname,num ,id as roomid from  book_categories where cattype='room' and areaid=" + areaid + " order by orderid asc ";
            DataSet ds = DBHelper.Instance.ExeDataSet(sql);
            return ds.Tables[0];
        }

        public string GetCurrentStatus(object roomid)
        {
            dt = currMeeting.Tables[0];
            dv = new DataView(dt);
            // The filter keeps only this room's rows, and dv[0] is the first match.
            dv.RowFilter = "roomid=" + roomid;
            if (dv.Count > 0)
            {
                DataRowView drv = dv[0];
                // Times are cut to HH:mm, so a booking from 14:30 to 15:00 renders as
                // "14:30--15:00" followed by the HTML-encoded contact name and subject.
                dt1 = DateTime.Parse(drv["begintime"].ToString()).ToString("HH:mm");
                dt2 = DateTime.Parse(drv["endtime"].ToString()).ToString("HH:mm");
                name = HttpUtility.HtmlEncode(drv["contactname"].ToString());
                subject = HttpUtility.HtmlEncode(drv["intro"].ToString());
                return "<div class=busy>" + dt1 + "--" + dt2 + " " + name + " " + subject + "</div>";
            }
            else
            {
                // A room with no matching row gets the free marker instead of a busy one.
                return "<div class=free>空闲</div>";
            }

        }
        public string GetNextStatus(object roomid)
        {
            dt = currMeeting.Tables[1];
            dv = new DataView(dt);
            // Because Tables[1] is ordered by begintime, dv[0] here is the earliest meeting still
            // to start today.
            dv.RowFilter = "roomid=" + roomid;
            if (dv.Count > 0)
            {
                DataRowView drv = dv[0];
                dt1 = DateTime.Parse(drv["begintime"].ToString()).ToString("HH:mm");
                dt2 = DateTime.Parse(drv["endtime"].ToString()).ToString("HH:mm");
                name = HttpUtility.HtmlEncode(drv["contactname"].ToString());
                subject = HttpUtility.HtmlEncode(drv["intro"].ToString());
                return "<div class=busy>" + dt1 + "--" + dt2 + " " + name + " " + subject + "</div>";
            }
            else
            {
                return "<div class=free>空闲</div>";
            }

        }
    }
}
