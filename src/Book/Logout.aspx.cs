/*
 * Calls UsersHelper.Logout, ignoring any exception it throws, and then always redirects to
 * default.aspx, so signing out never shows an error page.
 */
namespace Book
{
    using System;
    using System.Data.SqlClient;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    public class Logout : System.Web.UI.Page
    {
        protected HtmlForm form1;

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                UsersHelper.Logout();
            }
            catch
            {
            }
            base.Response.Redirect("default.aspx");
        }
    }
}
