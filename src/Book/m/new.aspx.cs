/*
 * Mobile form that books the room given by the roomid request value. The first request fills in
 * today's date and both time lists through Helper.FillTimes, preselecting the current hour and the
 * next. Submitting parses the chosen times and rejects bad or reversed ranges, as well as clashes
 * with the room's calendar from MOService. It then loads the booker's and the room's details and
 * saves the booking through Booklisthelper.InsertBooklist.
 */
using System;
using System.Data;
using System.Linq;


using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Book.BLL;

namespace Book.m
{
    public class _newbook : System.Web.UI.Page
    {
        public int uid;

        protected global::Book.m.menu._menuascx _menuascx1;

        protected TextBox txt_title;

        protected TextBox txt_start;

        protected DropDownList ddl_start;

        protected DropDownList ddl_end;

        protected TextBox txt_sr;

        protected Button btnsubmit;

        protected void Page_Load(object sender, EventArgs e)
        {

            // uid is set on every request because the submit handler reads it for the user lookup.
            uid = UserHelper.GetUserId;
            if (!Page.IsPostBack)
            {
                txt_start.Text = DateTime.Now.ToString("yyyy-MM-dd");
                Helper.FillTimes(ddl_start);
                Helper.FillTimes(ddl_end);
                try
                {
                    ddl_start.SelectedIndex = -1;
                    ddl_end.SelectedIndex = -1;
                    // FindByText returns null when no item reads like 14:00, and the empty catch
                    // swallows the resulting exception; at 23 o'clock the end lookup asks for
                    // 00:00.
                    ddl_start.Items.FindByText(System.DateTime.Now.ToString("HH") + ":00").Selected = true;
                    ddl_end.Items.FindByText(System.DateTime.Now.AddHours(1).ToString("HH") + ":00").Selected = true;
                }
                catch (Exception ex) { }
            }
        }

        protected void btnsubmit_Click(object sender, EventArgs e)
        {
            DateTime begintime = DateTime.Now;
            DateTime endtime = DateTime.Now;
            string roomid = Request["roomid"];

            try
            {
                // The date text and a selected time join as the date, a space and a value such as
                // 09:00; any parse failure shows the date error and stops.
                begintime = Convert.ToDateTime(txt_start.Text + " " + ddl_start.SelectedValue);
                endtime = Convert.ToDateTime(txt_start.Text + " " + ddl_end.SelectedValue);
            }
            catch (Exception es)
            {
                Helper.Result(this, "日期错误");
                return;
            }

            if (begintime >= endtime)
            {
                Helper.Result(this, "开始时间必须小于结束时间");
                return;
            }
            DataTable ds = new DataTable();

            // The calendar is read from a day before the start, and ValidDateIsOk decides whether
            // the new range clashes with it.
            ds = MOService.GetOutlookCalendar(int.Parse(roomid), begintime.AddDays(-1), "room");
            if(!MOService.ValidDateIsOk(begintime, endtime, ds))
            {
                Helper.Result(this, "会议室冲突");
                return;
            }

            string sql = " select displayname, Tel, Department, email from users_users where uid=" + uid + " ; ";
            sql += " select catname,id, areaid from book_categories where id=" + int.Parse(roomid);
            DataSet ds_user = DBHelper.Instance.ExeDataSet(sql);

            // Rows[0] assumes both the user and the room exist; a missing one throws here.
            DataRow dr = ds_user.Tables[0].Rows[0];
            DataRow dr2 = ds_user.Tables[1].Rows[0];

            Booklisthelper.InsertBooklist
           (
           UserHelper.GetUserName
           , UserHelper.GetUserId
           , DateTime.Now
           , DateTime.Parse(txt_start.Text)
           , begintime
           , endtime
           , dr["displayname"].ToString()
           , dr["Department"].ToString()
           , dr["tel"].ToString()
           , dr["email"].ToString()
           , Request["txt_num"]
           , txt_title.Text
           , dr2["catname"].ToString()
           , dr2["id"].ToString()
           , ""
           , "0"
           , ""
           , "0"
           , ""
           , ""
           , ""
           , ""
           , ""
           , txt_sr.Text
           , ""
           , (int)BookProcess.Normal
           , Guid.NewGuid().ToString()
           , dr2["areaid"].ToString()
           );

            Session["c"] = null;
            Helper.Result(this, "预定成功", "my.aspx");

        }
    }
}
