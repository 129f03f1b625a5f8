using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.OleDb;
using Book;
using DayPilot.Web.Ui;

namespace Book.Book
{
    public partial class Book : System.Web.UI.MasterPage
    {

        public string apppath = AppHelper.GetAppPath();
        protected void Page_Load(object sender, EventArgs e)
        {
            CopyRight.Check(Page);
            if (UserHelper.GetUserId > 0)
            {
                lbluser.Text = " <li><a  href='javascript:(void(0));' onclick=\"openprofile()\"  class='u'>" + UserHelper.GetUserName + "</a> </li> <li> <a  class='u' href='../logout.aspx'>退出</a> </li> ";
            }
            else
            {
                Response.Redirect("../login.aspx");
            }

            if (RoleHelper.IsAdmin)
            {
                pn3.Visible = true;
                ph_admin.Visible = true;
            }
            else
            {
                pn3.Visible = false;
                ph_admin.Visible = false;
            }



        }
        public string GetCss(string url)
        {
            // With apppath "/x/" and "mybook.aspx", this tests whether the current path starts
            // with "/x/book/mybook.aspx", ignoring case; a match returns "active", anything else
            // returns "".
            url = apppath + "book/" + url;
            if (Request.CurrentExecutionFilePath.StartsWith(url, StringComparison.OrdinalIgnoreCase))
            {
                return "active";
            }
            return "";
        }

    }
}
