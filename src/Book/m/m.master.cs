/*
 * Master page for the mobile pages. Its Page_Load sends any request whose user id is not positive
 * to login.aspx.
 */
namespace Book.m
{
	using Book;
	using System;
	using System.CodeDom.Compiler;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class m : System.Web.UI.MasterPage
	{
		protected HtmlForm form1;

		protected ContentPlaceHolder ContentPlaceHolder1;

		protected void Page_Load(object sender, EventArgs e)
		{
			if (UserHelper.GetUserId <= 0)
			{
				base.Response.Redirect("login.aspx");
			}
		}
	}
}
