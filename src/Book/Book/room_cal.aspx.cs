/*
 * Shows one room's bookings for a month as a JavaScript records array, and redirects to
 * room_cal.aspx for every change. The first request of each URL fills the room list from rooms
 * that have an area and restores the room saved in Session["vroomid"]. It then picks the month
 * from the dt query value or the current month and keeps the previous and next month dates on the
 * buttons. Finally it loads 31 days of the room's calendar, sorted by begintime.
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

using System.Web.Services;
using System.Web.Script.Services;
using System.Security.Cryptography;
using System.Net.Mail;
using Book.BLL;
namespace Book.Book
{
    public partial class room_cal : System.Web.UI.Page
    {
        /// <summary>
        /// Starting values only; a first request overwrites them with the shown year and month,
        /// with day 1.
        /// </summary>
        public int year = 2022;
        public int month = 3;
        public int day = 30;
      

        protected void Page_Load(object sender, EventArgs e)
        {

            // Applied on every request, so DateTime.Parse of dt and other culture-sensitive calls
            // follow zh-cn.
            Culture = "zh-cn";
            if (!IsPostBack)
            {
              
               
                string sql = @" select book_categories.id, book_categories.catname from book_categories inner join book_category_area
on book_categories.areaid=book_category_area.id where cattype='room'
order by book_categories.catname asc ";
                ddl_room.DataSource = DBHelper.Instance.ExeDataSet(sql);
                ddl_room.DataTextField = "catname";
                ddl_room.DataValueField = "id";
                ddl_room.DataBind();
                if (Session["vroomid"] != null)
                {
                    try
                    {
                        // If the saved room is gone, FindByValue returns null, Selected throws,
                        // and the first room is chosen.
                        ddl_room.Items.FindByValue(Session["vroomid"].ToString()).Selected = true;
                    }
                    catch
                    {
                        ddl_room.SelectedIndex = 0;
                    }

                }
                else
                {
                    ddl_room.SelectedIndex = 0;
                }
            }
            if (!IsPostBack)
            {
 
               

               DateTime d= DateTime.Parse( DateTime.Now.ToString("yyyy-MM-01"));
               string d1="";
               string d2="";
               
               if (Request.QueryString["dt"] != null)
               {
                   // A dt that is not the first of a month keeps its day in d, d1 and d2, and the
                   // 31-day load starts from that day.
                   d= DateTime.Parse(Server.UrlDecode(Request.QueryString["dt"]));
                        
                       string dt = d.ToString("yyyy-MM-dd");

                       // AddMonths moves to the last valid day when needed; for example, day 31
                       // moved one month back into a 30-day month gives day 30.
                       d1 = d.AddMonths(-1).ToString("yyyy-MM-dd");

                       d2 = d.AddMonths(1).ToString("yyyy-MM-dd");
               }
               else
               {
                    
                        string dt = d.ToString("yyyy-MM-dd");

                        d1 = d.AddMonths(-1).ToString("yyyy-MM-dd");

                        d2 = d.AddMonths(1).ToString("yyyy-MM-dd");
               }
                

                year = d.Year;
                month =d.Month;
                day = 1;

                
                btn_prev.CommandArgument = d1;
                btn_next.CommandArgument = d2;

                DataTable table = global::Book.BLL.MOService.GetOutlookCalendarExt(int.Parse(ddl_room.SelectedItem.Value), d, 31, "room");

                

                // Sorting happens in memory through a DataView copy, so records come out ordered
                // by begintime.
                DataView dv = new DataView(table);
                dv.Sort = "begintime asc";
                DataTable temp = dv.ToTable();

                string strjson = JsonHelper.DataTableToJson(temp);
                // records is always declared, as an empty array when the JSON text is empty.
                if (strjson == "")
                {
                    this.Page.RegisterClientScriptBlock("json", "<script>var records=[];</script>");
                }
                else
                {
                    this.Page.RegisterClientScriptBlock("json", "<script>var records=" + strjson + "</script>");
                }
              
            }
           




        }


        protected void btn_prev_Click(object sender, EventArgs e)
        {

            string wd = ((Button)sender).CommandArgument;

            string year=wd.Substring(0,4);
            string month=wd.Substring(5,2);
            string day=wd.Substring(8,2);

            // Redirecting turns the postback into a fresh request, so the first-request branch
            // runs for the new month.
            Response.Redirect("room_cal.aspx?dt=" + Server.UrlEncode( year+"-"+month+"-"+day));
        }

        protected void btn_next_Click(object sender, EventArgs e)
        {

            string wd = ((Button)sender).CommandArgument;

            string year = wd.Substring(0, 4);
            string month = wd.Substring(5, 2);
            string day = wd.Substring(8, 2);

            Response.Redirect("room_cal.aspx?dt=" + Server.UrlEncode(year + "-" + month + "-" + day));
        }

        protected void ddl_room_SelectedIndexChanged(object sender, EventArgs e)
        {
            Session["vroomid"] = ddl_room.SelectedValue;
            string dt = Request.QueryString["dt"];

            if (string.IsNullOrEmpty(dt))
            {
                dt = DateTime.Now.ToString("yyyy-MM-01");

            }



            // The roomid added here is not read on load; the room comes back from the session.
            Response.Redirect("room_cal.aspx?roomid=" + ddl_room.SelectedValue + "&dt=" + dt);
        }

    }
}
