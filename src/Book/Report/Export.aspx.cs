/*
 * Code-behind for the export page; its load handler does nothing.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.Report
{
    public partial class Export : System.Web.UI.Page
    {



        protected void Page_Load(object sender, EventArgs e)
        {
        }
    }
}
