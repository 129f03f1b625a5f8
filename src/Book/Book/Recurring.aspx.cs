/*
 * Backs a grid fed by a SQL data source whose @uid parameter is set to the current user's id, plus
 * a helper that formats a room value for display.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Book.BLL;

namespace Book.Book
{
    public partial class Recurring : System.Web.UI.Page
    {

        protected void Page_Load(object sender, EventArgs e)
        {

        }

        public string GetRoom(object o)
        {
            // An empty value is shown as a red-marked label instead of blank text; any other value
            // is shown as is.
            if (o.ToString() == "")
            {
                return "<font color=red>循环特列</font>";
            }
            else
            {
                return o.ToString();
            }
        }

        protected void SqlDataSource1_Selecting(object sender, SqlDataSourceSelectingEventArgs e)
        {
            e.Command.Parameters["@uid"].Value = UserHelper.GetUserId;
        }
    }
}
