/*
 * Code-behind for an admin page whose load handler does nothing, so the page renders only what its
 * markup defines.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Dotnet;

namespace Dotnet.Admin
{
    public partial class About_Intro : System.Web.UI.Page
    {
        protected void Page_Load(object sender, System.EventArgs e)
        {
        }

    }
}
