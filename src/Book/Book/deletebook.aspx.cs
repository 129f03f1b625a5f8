/*
 * Cancels a booking. Page_Load requires a login, allows only the booking's owner or an audit user,
 * and copies the booking's fields into ViewState. Button1_Click records the cancellation, sends
 * notice mail and, when meeting requests are switched on, calendar cancellation requests. It then
 * alerts the result and moves to mybook.aspx. The booking id survives postbacks through
 * ViewState["id"].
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
    /// 删除
    /// </summary>
    public partial class Delete : System.Web.UI.Page
    {
        private int id = 0;
        public string username = "";
        public int uid = 0;
     
        protected void Page_Load(object sender, EventArgs e)
        {
            // On the first request the id comes from the query string; postbacks read the copy
            // saved in ViewState, so the query string does not need to survive.
            id = IsPostBack ? (int)ViewState["id"] : int.Parse(Request.QueryString["id"]);
            uid = UserHelper.GetUserId;
            username = UserHelper.GetUserName;
            if (uid <= 0)
            {
                // Response.Redirect without a second argument ends the response, so a logged-out
                // user never reaches the checks below.
                Response.Redirect("../login.aspx");
            }
            if (!IsPostBack)
            {
                ViewState["id"] = id;
                // Fills hf_myemail with the current user's email, which the click handler later
                // removes from and adds to the meeting-request recipients.
                InitUser();
                DataSet ds = Booklisthelper.GetBooklistById(id);
                if (ds.Tables[0].Rows.Count == 0)
                {
                    // With no matching booking, the ViewState fields below stay unset.
                    return;
                }
                DataRow drv = ds.Tables[0].Rows[0];

                ViewState["userid"] = drv["userid"].ToString();
                ViewState["username"] = drv["username"].ToString();
                ViewState["cc"] = drv["cc"].ToString();
                ViewState["intro"] = drv["intro"].ToString();
                ViewState["roomname"] = drv["roomname"].ToString();
                ViewState["guid"] = drv["guid"].ToString();
                ViewState["begintime"] = drv["begintime"].ToString();
                ViewState["endtime"] = drv["endtime"].ToString();
                ViewState["contactname"] = drv["contactname"].ToString();
                // Anyone other than the owner or an audit user is sent to deny.aspx, and the
                // response ends there.
                if (int.Parse(drv["userid"].ToString()) != uid && !RoleHelper.IsAudit)
                {
                    Response.Redirect("../deny.aspx", true);
                }
            }
        }

        protected void Button1_Click(object sender, EventArgs e)
        {

            string to = "";
            // The recipient list starts from the booking's stored cc addresses.
            if (ViewState["cc"] != null) to = ViewState["cc"].ToString();

            string displayname = username;

            int process = (int)BookProcess.UserCancel;

            // seq is the stored sequence plus 5; for a stored 3 it becomes 8. The value is passed
            // to both SendMeetingRequest calls.
            int seq = Convert.ToInt32(DBHelper.Instance.ExeScalar(" select seq from book_booklist where id=" + id.ToString())) + 5;
            // The owner's own cancellation is recorded as UserCancel and anyone else's as
            // AdminCancel, which replaces the default set above.
            if (uid == int.Parse(ViewState["userid"].ToString()))
            {
                process = (int)BookProcess.UserCancel;
            }
            else
            {
                process = (int)BookProcess.AdminCancel;
            }

            // The cancellation is saved before any mail goes out, so later mail errors cannot undo
            // it.
            Booklisthelper.DeleteBooklist(id, process, displayname);//删除

            string Subject = "[Cancel BookID:" + id + "]" + displayname + "取消了会议室";
            string mailBody = "";
            if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                // With both mail settings off, the body stays empty.
                mailBody = MailHelper.GetMailContent(id);
            }
            string alwaysentto = Helper.GetWebconfig("alwaysentto");
            if (Helper.IsSendmail)
            {
                try
                {
                    // When meeting requests are on, alwaysentto is left out here because it gets
                    // its own Sendmail at the end of that branch.
                    to = Helper.FormatEmail(to + ";" + (Helper.GetWebconfig("issendmeetingrequest") == "1" ? "" : alwaysentto));
                    Helper.Sendmail(to, Subject, mailBody);
                }
                catch
                {
                }
            }
            string result = "操作成功";
            if (Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                string admin = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();
                // Requests are sent only when the stored cc list contains an address.
                if (ViewState["cc"].ToString().Contains("@"))
                {
                    try
                    {
                        // The user's own address is taken out of the formatted cc list, so that
                        // user is sent a separate request below rather than being in this list.
                        string msgto2 = hf_myemail.Value == "" ? Helper.FormatEmail(ViewState["cc"].ToString()) : Helper.FormatEmail(ViewState["cc"].ToString()).Replace(hf_myemail.Value, "");
                        if (msgto2.Contains("@"))
                        {
                            // Semicolons become commas before the split, so both separators yield
                            // one address per array element.
                            MailHelper.SendMeetingRequest(DateTime.Parse(ViewState["begintime"].ToString()), DateTime.Parse(ViewState["endtime"].ToString()), ViewState["roomname"].ToString(), "[Cancel]" + ViewState["intro"].ToString(), "", msgto2.Replace(";", ",").Split(','), ViewState["guid"].ToString(), true, username, hf_myemail.Value, false, seq);
                        }
                        if (hf_myemail.Value.Contains("@"))
                        {
                            // This second request goes only to the current user and passes the
                            // address read from email.xml where the first call passes hf_myemail.
                            MailHelper.SendMeetingRequest(DateTime.Parse(ViewState["begintime"].ToString()), DateTime.Parse(ViewState["endtime"].ToString()), ViewState["roomname"].ToString(), "[Cancel]" + ViewState["intro"].ToString(), "", hf_myemail.Value.Split(','), ViewState["guid"].ToString(), true, username, admin, true, seq);
                        }
                    }
                    catch
                    {
                        // A failure in either request keeps the cancellation but changes the
                        // message shown.
                        result = "操作成功，会议请求发送失败";
                    }
                }
                // This send sits outside the try, so an exception here propagates out of the
                // handler.
                Helper.Sendmail(alwaysentto, Subject, mailBody);
            }
            // Clears the cached "Day" value so it is rebuilt on the next use.
            Session["Day"] = null;
            RegisterClientScriptBlock("news", "<script>alert('" + result + "');window.location='mybook.aspx';</script>");

        }

        public void InitUser()
        {
            // When the user has no row or no email, the hidden field becomes an empty string.
            hf_myemail.Value = (DBHelper.Instance.ExeScalar(" select email from users_users where uid=" + uid.ToString()))?.ToString() ?? "";
        }
    }
}
