/*
 * Admin home page that shows the running assembly's version, the application's physical root path
 * and the stored company name. A button writes an edited company name back through
 * Helper.UpdateWebconfig and reports the result.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using System.Reflection;

namespace ServiceDesk.Admin
{
    public partial class _Default : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            // Page_Load runs before the click handler, so refilling on postback would overwrite
            // the typed company name before it could be saved.
            if (!Page.IsPostBack)
            {
                lt_copyright.Text = Assembly.GetExecutingAssembly().GetName().Version.ToString();
                lb_path.Text = Request.MapPath("~/");
                txt_companyname.Text = Helper.GetWebconfig("companyname");
            }
        }
        protected void btn_companyname_Click(object sender, EventArgs e)
        {
            Helper.UpdateWebconfig("companyname", txt_companyname.Text);
            Helper.Result(this, "操作成功");
        }
    }
}
