/*
 * Admin page for the Exchange Web Services mail settings, which live in app_data/email.xml
 * alongside two web.config flags. Page_Load sends the user to Config_Email.aspx unless
 * "isusenetsendmail" is "0". On the first request it fills the form through Read. Both the save
 * and test handlers call update first, which writes the form back into email.xml by row position,
 * so the row order of that file must not change. The switch link sets the flag back to "1" and
 * hands over to Config_Email.aspx, which applies the opposite rule.
 */
namespace Appform.Admin
{
    using System;
    using System.Data;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    public class Config_Email_EWS : Page
    {
        /// <summary>
        /// Virtual path: update maps it with Server.MapPath, while Read passes it unmapped to
        /// Helper.ReadConfigXml.
        /// </summary>
        public string xmlpath = "~/app_data/email.xml";
        protected HtmlInputCheckBox cb_issendmail;
        protected TextBox txt_ews_username;
        protected TextBox txt_ews_password;
        protected TextBox txt_ews_domain;
        protected TextBox txt_ews_mail;
        protected TextBox txt_organizer;
        protected DropDownList ddl_ews_exchangeversion;
        protected TextBox txt_ews_exchangewebservice;
        protected TextBox txt_text;
        protected System.Web.UI.WebControls.Button btn_test;
        protected System.Web.UI.WebControls.Button Button1;
        protected LinkButton lb_switch;

        protected void btn_test_Click(object sender, EventArgs e)
        {
            // Saving first means the test uses the values just typed, and those values stay
            // written even if the send then throws.
            this.update();
            Helper.SendmailViaEWS(this.txt_text.Text, "test email", "你能收到此封邮件说明邮件配置正确。");
            Helper.Result(this, "请检查邮箱");
        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            this.update();
            Helper.UpdateWebconfig("issendmail", this.cb_issendmail.Checked ? "1" : "0");
            // Writing "0" keeps this page selected, because Page_Load redirects away for any other
            // value.
            Helper.UpdateWebconfig("isusenetsendmail", "0");
            Helper.Result(this, "保存成功");
        }

        public void Read()
        {
            DataTable table = Helper.ReadConfigXml(this.xmlpath);
            // Read looks values up by key, but update writes them by row index, so each key must
            // stay at the row update assumes.
            this.txt_ews_username.Text = Helper.ReadConfigValue(table, "ews_username").ToString();
            this.txt_ews_password.Text = Helper.ReadConfigValue(table, "ews_password").ToString();
            this.txt_ews_domain.Text = Helper.ReadConfigValue(table, "ews_domain").ToString();
            this.txt_ews_mail.Text = Helper.ReadConfigValue(table, "ews_mail").ToString();
            this.txt_ews_exchangewebservice.Text = Helper.ReadConfigValue(table, "ews_exchangewebservice").ToString();
            this.txt_organizer.Text = Helper.ReadConfigValue(table, "organizer").ToString();
            try
            {
                // FindByValue returns null when the stored version matches no list item, and the
                // empty catch swallows the resulting exception so the dropdown keeps its default
                // selection.
                this.ddl_ews_exchangeversion.Items.FindByValue(Helper.ReadConfigValue(table, "ews_exchangeversion").ToString()).Selected = true;
            }
            catch
            {
            }
        }

        protected void lb_switch_Click(object sender, EventArgs e)
        {
            // The flag must change before the redirect, otherwise Config_Email's Page_Load would
            // see "0" and send the user straight back here.
            Helper.UpdateWebconfig("isusenetsendmail", "1");
            base.Response.Redirect("Config_Email.aspx");
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            // Any value other than exactly "0", including an empty or missing setting, leaves this
            // page.
            if (Helper.GetWebconfig("isusenetsendmail") != "0")
            {
                base.Response.Redirect("Config_Email.aspx");
            }
            // Fields are filled only on the first request, so on a postback the handlers see what
            // the user posted rather than the stored values.
            if (!base.Page.IsPostBack)
            {
                this.cb_issendmail.Checked = Helper.GetWebconfig("issendmail").ToString() == "1";
                this.Read();
            }
        }

        public void update()
        {
            System.Data.DataSet set = Helper.Readxml(this.xmlpath);
            // Only rows 7 to 13, column 1, are overwritten. Row 7 (organizer) is also written by
            // Config_Email's Update, so both pages share that value.
            set.Tables[0].Rows[7][1] = this.txt_organizer.Text;
            set.Tables[0].Rows[8][1] = this.txt_ews_username.Text;
            // A blank password box leaves the stored password as it was, rather than clearing it.
            if (this.txt_ews_password.Text != "")
            {
                set.Tables[0].Rows[9][1] = this.txt_ews_password.Text;
            }
            set.Tables[0].Rows[10][1] = this.txt_ews_domain.Text;
            set.Tables[0].Rows[11][1] = this.txt_ews_exchangewebservice.Text;
            set.Tables[0].Rows[12][1] = this.ddl_ews_exchangeversion.SelectedItem.Value;
            set.Tables[0].Rows[13][1] = this.txt_ews_mail.Text;
            set.WriteXml(base.Server.MapPath(this.xmlpath));
        }
    }
}
