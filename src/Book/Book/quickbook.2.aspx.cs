/*
 * Handles a single quick room booking in a page that may be opened inside a layer dialog.
 * Page_Load fills the per-request fields (user, language, room id) that both button handlers rely
 * on. On first load it also shows the requested times and room, and disables booking for users
 * outside the room's allowed roles. ButtonOK_Click re-checks access, enforces the booking horizon
 * and checks the room's calendar for conflicts. It then inserts a book_booklist row with the
 * user's contact details. Both buttons end by closing the dialog, through parent-page script when
 * the t query value is "layer".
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
using Book;
using System.Data.SqlClient;

using Book.BLL;
using DayPilot.Web.Ui.Events;

namespace Book.Book
{
    public partial class quickbook : System.Web.UI.Page
    {
        /// <summary>
        /// Set on every Page_Load, before any click handler runs; 0 or less means no logged-in
        /// user.
        /// </summary>
        public int _uid;
        /// <summary>
        /// Convert.ToInt32 turns a missing roomid query value into 0, which ButtonOK_Click rejects.
        /// </summary>
        public int roomid;
        public string _username = "";
        /// <summary>
        /// Selects English rather than Chinese text for buttons and messages.
        /// </summary>
        public bool iseng = false; 
        protected void Page_Load(object sender, EventArgs e)
        {
            iseng = LngHelper.IsEn;

            _uid = UserHelper.GetUserId;
            _username = UserHelper.GetUserName;
            // Booking is disabled, but the rest of the load still runs, so the times and room name
            // are still shown.
            if (_uid <= 0)
            {
                ButtonOK.Enabled = false;
                if (iseng)
                {
                    Helper.Result(this, "Please login ");
                }
                else
                {
                    Helper.Result(this, "请登录后预定");
                }
               
            }

            roomid = System.Convert.ToInt32(Request.QueryString["roomid"]);

            if (!IsPostBack)
            {
                if (iseng)
                {
                    ButtonOK.Text = "OK";
                    ButtonCancel.Text = "Cancel";
                }
                // Normalises the start and end query values to a fixed format that ButtonOK_Click
                // parses back; a missing or unparseable value makes DateTime.Parse throw.
                TextBoxStart.Text = DateTime.Parse(Request.QueryString["start"]).ToString("yyyy-MM-dd HH:mm:ss");
                TextBoxEnd.Text = DateTime.Parse(Request.QueryString["end"]).ToString("yyyy-MM-dd HH:mm:ss");
               
                SqlDataReader dr = DBHelper.Instance.ExeDataReader(" select * from book_categories where id=" + roomid);
                dr.Read();
                // HasRows is checked after Read, so an unknown room id leaves the name empty and
                // skips the role check here.
                if (dr.HasRows)
                {
                    lbl_roomname.Text = dr["catname"].ToString();
                    string allowroles = dr["allowroles"].ToString();
                    // A room open to everyone lists "all roles" in allowroles, matched
                    // case-insensitively. Otherwise the user must be in one of the listed roles.
                    if (!allowroles.ToLower().Contains("all roles") && !UserHelper.IsInAnyRoles(allowroles))
                    {
                        ButtonOK.Enabled = false;
                        if (iseng)
                        {
                            Helper.Result(this, "No right");
                        }
                        else
                        {
                            Helper.Result(this, "无权预定");
                        }
                    }
                }
                dr.Close();
            }


 
        }
          
        protected void ButtonOK_Click(object sender, EventArgs e)
        {

            // Access is checked again on submit rather than relying on the button state set in
            // Page_Load. A missing room row gives an empty allowroles string.
            if (roomid <= 0 || _uid <= 0 || !RoomHelper.IsCatEnabled2(DBHelper.Instance.ExeScalar(" select allowroles from book_categories where id=" + roomid) ?? ""))
            {
                return;
            }
            DateTime Start = System.Convert.ToDateTime(TextBoxStart.Text);
            DateTime End = System.Convert.ToDateTime(TextBoxEnd.Text);

            int maxDay = BookHelper.GetMaxDay();

            // A maxDay of 0 or less means no limit. With maxDay 7, a start more than seven days
            // from now is refused.
            if (maxDay > 0)
            {
                if (DateTime.Now.AddDays(maxDay) < Start)
                {
                    BookHelper.Close(this,"您仅能预定未来" + maxDay + "天里的会议"); 

                    return;
                }
            }

            DataTable dt = new DataTable();

            // Fetches the room's calendar entries from two days before Start, and ValidDateIsOk
            // tests the new Start-to-End range against them.
            dt = global::Book.BLL.MOService.GetOutlookCalendarExt(roomid, Start.AddDays(-2), "room");

            if (MOService.ValidDateIsOk(Start, End, dt) == false)
            {
                if (iseng)
                {
                    Helper.Result(this, "Room conflict");
                    return;
                }
                Helper.Result(this, "会议室冲突");
                return;
            }
            string dept = ""; 
            string contactName = "";
            string email = "";
            string tel ="";
              
            string guid = System.Guid.NewGuid().ToString();
            // Contact fields stay empty when no user row is found.
            DataTable userdt = UsersHelper.GetUserInfoById(UserHelper.GetUserId);
            if (userdt.Rows.Count > 0)
            {
                dept = userdt.Rows[0]["department"].ToString();
                tel = userdt.Rows[0]["tel"].ToString();
                contactName = userdt.Rows[0]["displayname"].ToString();
                email = userdt.Rows[0]["email"].ToString();
                  
            }

            // The booking's area comes from the room's own row.
            int aid = int.Parse(DBHelper.Instance.ExeScalar(" select areaid from book_categories where id=" + roomid).ToString());

            string roomname = lbl_roomname.Text;

            // process is written as 1, the value of BookProcess.Normal, and rec as an empty
            // string; bookdate and begintime both take Start.
            string sql = " insert into book_booklist([createdate],[bookdate],[begintime],[endtime],[intro],[roomid],[roomname],[guid],[username],[userid],[process],[contactname],[contactdept],[contacttel],[contactemail],[aid],[rec]) values(getdate(),@bookdate,@begintime,@endtime,@intro,@roomid,@roomname,@guid,@username,@userid,1,@contactname,@contactdept,@contacttel,@contactemail,@aid,'') ";

            SqlParameter[] sp = new SqlParameter[] { 
                new SqlParameter("@bookdate",Start), 
                new SqlParameter("@begintime",Start), 
                new SqlParameter("@endtime",End), 
                new SqlParameter("@intro", TextBoxName.Text), 
                new SqlParameter("@guid", guid), 
                new SqlParameter("@roomid", roomid), 
                new SqlParameter("@roomname", roomname), 
                new SqlParameter("@username", _username), 
                new SqlParameter("@userid", _uid), 
                new SqlParameter("@contactname",contactName), 
                new SqlParameter("@contactdept", dept), 
                new SqlParameter("@contacttel", tel), 
                new SqlParameter("@contactemail", email), 
                new SqlParameter("@aid",aid), 
            };

            DBHelper.Instance.ExeNonquery(sql, sp); 

            // Clears the Day entry in the session after a successful insert.
            Session["Day"] = null;

            // In layer mode the parent page is given the room and times for the new cell, and the
            // dialog frame is closed. Otherwise BookHelper.Close ends the page with "OK".
            if (Request.QueryString["t"] == "layer")
            {
                string fun = "<script language=javascript>parent._setCell(" + roomid + ",'" + Start.ToString("HH:mm:ss") + "','" + End.ToString("HH:mm:ss") + "'); var index = parent.layer.getFrameIndex(window.name);parent.layer.close(index);</script>";
                this.Page.RegisterClientScriptBlock("close", fun);
            }
            else
            {
               
                BookHelper.Close(this,"OK"); 
            }

  
        }


        protected void ButtonCancel_Click(object sender, EventArgs e)
        {
            // Closes the dialog the same way as a successful booking, but without updating the
            // parent's cells.
            if (Request.QueryString["t"] == "layer")
            {
                string fun = "<script language=javascript> var index = parent.layer.getFrameIndex(window.name);parent.layer.close(index);</script>";
                this.Page.RegisterClientScriptBlock("close", fun);


            }
            else
            {
                BookHelper.Close(this, null); 
            }

       
        }
    }
}
