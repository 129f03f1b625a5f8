/*
 * Edits the settings kept in ~/app_data/qywx_config.xml. On the first GET, Page_Load fills one
 * text box per key from the file and shows the host and the auto-login page URL. On save, the five
 * keys are written back to the same file. It then calls QywxParam.DeleteToken before showing the
 * result message.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace helpdesk.Admin
{
    public partial class Qywx_Setting_1 : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                DataTable dt = Helper.ReadConfigXml("~/app_data/qywx_config.xml");
                txt_corpid.Text = Helper.ReadConfigValue(dt, "CorpID").ToString();
                txt_secret.Text = Helper.ReadConfigValue(dt, "Secret").ToString();
                txt_agentId.Text = Helper.ReadConfigValue(dt, "AgentId").ToString();
                txt_appSecret.Text = Helper.ReadConfigValue(dt, "AppSecret").ToString();
                txt_return_url.Text = Helper.ReadConfigValue(dt, "Auto_Login_URL").ToString();
                // Both controls show the same absolute URL of wx/AutoLogin_Qywx.aspx.
                lbl_return_url.Text = lbl_url2.Text = Helper.GetFullUrl("wx/AutoLogin_Qywx.aspx");
                string host = HttpContext.Current.Request.Url.Host;
                string hostAndPort = HttpContext.Current.Request.Url.Host + ":" + HttpContext.Current.Request.Url.Port;
                // Only port 80 is dropped. For example, port 80 gives "a.b" and port 8080 gives
                // "a.b:8080", while 443 would still be shown.
                lbl_host.Text = HttpContext.Current.Request.Url.Port == 80 ? host : hostAndPort;
                lbl_host2.Text = lbl_host.Text;

            }
        }

        protected void btn_save_Click(object sender, EventArgs e)
        {
            DataTable dt = Helper.ReadConfigXml("~/app_data/qywx_config.xml");
            // The keys and values pair by index, so both arrays must keep the same order and
            // length. Values are trimmed before saving.
            string[] xmlkey = new string[] { "CorpID", "Secret", "AgentId", "AppSecret", "Auto_Login_URL" };
            string[] xmlvalue = new string[] { txt_corpid.Text.Trim(), txt_secret.Text.Trim(), txt_agentId.Text.Trim(), txt_appSecret.Text.Trim(), txt_return_url.Text.Trim() };
            Helper.UpdateConfigValue("~/app_data/qywx_config.xml", dt, xmlkey, xmlvalue);
            QywxParam.DeleteToken();
            Helper.Result(this, "操作成功");
        }
    }
}
