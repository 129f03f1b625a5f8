/*
 * Quick-booking form for one room, given by roomid in the query string. Page_Load reads the
 * current user on each request and disables booking when nobody is logged in. On the first load it
 * prefills the start and end from the query, shows the room name and checks the room's allowed
 * roles. ButtonOK_Click repeats the login and role checks, rejects times that clash with the
 * room's occupancy, gathers the user's contact details and the room's area, and inserts a booking
 * with process 1. It then closes either the parent layer, calling its _setCell script, or the
 * window through BookHelper.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Linq;
using Book.BLL;

namespace Book.Book
{
    public partial class QuickBook : System.Web.UI.Page
    {
        public int _uid = 0;
        public string _username = "";
        public int roomid = 0;

        protected void Page_Load(object sender, EventArgs e)
        {
            _uid = UserHelper.GetUserId;
            _username = UserHelper.GetUserName;
            if (_uid <= 0)
            {
                ButtonOK.Enabled = false;
                Helper.Result(this, "请登录后预定");
            }


            // Convert.ToInt32 of a missing roomid gives 0, and ButtonOK_Click then returns without
            // doing anything.
            roomid = Convert.ToInt32(Request.QueryString["roomid"]);
            if (!IsPostBack)
            {

                TextBoxStart.Text = DtHelper.GetDayTime(Request.QueryString["start"]);
                TextBoxEnd.Text = DtHelper.GetDayTime(Request.QueryString["end"]);

                //判断当前用户是否有权限
                SqlDataReader sdr = DBHelper.Instance.ExeDataReader(" select * from book_categories where id=" + roomid.ToString());
                sdr.Read();
                // When no room row exists, the name label stays empty and no role check is made.
                if (sdr.HasRows)
                {
                    lbl_roomname.Text = sdr["catname"].ToString();
                    string _allowroles = sdr["allowroles"].ToString();
                    // A room whose allowroles text contains "all roles", compared in lower case,
                    // is open to everyone. Otherwise the raw allowroles string is passed to
                    // IsInAnyRoles.
                    if (!_allowroles.ToLower().Contains("all roles"))
                    {
                        if (!UserHelper.IsInAnyRoles(_allowroles))
                        {
                            ButtonOK.Enabled = false;
                            Helper.Result(this, "无权预定");
                        }
                    }
                }
                sdr.Close();
            }
        }

        protected void ButtonOK_Click(object sender, EventArgs e)
        {

            //参数
            if (roomid <= 0)
            {
                return;
            }
            if (_uid <= 0)
            {
                Helper.Result(this, "请登录后预定");
                return;
            }
            //判断当前用户是否有权限
            if (!CanBookRoom(roomid))
            {
                Helper.Result(this, "无权预定");
                return;
            }
            // Convert.ToDateTime throws when the text boxes hold unparsable dates.
            DateTime _start = Convert.ToDateTime(this.TextBoxStart.Text);
            DateTime _end = Convert.ToDateTime(this.TextBoxEnd.Text);
            //输出会议室占用情况的表
            DataTable _occupytable = new DataTable();
            // The room's occupancy table is fetched starting two days before _start, and
            // ValidDateIsOk then tests the new window against it.
            _occupytable = MOService.GetOutlookCalendar(roomid, _start.AddDays(-2), "room");
            if (!MOService.ValidDateIsOk(_start,_end,_occupytable ))
            {
                Helper.Result(this, "会议室冲突");
                return;
            }
            //检查参数
            string _dept="";
            string _tel="";
            string _contactname = "";
            string _contactemail = "";

            string _guid = Guid.NewGuid().ToString();
            //取个人信息
            DataTable dtOne = new DataTable();
            dtOne = UsersHelper.GetUserInfoById(_uid);
            // If the user has no info row, the department, phone, name and email stay as empty
            // strings.
            if (dtOne.Rows.Count > 0)
            {
                DataRow dr = dtOne.Rows[0];

                _dept = dr["department"].ToString();
               _tel= dr["tel"].ToString();
                _contactname = dr["displayname"].ToString();
                _contactemail = dr["email"].ToString();
            }
            int _aid = int.Parse(DBHelper.Instance.ExeScalar(" select areaid from book_categories where id=" + roomid.ToString()).ToString());
            string _roomname = lbl_roomname.Text;
            // createdate comes from the database clock, bookdate repeats begintime, and process is
            // always inserted as 1.
            string _sql = @" insert into book_booklist( 
             createdate,bookdate,begintime,endtime,intro,roomid,roomname,guid,username,userid,process,contactname,contactdept,contacttel,contactemail,aid) 
            values(getdate(),@bookdate,@begintime,@endtime,@intro,@roomid,@roomname,@guid,@username,@userid,1,@contactname,@contactdept,@contacttel,@contactemail,@aid) 
";

            SqlParameter[] param ={new SqlParameter("@bookdate", _start), new SqlParameter("@begintime", _start),
                                      new SqlParameter("@endtime", _end),
                                      new SqlParameter("@intro", this.TextBoxName.Text),
                                      new SqlParameter("@guid", _guid),
                                      new SqlParameter("@roomid", roomid),
                                      new SqlParameter("@roomname", _roomname),
                                      new SqlParameter("@username", _username),
                                      new SqlParameter("@userid", _uid),
                                      new SqlParameter("@contactname", _contactname),
                                      new SqlParameter("@contactdept", _dept),
                                      new SqlParameter("@contacttel", _tel),
                                      new SqlParameter("@contactemail", _contactemail),
                                      new SqlParameter("@aid", _aid),


           };
            DBHelper.Instance.ExeNonquery(_sql, param);
            //注销SESSION
            Session["Day"] = null;
            //关闭窗口
            if (Request.QueryString["t"] == "layer")
            {
                // The times are sent in H:mm:ss form, for example 9:30:00, so the parent page can
                // mark the booked cell before all layers close.
                string _js = "<script language=javascript>parent._setCell(" + roomid.ToString() + ",'" + _start.ToString("H:mm:ss") + "','" + _end.ToString("H:mm:ss") + "');  parent.layer.closeAll();</script>";
                this.Page.RegisterClientScriptBlock("close", _js);
            }
            else
            {
                BookHelper.Close(this, "OK");
            }

        }
        /// <summary>
        /// Returns true when the room row is missing or allowroles contains "all roles". The
        /// finally block closes the reader on every path, including the early role return.
        /// </summary>
        private bool CanBookRoom(int id)
        {
            SqlDataReader sdr = DBHelper.Instance.ExeDataReader(" select * from book_categories where id=" + id.ToString());
            try
            {
                sdr.Read();
                if (sdr.HasRows)
                {
                    string _allowroles = sdr["allowroles"].ToString();
                    if (!_allowroles.ToLower().Contains("all roles"))
                    {
                        return UserHelper.IsInAnyRoles(_allowroles);
                    }
                }
                return true;
            }
            finally
            {
                sdr.Close();
            }
        }
        protected void ButtonCancel_Click(object sender, EventArgs e)
        {
            // When opened as a layer (t=layer), only the parent layers are closed. Otherwise
            // BookHelper.Close gets null, where a successful save passes "OK".
            if (Request.QueryString["t"] == "layer")
            {
                string _js = "<script language=javascript> parent.layer.closeAll();</script>";
                this.Page.RegisterClientScriptBlock("close", _js);
            }
            else
            {
                BookHelper.Close(this, null);
            }
        }
    }
}
