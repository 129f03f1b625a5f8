/*
 * Lets the booking's owner or an audit user change a booking. The first load reads the booking
 * into the form controls, into the public _hf_* fields and into ViewState. btn_add_Click reads the
 * edited values, partly from posted form fields named hf_*, and rejects bad times and conflicts.
 * It then saves through UpdateBooklist and sends update mail and meeting requests according to the
 * web config flags. The booking id and the original owner travel between requests in ViewState.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using DayPilot.Utils;
using Book.BLL;

namespace Book.Book
{
    /// <summary>
    /// 重新预定
    /// </summary>
    public partial class Editbook : System.Web.UI.Page
    {
        /// <summary>
        /// These public fields are filled only on the first load. On postback the click handler
        /// reads the posted hf_* values from Request instead of these fields.
        /// </summary>
        public string displayname = "";
        public string _hf_attend_text = "";
        public string _hf_attend = "";
        public string _hf_roomid = "0";
        public string _hf_roomname = "";
        public string _hf_numbers = "1";
        public string _hf_aid = "1";
        public string _hf_pcid = "0";
        public string _hf_pcname = "";
        public string _hf_projectorid = "0";
        public string _hf_projectorname = "";
        public string pc_count = "0";
        public string projector_count = "0";

        public int userid = 0;
        public int id = 0;

        protected void Page_Load(object sender, EventArgs e)
        {
            // On the first request the id comes from the query string and is then kept in
            // ViewState for postbacks.
            id = IsPostBack ? (int)ViewState["id"] : int.Parse(Request.QueryString["id"]);
            userid = UserHelper.GetUserId;
            displayname = UserHelper.GetUserName;

            if (userid <= 0){
                // Response.Redirect ends the response here, so no booking data is loaded for a
                // logged-out user.
                Response.Redirect("../login.aspx");
            }

            if (!IsPostBack)
            {
                ViewState["id"] = id;
                //部门用会议电脑、投影数量
                pc_count = CategoryHelper.GetTotalPc();
                // Both totals come back as strings from CategoryHelper and replace the "0"
                // defaults.
                projector_count = CategoryHelper.GetTotalProjector();

                DataSet ds = Booklisthelper.GetBooklistById(id);
                if (ds.Tables[0].Rows.Count == 0)
                {
                    //没有数据预定可能已经被编辑或者删除则不允许编辑
                    btn_add.Visible = false;
                    // Returning here also skips InitUser, InitOther and FillTimes, so the form
                    // stays empty and the save button is hidden.
                    return;
                }
                InitUser();
                // The checkbox lists must be bound before SetCheckBoxListText below can select
                // their items.
                InitOther();
                // Both time lists are filled before the stored times are selected in them.
                Helper.FillTimes(ddl_starttime);
                Helper.FillTimes(ddl_endtime);
                DataRow drv = ds.Tables[0].Rows[0];
                ViewState["oStart"] = drv["begintime"].ToString();
                ViewState["oEnd"] = drv["endtime"].ToString();
                ViewState["userid"] = drv["userid"].ToString();
                ViewState["username"] = drv["username"].ToString();
                ViewState["cc"] = drv["cc"].ToString();
                // A user who is neither the owner nor an audit user is redirected to deny.aspx,
                // and the response ends.
                if (int.Parse(drv["userid"].ToString()) != userid && !RoleHelper.IsAudit)
                {
                    Response.Redirect("../deny.aspx", true);
                }
                txt_startdate.Text = DateTime.Parse(drv["bookdate"].ToString()).ToString("yyyy-MM-dd");
                DateTime dtstart = DateTime.Parse(drv["begintime"].ToString());
                DateTime dtend = DateTime.Parse(drv["endtime"].ToString());

                // Clearing the selection first matters because a DropDownList refuses to render
                // with two selected items. FindByText returns null when the HH:mm text is not one
                // of the filled times, and the next line then throws.
                ddl_starttime.SelectedIndex = -1;
                ddl_starttime.Items.FindByText(dtstart.ToString("HH:mm")).Selected = true;
                ddl_endtime.SelectedIndex = -1;
                ddl_endtime.Items.FindByText(dtend.ToString("HH:mm")).Selected = true;
                txt_contactname.Text = drv["ContactName"].ToString();
                txt_contactdept.Text = drv["ContactDept"].ToString();
                txt_contactemail.Text = drv["ContactEmail"].ToString();
                txt_contacttel.Text = drv["ContactTel"].ToString();
                txt_intro.Text = drv["Intro"].ToString();

                //多选按钮的值填充，根据值来选择
                Helper.SetCheckBoxListText(drv["others1"].ToString(), cb_other1);
                Helper.SetCheckBoxListText(drv["others2"].ToString(), cb_other2);
                // Line breaks are stored as "<br>", so they are turned back into CRLF for the text
                // box; the click handler saves the text box as it stands.
                txt_specialrequire.Text = drv["Specialrequire"].ToString().Replace("<br>", "\r\n");
                txt_notice.Text = drv["notice"].ToString();
                _hf_attend = drv["attend"].ToString();
                _hf_attend_text = drv["attendtext"].ToString();
                _hf_roomid = drv["roomid"].ToString();
                _hf_roomname = drv["roomname"].ToString();
                _hf_pcid = drv["pcid"].ToString();
                _hf_pcname = drv["pcname"].ToString();
                // A stored "--" means no PC and is shown as empty; the projector name below is
                // treated the same way.
                if (_hf_pcname == "--")
                {
                    _hf_pcname = "";
                }
                _hf_projectorid = drv["projectorid"].ToString();
                _hf_projectorname = drv["projectorname"].ToString();
                if (_hf_projectorname == "--")
                {
                    _hf_projectorname = "";
                }

                _hf_aid = drv["aid"].ToString();
                _hf_numbers = drv["numbers"].ToString();
                // The booking's guid is carried in hf_guid and passed to both SendMeetingRequest
                // calls, so the edited booking keeps the same guid.
                hf_guid.Value = drv["guid"].ToString();//编辑的预定ID一致
                ViewState["userid"] = drv["userid"].ToString();

            }
        }
        //确认修改预定
        protected void btn_add_Click(object sender, EventArgs ee)
        {
            // Runs on the save button: it validates the input, checks for conflicts, saves, then
            // notifies.
            DateTime datetimestart;
            DateTime datetimeend;
            string guid = hf_guid.Value;
            DateTime cretime = DateTime.Now;
            string aid = "";
            string roomname = "";
            string roomid = "0";
            string pcname = "";
            string pcid = "0";
            string projectorname = "";
            string projectorid = "0";
            string others1 = "";
            string others2 = "";
            string attend = "";
            string attend_text = "";
            string notice = "";
            string specialrequire = "";
            // seq is the stored sequence plus 5, so 2 becomes 7; it is saved with the booking and
            // passed to the meeting requests.
            int seq = int.Parse(DBHelper.Instance.ExeScalar(" select seq from book_booklist where id=" + id.ToString()).ToString()) + 5;
            string numbers = "1";
            //编辑预定后需要重新审批
            int process = (int)BookProcess.Normal;
            // An edit by the owner is recorded as UserUpdate and an edit by anyone else as
            // AdminUpdate, replacing the Normal default.
            if (userid == int.Parse(ViewState["userid"].ToString()))
            {
                process = (int)BookProcess.UserUpdate;
            }
            else
            {
                process = (int)BookProcess.AdminUpdate;
            }
            //时间冲突判断
            try
            {
                // The date text and the time value are joined, such as the date followed by "
                // 09:30". Any value Convert.ToDateTime cannot parse ends the save with "日期错误".
                datetimestart = Convert.ToDateTime(txt_startdate.Text + " " + ddl_starttime.SelectedValue);
                datetimeend = Convert.ToDateTime(txt_startdate.Text + " " + ddl_endtime.SelectedValue);
            }
            catch (Exception)
            {
                Helper.Result(this, "日期错误");
                return;
            }
            // Equal start and end times are rejected as well.
            if (datetimestart >= datetimeend)
            {
                Helper.Result(this, "开始时间必须小于结束时间,请重新选择时间");
                return;
            }

            // These values come straight from the posted form fields, not from server controls or
            // the _hf_* fields.
            aid = Request["hf_aid"];
            attend = Request["hf_attend"];
            attend_text = Request["hf_attend_text"];
            numbers = Request["hf_numbers"];

            // A room is required; an empty hf_roomid stops the save.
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
            // The PC id is taken only when the PC text box has text, so clearing the box saves
            // pcid "0" even if hf_pcid still holds an id. The projector follows the same rule.
            if (txt_pc.Text != "")
            {
                pcid = Request["hf_pcid"];
                pcname = txt_pc.Text;
            }
            else
            {
                pcid = "0";
            }
            if (txt_projector.Text != "")
            {
                projectorid = Request["hf_projectorid"];
                projectorname = txt_projector.Text;
            }
            else
            {
                projectorid = "0";
            }

            // Checks are run room first, then PC, then projector, and the first conflict found
            // ends the save. This booking's own id is passed to each check, and ids of "0" skip
            // the device checks.
            if (!MOService.isFreeEdit(datetimestart, datetimeend, "room", roomid, id.ToString()))
            {
                //判断会议室是不是已经被其他预定了，由于存在并发，所以这里要再判断一次
                Helper.Result(this, "会议室冲突");
                return;
            }
            else if (!string.IsNullOrEmpty(pcid) && pcid != "0" && !MOService.isFreeEdit(datetimestart, datetimeend, "pc", pcid, id.ToString()))
            {
                Helper.Result(this, "笔记本冲突");
                return;
            }
            else if (!string.IsNullOrEmpty(projectorid) && projectorid != "0" && !MOService.isFreeEdit(datetimestart, datetimeend, "projector", projectorid, id.ToString()))
            {
                Helper.Result(this, "投影仪冲突");
                return;
            }

            others1 = Helper.GetCheckBoxListText(cb_other1);
            others2 = Helper.GetCheckBoxListText(cb_other2);
            notice = txt_notice.Text;
            specialrequire = txt_specialrequire.Text;

            string msgTo1 = "";
            string alwaysTo = "";
            string admins = "";
            string to = "";
            string ccto = "";
            // The values of the checked cb_other1 items are used as extra mail recipients.
            msgTo1 = Helper.GetCheckBoxListValue(cb_other1);//广播地址
            alwaysTo = Helper.GetWebconfig("alwaysentto");
            if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                // Attendee emails are looked up only when attend contains ';'. The new and old
                // attendee lists are merged, so people added and people removed are both mailed.
                if (attend.Contains(";"))
                {
                    string oldattend = DBHelper.Instance.ExeScalar(" select attend from book_booklist where id=" + id.ToString())?.ToString() ?? "";
                    // For an attend of "a;b;" and an old value of "c;", the split gives a, b, c
                    // and empty items. The empty items are skipped, giving username in
                    // ('a','b','c','-1'). The closing '-1' absorbs the trailing comma, and quotes
                    // in names are doubled.
                    string[] oldUser = (attend + ";" + oldattend).Split(';');
                    string sqlUser = " select  email from users_users where   username in (";
                    foreach (string item in oldUser)
                    {
                        if (item != "")
                            sqlUser += " '" + item.Replace("'", "''") + "', ";
                    }
                    sqlUser += " '-1' )";

                    DataSet dsUser = DBHelper.Instance.ExeDataSet(sqlUser);
                    foreach (DataRow drUser in dsUser.Tables[0].Rows)
                    {
                        admins += drUser["email"] + ";";
                    }
                }
            }
            // The main recipients are the contact email, the user's own email, the attendee emails
            // and the notice text, all passed through FormatEmail.
            to = Helper.FormatEmail(txt_contactemail.Text + ";" + hf_myemail.Value + ";" + admins + ";" + notice);
            if (Helper.GetWebconfig("issendmail") == "1")
            {
                // With plain mail on, ccto adds the alwaysentto and cb_other1 addresses. When
                // meeting requests are on, the next branch overwrites ccto with only the main
                // list.
                ccto = to + ";" + alwaysTo + ";" + msgTo1;
            }
            if (Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                ccto = to;
            }
            // The booking is saved before any mail is sent, so mail failures cannot undo the
            // update.
            Booklisthelper.UpdateBooklist(id,
               displayname, cretime, DateTime.Parse(txt_startdate.Text), datetimestart, datetimeend,
               txt_contactname.Text, txt_contactdept.Text, txt_contacttel.Text, txt_contactemail.Text
               , numbers, txt_intro.Text, roomname, roomid, pcname, pcid, projectorname, projectorid,
               others1, others2, attend, attend_text, notice, specialrequire, to, process, aid, seq);//process


            string Subject = "";
            string mbody = "";
            //获取邮件内容
            if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                // With both mail settings off, the body stays empty.
                mbody = MailHelper.GetMailContent(id);
            }
            //发送邮件
            if (Helper.IsSendmail && ccto != "")
            {
                // Mail is sent only when sending is enabled and there is at least one recipient
                // string.
                Subject = "[Update BookID:" + id + "]" + displayname + "更新了会议室 " + roomname;
                Helper.Sendmail(ccto, Subject, mbody);
            }
            //发送会议请求
            string result = "操作成功";
            // The calendar requests follow the same split as in cancellation. Everyone except the
            // user gets one request, and the user gets one passing the email.xml address.
            if (Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                try
                {
                    string admin = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();
                    // Removing the user's own address keeps them out of the first request, since
                    // they get their own below.
                    string msgto2 = hf_myemail.Value == "" ? to : to.Replace(hf_myemail.Value, "");
                    if (msgto2.Contains("@"))
                    {
                        MailHelper.SendMeetingRequest(datetimestart, datetimeend, roomname, txt_intro.Text, txt_specialrequire.Text.Replace("\r\n", " "), msgto2.Replace(";", ",").Split(','), guid, false, displayname, hf_myemail.Value, false, seq);
                    }
                    if (hf_myemail.Value.Contains("@"))
                    {
                        MailHelper.SendMeetingRequest(datetimestart, datetimeend, roomname, txt_intro.Text, txt_specialrequire.Text.Replace("\r\n", " "), hf_myemail.Value.Split(','), guid, false, displayname, admin, true, seq);
                    }
                }
                catch (Exception)
                {
                    // A failure in either request keeps the saved update but changes the message.
                    result = "操作成功，会议请求发送失败";
                }
                Subject = "[Update BookID:" + id + "]" + displayname + "更新了会议室 " + roomname;
                // The broadcast and alwaysentto addresses are mailed outside the try, after the
                // requests, whether or not the requests succeeded.
                Helper.Sendmail(msgTo1 + ";" + alwaysTo, Subject, mbody);
            }
            RegisterClientScriptBlock("news", "<script>alert('" + result + "');window.location='mybook.aspx';</script>");
        }


        public void InitUser()
        {
            // When the user has no row or no email, the field becomes an empty string.
            hf_myemail.Value = DBHelper.Instance.ExeScalar(" select email from users_users where uid=" + userid.ToString())?.ToString() ?? "";
        }
        public void InitOther()
        {
            // Each list shows the "name" column and posts the "value" column read from its XML
            // file.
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
