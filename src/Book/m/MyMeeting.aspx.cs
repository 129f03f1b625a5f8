/*
 * Lists the signed-in user's meetings in two ListViews: lv_lists shows today's meetings that have
 * not ended, and lv_lists2 shows tomorrow's. Both are rebound on every request, postbacks
 * included.
 */
namespace Book.m
{
	using System;
	using System.CodeDom.Compiler;
	using System.Data;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class MyMeeting : System.Web.UI.Page
	{
		protected ListView lv_lists;

		protected ListView lv_lists2;

		private int uid;

		private string username = "";

		protected void Page_Load(object sender, EventArgs e)
		{
			this.uid = UserHelper.GetUserId;
			this.username = UserHelper.GetLoginName;
			// Doubles single quotes so the name can sit inside the quoted LIKE pattern.
			string safeName = (this.username ?? "").Replace("'", "''");
			// Each of the two tables unions bookings the user owns with bookings whose attend list
			// holds the login name between semicolons. datediff day 0 selects today and 1 selects
			// tomorrow. Only process 1, 3 or 5 rows appear.
			System.Data.DataSet dataSet = DBHelper.Instance.ExeDataSet("\r\n              select * from (\r\n          select id,numbers,intro,begintime,endtime,roomname,contactname  from book_booklist where userid=" + this.uid.ToString() + " and process in (1,3,5) and datediff(day,getdate(), begintime)=0  and endtime>GETDATE()  \r\n   \r\n union \r\n\r\n       select id,numbers,intro,begintime,endtime,roomname,contactname  from book_booklist where  ';'+attend  like '%;" + safeName + ";%' and process in (1,3,5) and datediff(day,getdate(), begintime)=0 \r\nand endtime>GETDATE() \r\n) C ; \r\n\r\n\r\n\r\n\r\n\r\n   select * from (\r\n          select id,numbers,intro,begintime,endtime,roomname,contactname  from book_booklist where userid=" + this.uid.ToString() + " and process in (1,3,5) and datediff(day,getdate(), begintime)=1  and endtime>GETDATE()  \r\n   \r\n union \r\n\r\n       select id,numbers,intro,begintime,endtime,roomname,contactname  from book_booklist where  ';'+attend  like '%;" + safeName + ";%' and process in (1,3,5) and datediff(day,getdate(), begintime)=1 \r\nand endtime>GETDATE() \r\n) C ; \r\n\r\n\r\n            ");
			this.lv_lists.DataSource = dataSet.Tables[0];
			this.lv_lists.DataBind();
			this.lv_lists2.DataSource = dataSet.Tables[1];
			this.lv_lists2.DataBind();
		}
	}
}
