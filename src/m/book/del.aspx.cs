/*
 * Cancels a booking from a mobile page. Page_Load loads the booking given by id, copies the fields
 * needed for notices into ViewState, and lets only the booking's owner or an auditor reach Cancel.
 * Cancel marks the booking as cancelled by its owner or by someone else, then sends plain mail
 * and, if enabled, cancellation meeting requests to the cc list and to the canceller. Cancel
 * depends on id, uid and the ViewState entries set in Page_Load, so it must run after them.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Book.BLL;
using System.Net.Mail;

namespace m.book
{
    public class del : System.Web.UI.Page
    {
        int id;
        public int uid;
        public string username="";

        protected void Page_Load(object sender, EventArgs e)
        {




            // int.Parse throws when id is missing or not a number.
            id = int.Parse(Request["id"]);
            uid = UserHelper.GetUserId;
            username = UserHelper.GetUserName;


            // A uid of 0 or less stops the page before anything is read or changed.
            if (uid <= 0) return;


            // Holds the canceller's own email, or "" when none is stored. It is used later to keep
            // them off the attendee list and to send them their own copy.
            ViewState["myemail"] = DBHelper.Instance.ExeScalar(" select email from users_users where uid=" + uid.ToString())?.ToString()??"";

            DataSet ds = Booklisthelper.GetBooklistById(id);
            // An unknown id leaves the page without cancelling.
            if (ds.Tables[0].Rows.Count <= 0) return;

            DataRow dr = ds.Tables[0].Rows[0];
            ViewState["userid"] = dr["userid"].ToString(); 
            ViewState["username"] = dr["username"].ToString(); 
            ViewState["cc"] = dr["cc"].ToString();
            ViewState["intro"] = dr["intro"].ToString(); 
            ViewState["roomname"] = dr["roomname"].ToString();
            ViewState["guid"] = dr["guid"].ToString();
            ViewState["begintime"] = dr["begintime"].ToString();
            ViewState["endtime"] = dr["endtime"].ToString();
            ViewState["contactname"] = dr["contactname"].ToString();
            //取消申请
            if ((int.Parse(dr["userid"].ToString()) != uid) && (!RoleHelper.IsAudit)) return;
            // Reached only by the booking's owner, or by another user for whom RoleHelper.IsAudit
            // is true.
            Cancel();


        }

        //取消申请
        public void Cancel()
        {

            string cc = "";
            if (ViewState["cc"] != null)
                cc = ViewState["cc"].ToString();

            string mydisplayname = UserHelper.GetUserName;
            int process = (int)BookProcess.UserCancel;
            // The sequence sent with the meeting requests is the stored seq plus 5, e.g. 2 becomes
            // 7. A null seq becomes "" and int.Parse throws before anything is changed.
            int seq = int.Parse(DBHelper.Instance.ExeScalar(" select seq from book_booklist where id=" + id.ToString())+"") + 5;

            //本人取消 process=2
            if (uid == int.Parse(ViewState["userid"].ToString()))
            {
                // The stored process code records whether the owner cancelled (UserCancel) or
                // another user did (AdminCancel).
                process = (int)BookProcess.UserCancel;
            }
            else//别人取消，有管理员权限，process=4
            {
                process = (int)BookProcess.AdminCancel;
            }

            // The booking is cancelled before any mail is attempted, so a mail failure below does
            // not undo it.
            Booklisthelper.DeleteBooklist(id,process, mydisplayname);
            Session["c"] = null;
       

            //审核者取消,发给被审核者
            string subject = "[Cancel BookID:" + id.ToString() + "]" + mydisplayname + "取消了会议室";


           
            string body="";
            // The body is built only when mail or meeting requests are switched on; otherwise it
            // stays empty.
            if (Helper.GetWebconfig("issendmail") == "1"||Helper.GetWebconfig("issendmeetingrequest")=="1")
            {
                body = MailHelper.GetMailContent(id);

            }


            string alwaysto = Helper.GetWebconfig("alwaysentto");
            //发送到收件人的邮箱
            if (Helper.IsSendmail)
            {
                try
                {
                    // alwaysentto joins the cc list only when meeting requests are off; with them
                    // on, it gets its own plain mail at the end of Cancel. Errors from formatting
                    // or sending are swallowed.
                    cc = Helper.FormatEmail(cc + ";" + (Helper.GetWebconfig("issendmeetingrequest") == "1" ? "" : alwaysto));
                    Helper.Sendmail(cc, subject, body);
                }
                catch { }

            }

            //发送到outlool
            if (Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                // This is the sender for the canceller's own copy, read from the mail setting in
                // ~/app_data/email.xml.
                string frommail = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();

                // Meeting requests go out only when the booking's cc text holds an address.
                if (ViewState["cc"].ToString().Contains("@"))
                {
                    try
                    {
                        // The canceller's address is cut out of the formatted cc text with
                        // string.Replace, so they are not sent the attendee copy. The request is
                        // skipped if no address remains.
                        string tomail = ViewState["myemail"].ToString() == "" ? Helper.FormatEmail(ViewState["cc"].ToString()) : Helper.FormatEmail(ViewState["cc"].ToString()).Replace(ViewState["myemail"].ToString(), "");
                        if(tomail.Contains("@"))
                        {

                        // Semicolons are turned into commas so the list splits into single
                        // addresses. This copy passes the canceller's email and false before seq,
                        // while the canceller's own copy below passes frommail and true.
                        MailHelper.SendMeetingRequest(DateTime.Parse(ViewState["begintime"].ToString()),
                                                                   DateTime.Parse(ViewState["endtime"].ToString()),
                                                                   ViewState["roomname"].ToString(),
                                                                  "[Cancel]" + ViewState["intro"].ToString(),
                                                                   "",
                                                                   tomail.Replace(";", ",").Split(','),
                                                                   ViewState["guid"].ToString(),
                                                                   true, username,
                                                                   ViewState["myemail"].ToString() ,
                                                                   false,seq);
                                                                   
                        }
                    }
                    catch { }
                    try
                    {
                            // The canceller gets a separate cancellation request at their own
                            // address, and its failures are swallowed like the one above.
                            if (ViewState["myemail"].ToString().Contains("@"))
                            {

                                MailHelper.SendMeetingRequest(DateTime.Parse(ViewState["begintime"].ToString()),
                                                                                           DateTime.Parse(ViewState["endtime"].ToString()),
                                                                                           ViewState["roomname"].ToString(),
                                                                                          "[Cancel]" + ViewState["intro"].ToString(),
                                                                                           "",
                                                                                           ViewState["myemail"].ToString().Split(','),
                                                                                           ViewState["guid"].ToString(),
                                                                                           true, username,
                                                                                           frommail
                                                                                           , true,seq);
                            
                            }
                        }



                    catch { }
            
                
                }


                // alwaysentto gets a plain copy whenever meeting requests are on, even if cc holds
                // no address. No catch surrounds this send, so a mail error here propagates out of
                // Cancel.
                Helper.Sendmail(alwaysto, subject, body);

            }
            
        }


    }
}
