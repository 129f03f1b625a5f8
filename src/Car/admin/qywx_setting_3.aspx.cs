/*
 * Admin page for the WeChat Work event callback settings. On the first request it shows the
 * callback URL for wx/check_qywx_server.aspx and loads Event_Token and Event_AESKey from
 * app_data/qywx_config.xml. Saving trims both values, writes them back through
 * Helper.UpdateConfigValue and then calls QywxParam.DeleteToken.
 */
namespace Car.admin
{
    using System;
    using System.Data;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    public class qywx_setting_3 : Page
    {
        protected TextBox txt_url;
        protected TextBox txt_token;
        protected TextBox txt_aes;
        protected System.Web.UI.WebControls.Button btn_save;

        protected void btn_save_Click(object sender, EventArgs e)
        {
            DataTable table = Helper.ReadConfigXml("~/app_data/qywx_config.xml");
            // Keys and values are matched by position, so both arrays must list them in the same
            // order.
            string[] configkeys = new string[] { "Event_Token", "Event_AESKey" };
            string[] configvalues = new string[] { this.txt_token.Text.Trim(), this.txt_aes.Text.Trim() };
            Helper.UpdateConfigValue("~/app_data/qywx_config.xml", table, configkeys, configvalues);
            QywxParam.DeleteToken();
            Helper.Result(this, "操作成功");
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!base.Page.IsPostBack)
            {
                // The URL is only displayed; btn_save does not write it.
                string fullUrl = Helper.GetFullUrl("wx/check_qywx_server.aspx");
                this.txt_url.Text = fullUrl;
                DataTable table = Helper.ReadConfigXml("~/app_data/qywx_config.xml");
                this.txt_token.Text = Helper.ReadConfigValue(table, "Event_Token").ToString();
                this.txt_aes.Text = Helper.ReadConfigValue(table, "Event_AESKey").ToString();
            }
        }
    }
}
