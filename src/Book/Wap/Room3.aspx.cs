/*
 * Page with no server-side behaviour: Page_Load is empty, so the markup alone produces the output.
 */
using System;

using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Book.Wap
{
    public class Room3 : System.Web.UI.Page
    {
        protected HtmlHead Head1;

        protected HtmlForm form1;

        protected void Page_Load(object sender, EventArgs e)
        {
             
        }
    }
}
