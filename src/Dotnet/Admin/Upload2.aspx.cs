/*
 * Code-behind for a crop page that exposes fixed 200-pixel flash dimensions and the requested file
 * name as public fields, presumably for the markup to read.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace Dotnet.Admin
{
    public partial class Upload2 : System.Web.UI.Page
    {
        public int flashwidth = 200;
        public int flashheight = 200;
        public string orginFile = "";

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Read on every request; it becomes null when the query string has no orginFile entry.
            orginFile = Request.QueryString["orginFile"];
        }
    }
}
