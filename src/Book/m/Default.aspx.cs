/*
 * Serves as the mobile home page. It sends users without a positive id to login.aspx and, on first
 * load, shows a badge counting the user's meetings today that have not ended. GetCount caches that
 * number in Session["c"], and AddBook and EditBook clear it after saving.
 */
namespace Book.m
{
	using System;
	using System.CodeDom.Compiler;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class Default : Page
	{
		private int uid;

		private string username = "";

		protected Literal lt_c2;

		protected void Page_Load(object sender, EventArgs e)
		{
			this.uid = UserHelper.GetUserId;
			this.username = UserHelper.GetLoginName;
			if (this.uid <= 0)
			{
				// Response.Redirect(string) ends the response, so the count is never computed for
				// anonymous users.
				base.Response.Redirect("login.aspx");
			}
			if (!this.Page.IsPostBack)
			{
				object count = this.GetCount();
				string countText = (count == null) ? "" : count.ToString();
				// No badge is shown when the count is zero.
				if (countText != "0")
				{
					this.lt_c2.Text = "   <span class=mui-badge>" + countText + "</span>";
				}
			}
		}

		public object GetCount()
		{
			// Counts bookings starting today that have not yet ended where the user is the owner
			// or appears in attend. UNION drops duplicates, so a booking matching both ways counts
			// once. Prefixing ';' lets '%;name;%' match the first name in a list such as
			// "alice;bob;". Only process 1, 3 or 5 rows count.
			string cmdText = " \r\n  select COUNT(*) from (\r\n          select id  from book_booklist where userid=" + this.uid.ToString() + " and process in (1,3,5) and datediff(day,getdate(), begintime)=0  and endtime>GETDATE()  \r\n   \r\n union \r\n\r\n       select id  from book_booklist where  ';'+attend  like '%;" + (this.username ?? "").Replace("'", "''") + ";%' and process in (1,3,5) and datediff(day,getdate(), begintime)=0 \r\nand endtime>GETDATE() \r\n) C\r\n";
			// The cached value is reused for the whole session until a save sets it to null.
			object count = base.Session["c"];
			if (count == null)
			{
				count = int.Parse(DBHelper.Instance.ExeScalar(cmdText).ToString());
				base.Session["c"] = count;
			}
			return count;
		}
	}
}
