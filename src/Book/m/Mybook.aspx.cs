/*
 * Shows up to 200 of the signed-in user's own bookings, newest id first, with an option to hide
 * past days. Bind builds and runs the query and is called on first load, when the checkbox
 * changes, and when the pager moves. ItemDataBound sets each row's placeholders from ShowYanChang
 * and ShowEnd, both measured against the now field taken when the page object is created.
 */
namespace Book.m
{
	using System;
	using System.CodeDom.Compiler;
	using System.Data;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class Mybook : System.Web.UI.Page
	{
		public int uid;

		protected CheckBox cb_hiddlepast;

		protected ListView lv_lists;

		protected DataPager DataPager1;

		/// <summary>
		/// Captured once per request, so every row compares against the same instant.
		/// </summary>
		public DateTime now = DateTime.Now;

		protected void Page_Load(object sender, EventArgs e)
		{
			this.uid = UserHelper.GetUserId;
			if (!this.Page.IsPostBack)
			{
				this.Bind();
			}
		}

		public void Bind()
		{
			string sql = "  select top 200 id, \r\n        begintime, \r\n        endtime, \r\n       roomname , \r\n       numbers, \r\ncontactname,\r\n       intro  from book_booklist where\r\n        userid=" + this.uid.ToString() + " and  process in (1,3,5)   ";
			if (this.cb_hiddlepast.Checked)
			{
				// DATEDIFF by day >= 0 keeps bookings starting today or later, including today's
				// meetings that have already ended.
				sql += "  and DATEDIFF(day,GETDATE(),begintime)>=0   ";
			}
			sql += " order by id desc";
			this.lv_lists.DataSource = DBHelper.Instance.ExeDataSet(sql);
			this.lv_lists.DataBind();
		}

		protected void lv_lists_ItemDataBound(object sender, ListViewItemEventArgs e)
		{
			if (e.Item.ItemType == ListViewItemType.DataItem)
			{
				DataRowView dataRowView = e.Item.DataItem as DataRowView;
				string endTime = dataRowView["endtime"].ToString();
				PlaceHolder placeHolder = e.Item.FindControl("ph_yanchang") as PlaceHolder;
				PlaceHolder placeHolder2 = e.Item.FindControl("ph_end") as PlaceHolder;
				placeHolder.Visible = this.ShowYanChang(endTime);
				placeHolder2.Visible = this.ShowEnd(endTime);
			}
		}

		protected void lv_lists_PagePropertiesChanging(object sender, PagePropertiesChangingEventArgs e)
		{
			// Passing false stops the pager from rebinding by itself; Bind then rebinds once with
			// the new page.
			this.DataPager1.SetPageProperties(e.StartRowIndex, e.MaximumRows, false);
			this.Bind();
		}

		protected void cb_hiddlepast_CheckedChanged(object sender, EventArgs e)
		{
			this.Bind();
		}

		/// <summary>
		/// True within 20 minutes either side of the end, with both bounds excluded. For an end of
		/// 10:00 it holds from just after 09:40 until just before 10:20.
		/// </summary>
		public bool ShowYanChang(object _endtime)
		{
			DateTime end = DateTime.Parse(_endtime.ToString());
			DateTime from = end.AddMinutes(-20.0);
			DateTime to = end.AddMinutes(20.0);
			return from < this.now && this.now < to;
		}

		public bool ShowEnd(object _endtime)
		{
			return this.now < DateTime.Parse(_endtime.ToString());
		}
	}
}
