/*
 * Builds the DingTalk login URL by filling the DdParam.Login_API template with the app key and the
 * auto-login URL. It then redirects the browser there on every request.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
namespace helpdesk.dd
{
    public partial class GetCode_dd : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

            string url = Dd.DdParam.Login_API;
            // The redirect address is URL-encoded because it is placed inside another URL's query
            // string.
            string return_url = this.Server.UrlEncode(Dd.DdParam.Auto_Login_URL);
            string client_id = Dd.DdParam.AppKey; 
            url = url.Replace("{redirect_uri}", return_url);
            url = url.Replace("{client_id}", client_id);
            // Each '#' left in the URL after the substitutions becomes '&'.
            url = url.Replace("#", "&");
            Response.Redirect(url);

        }
    }
}
