/*
 * Admin page for the SMTP mail settings, kept in rows 0 to 7 of app_data/email.xml. Page_Load
 * sends the user to Config_Email_EWS.aspx only when "isusenetsendmail" is exactly "0". On the
 * first request it fills the form through Read. Save and test both call Update first. Save also
 * stores the "issendmail" checkbox and sets the SMTP flag to "1". The switch link sets the flag to
 * "0" and redirects to the EWS page, which applies the opposite rule.
 */
namespace Helpdesk.Admin
{
    using System;
    using System.Data;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    public class Config_Email : AdmBase
    {
        /// <summary>
        /// The same file is edited by Config_Email_EWS, which owns rows 8 to 13.
        /// </summary>
        public string xmlpath = "~/app_data/email.xml";
        protected HtmlInputCheckBox cb_issendmail;
        protected HtmlInputCheckBox cb_isssl;
        protected Button save;
        protected LinkButton lb_switch;
        protected TextBox txt_mail;
        protected TextBox txt_pwd;
        protected System.Web.UI.WebControls.Button test;
        protected TextBox txt_friendlyname;
        protected TextBox txt_organizer;
        protected TextBox txt_port;
        protected TextBox txt_smtp;
        protected TextBox txt_testemail;
        protected TextBox txt_username;

        public void Read()
        {
            DataTable table = Helper.ReadConfigXml(this.xmlpath);
            this.txt_username.Text = Helper.ReadConfigValue(table, "username").ToString();
            this.txt_pwd.Text = Helper.ReadConfigValue(table, "password").ToString();
            this.txt_smtp.Text = Helper.ReadConfigValue(table, "smtp").ToString();
            this.txt_mail.Text = Helper.ReadConfigValue(table, "mail").ToString();
            this.txt_friendlyname.Text = Helper.ReadConfigValue(table, "friendlyname").ToString();
            this.txt_port.Text = Helper.ReadConfigValue(table, "port").ToString();
            // The SSL flag is stored as "1" or "0"; any other stored value shows as unchecked.
            this.cb_isssl.Checked = Helper.ReadConfigValue(table, "isssl").ToString() == "1";
            this.txt_organizer.Text = Helper.ReadConfigValue(table, "organizer").ToString();
        }

        protected void save_Click(object sender, EventArgs e)
        {
            this.Update();
            Helper.UpdateWebconfig("issendmail", this.cb_issendmail.Checked ? "1" : "0");
            // Writing "1" keeps this page selected, because Page_Load redirects away only on "0".
            Helper.UpdateWebconfig("isusenetsendmail", "1");
            Helper.Result(this, "操作成功");
        }

        protected void lb_switch_Click(object sender, EventArgs e)
        {
            // The flag must change before the redirect, otherwise the EWS page would bounce the
            // user back here.
            Helper.UpdateWebconfig("isusenetsendmail", "0");
            base.Response.Redirect("Config_Email_EWS.aspx");
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            // Only an exact "0" leaves this page; an empty or missing setting stays here.
            if (Helper.GetWebconfig("isusenetsendmail") == "0")
            {
                base.Response.Redirect("Config_Email_EWS.aspx");
            }
            if (!base.Page.IsPostBack)
            {
                this.cb_issendmail.Checked = Helper.GetWebconfig("issendmail").ToString() == "1";
                this.Read();
            }
        }

        protected void test_Click(object sender, EventArgs e)
        {
            // Saving first lets the test send use the values just entered, and they stay saved
            // whatever the outcome of the send.
            this.Update();
            Helper.SendmailViaNet(this.txt_testemail.Text, "预定测试邮件", "您收到此邮件说明邮件配置正确");
            Helper.Result(this, "系统已经发送邮件，请检测收件箱");
        }

        /// <summary>
        /// Writes column 1 of rows 0 to 7 by position, unlike Read, which looks values up by key.
        /// Row 7 (organizer) is shared with the EWS page. The password is always written, so an
        /// empty box stores an empty password.
        /// </summary>
        protected void Update()
        {
            DataSet set = Helper.Readxml(this.xmlpath);
            set.Tables[0].Rows[0][1] = this.txt_username.Text;
            set.Tables[0].Rows[1][1] = this.txt_pwd.Text;
            set.Tables[0].Rows[2][1] = this.txt_smtp.Text;
            set.Tables[0].Rows[3][1] = this.txt_mail.Text;
            set.Tables[0].Rows[4][1] = this.txt_friendlyname.Text;
            set.Tables[0].Rows[5][1] = this.txt_port.Text;
            set.Tables[0].Rows[6][1] = this.cb_isssl.Checked ? "1" : "0";
            set.Tables[0].Rows[7][1] = this.txt_organizer.Text;
            set.WriteXml(base.Server.MapPath(this.xmlpath));
        }
    }
}
