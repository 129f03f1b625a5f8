/*
 * Lists the signed-in user's bookings. Page_Load copies the user id into the uid field and into
 * the BookList1 control on every request, and SqlDataSource1_Selecting passes that id as the @uid
 * query parameter.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Book.Book
{
    public partial class MyBook : System.Web.UI.Page
    {
        private int uid = 0;
        protected void Page_Load(object sender, EventArgs e)
        {
            uid = UserHelper.GetUserId;
            BookList1.uid = UserHelper.GetUserId;
        }
        protected void SqlDataSource1_Selecting(object sender, SqlDataSourceSelectingEventArgs e)
        {
            // This relies on Page_Load having already set uid by the time the data source selects.
            e.Command.Parameters["@uid"].Value = uid;
        }
    }
}
