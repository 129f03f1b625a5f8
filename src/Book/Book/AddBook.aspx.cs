/*
 * Lets a signed-in user book a meeting room, optionally with a laptop and a projector, and then
 * notifies the people involved. On first load Page_Load fills the form with equipment totals, the
 * option lists (InitOther), the user's contact details (InitUser) and a default date and time
 * slot. That slot comes from the current hour, or from the from, to and roomid query values when
 * they are present. btn_add_Click reads the form and the hidden fields posted by client script,
 * and checks the slot and each chosen resource through MOService.isFree. It then inserts the
 * booking and sends mail or meeting requests as the web.config switches allow. Any failed check
 * shows a message through Helper.Result and returns before anything is written.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Book;
using Microsoft.Win32;
using System.Web.Management;
using System.Net.Mail;
using System.Data.SqlClient;
using System.Security.Principal;

namespace Book.Book
{
    public partial class AddBook : System.Web.UI.Page
    {
        /// <summary>
        /// Current user's id, 0 until Page_Load sets it; any value of 0 or less sends the request
        /// to the login page.
        /// </summary>
        public int uid = 0;
        public string displayName = "";
        /// <summary>
        /// Holds the raw roomid query value as text and stays "0" when none is passed.
        /// </summary>
        public string _quickroomid = "0";
        public string _quickroomname = "";
        /// <summary>
        /// Filled only on the first load; fields are rebuilt on each request, so on postbacks these
        /// are back to "0".
        /// </summary>
        public string pc_count = "0";
        public string projector_count = "0";
        protected void Page_Load(object sender, EventArgs e)
        {
            uid = UserHelper.GetUserId;
            displayName = UserHelper.GetUserName;

            // Response.Redirect(string) ends the response, so nothing below runs for a user who
            // isn't signed in.
            if (uid <= 0)
            {
                Response.Redirect("../login.aspx");
            }
            // Defaults are set only on the first request so that a postback keeps what the user
            // chose.
            if (!Page.IsPostBack)
            {
                pc_count = BLL.CategoryHelper.GetTotalPc();
                projector_count = BLL.CategoryHelper.GetTotalProjector();
                InitOther();
                InitUser();

                cb_other2.SelectedIndex = 0;

                txt_startdate.Text = DateTime.Now.ToString("yyyy-MM-dd");

                // Both time lists must be filled before any item in them can be selected below.
                Helper.FillTimes(ddl_starttime);
                Helper.FillTimes(ddl_endtime);




                if (Request.QueryString["from"] == null)
                {
                    try
                    {
                        // A DropDownList throws on render if two items are selected, so the
                        // current selection is cleared before a new one is marked.
                        ddl_starttime.SelectedIndex = -1;
                        ddl_endtime.SelectedIndex = -1;
                        // At 14:37 this picks "14:00" as the start and "15:00" as the end; at
                        // 23:xx the end becomes "00:00". If no item has that text, FindByText
                        // returns null, the exception is swallowed and no item is marked.
                        ddl_starttime.Items.FindByText(DateTime.Now.ToString("HH") + ":00").Selected = true;
                        ddl_endtime.Items.FindByText(DateTime.Now.AddHours(1).ToString("HH") + ":00").Selected = true;


                    }
                    catch { };

                }
                else
                {
                    try
                    {
                        ddl_starttime.SelectedIndex = -1;
                        ddl_endtime.SelectedIndex = -1;
                        // If from or to is missing or can't be parsed, the catch leaves the
                        // earlier defaults. Only the start's date is copied into txt_startdate, so
                        // the end time is later combined with that same day.
                        DateTime tmpstart = Convert.ToDateTime(Request.QueryString["from"]);
                        DateTime tmpend = Convert.ToDateTime(Request.QueryString["to"]);
                        txt_startdate.Text = tmpstart.ToString("yyyy-MM-dd");

                        ddl_starttime.Items.FindByText(Server.UrlDecode(tmpstart.ToString("HH:mm"))).Selected = true;

                        ddl_endtime.Items.FindByText(Server.UrlDecode(tmpend.ToString("HH:mm"))).Selected = true;

                    }
                    catch { };
                }



                if (Request.QueryString["roomid"] != null)
                {
                    try
                    {
                        _quickroomid = Request.QueryString["roomid"];
                        // int.Parse throws on a non-numeric roomid before the query runs. The
                        // catch then leaves txt_room empty, while _quickroomid keeps the raw
                        // value.
                        _quickroomname = DBHelper.Instance.ExeScalar(" select catname from book_categories where id=" + int.Parse(_quickroomid)).ToString();
                        txt_room.Text = _quickroomname;
                    }
                    catch { };

                }
            }
        }
        //提交申请
        protected void btn_add_Click(object sender, EventArgs e)
        {
            // One id for the booking, stored with it and passed to both meeting requests so they
            // refer to the same meeting.
            string guid = System.Guid.NewGuid().ToString();
            string nowtime = DateTime.Now.ToString();


            string aidstrlist = "";
            string roomname = "";
            string roomid = "0";//会议室ID

            string pcname = "";
            string pcid = "0";


            string projectorname = "";
            string projectorid = "0";

            string attendlistvalue = "";
            string attendlisttext = "";
            string numbers = "1";



            DateTime dtstart;
            try
            {
                // The date text and the chosen time, such as "yyyy-MM-dd" plus "09:00", are parsed
                // as one DateTime; unparseable input stops with a date error.
                dtstart = Convert.ToDateTime(this.txt_startdate.Text + " " + this.ddl_starttime.SelectedValue);
            }
            catch (Exception ex)
            {
                Helper.Result(this, "日期错误");
                return;
            }
            DateTime dtend;
            try
            {
                // The end uses the same date as the start, so a booking can't cross midnight.
                dtend = Convert.ToDateTime(this.txt_startdate.Text + " " + this.ddl_endtime.SelectedValue);
            }
            catch (Exception ex)
            {
                Helper.Result(this, "日期错误");
                return;
            }

            // Equal or reversed times are rejected; for example, 23:00 to 00:00 on the same day
            // fails here.
            if (dtstart >= dtend)
            {
                Helper.Result(this, "开始时间必须小于结束时间,请重新选择时间");
                return;
            }





            // Request[] looks in the query string, form, cookies and server variables, and returns
            // null when a field isn't posted.
            aidstrlist = Request["hf_aid"];
            attendlistvalue = Request["hf_attend"];
            attendlisttext = Request["hf_attend_text"];
            numbers = Request["hf_numbers"];

            #region 如果会议室为空则返回提示
            // The room id and name come from hidden fields, not from txt_room; an empty id stops
            // the booking.
            if (!string.IsNullOrEmpty(Request["hf_roomid"]))
            {
                roomid = Request["hf_roomid"];
                roomname = Request["hf_roomname"];

            }
            else
            {
                Helper.Result(this, "请选择会议室");
                return;
            }
            #endregion

            #region 获取笔记本ID
            // The laptop id is read only when its text box has text. Otherwise the id becomes "",
            // which makes the conflict check below skip it.
            if (txt_pc.Text != "")
            {
                pcid = Request["hf_pcid"];
                pcname = txt_pc.Text;
            }
            else
            {
                pcid = "";
            }
            #endregion
            #region 获取投影仪ID
            if (txt_projector.Text != "")
            {
                projectorid = Request["hf_projectorid"];
                projectorname = txt_projector.Text;
            }
            else
            {
                projectorid = "";
            }
            #endregion

            //判断会议室是否空闲
            if (!MOService.isFree(dtstart, dtend, "room", roomid))
            {
                Helper.Result(this, "会议室冲突");
                return;
            }

            //判断笔记本是否空闲
            if (!string.IsNullOrEmpty(pcid) && pcid != "0")
            {
                if (!MOService.isFree(dtstart, dtend, "pc", pcid))
                {
                    Helper.Result(this, "笔记本冲突");
                    return;
                }
            }


            //判断投影仪是否空闲
            if (!string.IsNullOrEmpty(projectorid) && projectorid != "0")
            {
                if (!MOService.isFree(dtstart, dtend, "projector", projectorid))
                {
                    Helper.Result(this, "投影仪冲突");
                    return;
                }
            }

            string otherocr = "";
            string other2ocr = "";





            // The display text of each option list is stored with the booking.
            otherocr = Helper.GetCheckBoxListText(this.cb_other1);
            other2ocr = Helper.GetCheckBoxListText(this.cb_other2);



            int process = (int)BookProcess.Normal;


            string notice = txt_notice.Text;
            string specialrequire = txt_specialrequire.Text;


            string alwaysentto = Helper.GetWebconfig("alwaysentto");



            string otherid = "";

            string attendmailto4mail = "";
            string attendmailto4ics = "";
            string mailto = "";



            // The checked values of cb_other1 are later appended to mail recipient lists.
            otherid = Helper.GetCheckBoxListValue(this.cb_other1);



            #region 获得与会人email
            // Attendee addresses are looked up only when one of the two mail switches is "1". They
            // are looked up only when the list contains ';'.
            if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                if (attendlistvalue.Contains(";"))
                {
                    string[] u = attendlistvalue.Split(';');


                    string sql = " select  email from users_users where   username in (";
                    foreach (string ss in u)
                    {
                        if (ss != "")
                        {
                            // For "u1;u2;" this builds IN ( 'u1', 'u2', '-1' ). Single quotes are
                            // doubled, and the closing '-1' follows the last comma so the list
                            // stays valid even when no names remain.
                            sql = sql + " '" + ss.Replace("'", "''") + "', ";
                        }
                    }
                    sql = sql + " '-1' ) ";
                    DataTable dt = DBHelper.Instance.ExeDataSet(sql).Tables[0];
                    foreach (DataRow dr in dt.Rows)
                    {
                        attendmailto4ics = attendmailto4ics + dr["email"].ToString() + ";";
                    }
                }
            }
            #endregion



            //申请人邮箱
            attendmailto4mail = Helper.FormatEmail(txt_contactemail.Text + ";" + hf_myemail.Value + ";" + attendmailto4ics + ";" + notice);


            // When both switches are "1", the meeting-request branch below overwrites this list.
            // alwaysentto and the cb_other1 values are then mailed separately at the end.
            if (Helper.GetWebconfig("issendmail") == "1")
            {
                mailto = attendmailto4mail + ";" + alwaysentto + ";" + otherid;
            }
            if (Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                mailto = attendmailto4mail;
            }

            #region 添加会议室，将返回最新的ID
            // Returns the new booking's id, which the recurrence update, the mail body and the
            // mail subjects all depend on.
            object returnid = BLL.Booklisthelper.InsertBooklist(displayName, uid, DateTime.Now, DateTime.Parse(txt_startdate.Text), dtstart, dtend, txt_contactname.Text, txt_contactdept.Text, txt_contacttel.Text, txt_contactemail.Text, numbers, txt_intro.Text, roomname, roomid, pcname, pcid, projectorname, projectorid, otherocr, other2ocr, attendlistvalue, attendlisttext, notice, specialrequire, attendmailto4mail, process, guid, aidstrlist);
            // The recurrence rule is stored only when the form posts rec. It must come after the
            // insert because it needs the new id, and the tip text defaults to empty.
            if (!string.IsNullOrEmpty(Request["rec"]))
            {
                //重复规则（AddBookOccur）里的$$是新预定的ID
                DBHelper.Instance.ExeNonquery(" update book_booklist set rec=@rec, txt=@txt where id=@id", new SqlParameter[] { new SqlParameter("@id", Convert.ToInt32(returnid)), new SqlParameter("@rec", Request["rec"].Replace("$$", returnid.ToString())), new SqlParameter("@txt", Request["tip"] ?? "") });
            }
            #endregion

            #region 生成邮件内容
            string mailcontent = "";
            if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                // The mail body is built from the stored booking, so it can only be made after the
                // insert.
                mailcontent = MailHelper.GetMailContent(int.Parse(returnid.ToString()));
            }

            #endregion

            #region 发送邮件提醒

            // mailto stays empty when neither switch is on, so no mail is sent then.
            if (Helper.IsSendmail && mailto != "")
            {
                string newsubject = "[New BookID:" + returnid + "]" + displayName + "添加了会议室 " + roomname;
                Helper.Sendmail(mailto, newsubject, mailcontent);
            }
            #endregion
            //发送会议请求
            #region 发送会议请求
            string result = "申请成功";
            if (Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                string admin = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();
                try
                {
                    // The requester's own address is removed from the attendee list because they
                    // get the organizer's copy below.
                    string attendtos = hf_myemail.Value == "" ? attendmailto4ics : attendmailto4ics.Replace(hf_myemail.Value, "");
                    if (attendtos.Contains("@"))
                    {
                        MailHelper.SendMeetingRequest(dtstart, dtend, roomname, txt_intro.Text, txt_specialrequire.Text.Replace("\r\n", " "), attendtos.Replace(";", ",").Split(','), guid, false, displayName, hf_myemail.Value, false, 0);
                    }

                    if (hf_myemail.Value.Contains("@"))
                    {
                        // The organizer copy goes only to the account address and carries the
                        // admin address from email.xml.
                        MailHelper.SendMeetingRequest(dtstart, dtend, roomname, txt_intro.Text, txt_specialrequire.Text.Replace("\r\n", " "), hf_myemail.Value.Split(','), guid, false, displayName, admin, true, 0);//组织者
                    }
                }
                catch (Exception)
                {
                    // A failure here doesn't undo the booking; it only changes the message shown.
                    result = "申请成功，会议请求发送失败";
                }

                string newsubject = "[New BookID:" + returnid + "]" + displayName + "添加了会议室 " + roomname;
                // Sent even if the meeting requests failed, since it is outside the try.
                Helper.Sendmail(otherid + ";" + alwaysentto, newsubject, mailcontent);
            }
            #endregion

            // Shows the result and moves the browser to mybook.aspx.
            Page.RegisterClientScriptBlock("news", "<script>alert('" + result + "');window.location='mybook.aspx';</script>");



        }


        /// <summary>
        /// Fills the contact fields from the user's record; if no row is found they stay blank.
        /// hf_myemail keeps the account address apart from the editable contact email.
        /// </summary>
        public void InitUser()
        {
            DataTable dtmainusers = UsersHelper.GetUserInfoById(uid);
            if (dtmainusers.Rows.Count > 0)
            {
                DataRow dr = dtmainusers.Rows[0];
                txt_contactdept.Text = dr["department"].ToString();
                txt_contacttel.Text = dr["tel"].ToString();
                txt_contactname.Text = dr["displayname"].ToString();
                txt_contactemail.Text = dr["email"].ToString();
                hf_myemail.Value = dr["email"].ToString();
            }

        }
        /// <summary>
        /// Binds both option lists from their XML files, using the name column as the text and the
        /// value column as the value.
        /// </summary>
        public void InitOther()
        {
            DataSet ds = Helper.Readxml(VarHelper.Other1Xmlpath);

            cb_other1.DataSource = ds;
            cb_other1.DataTextField = "name";
            cb_other1.DataValueField = "value";
            cb_other1.DataBind();


            DataSet ds2 = Helper.Readxml(VarHelper.Other2Xmlpath);

            cb_other2.DataSource = ds2;
            cb_other2.DataTextField = "name";
            cb_other2.DataValueField = "value";
            cb_other2.DataBind();

        }


    }
}
