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

		public DateTime now = DateTime.Now;

		protected void Page_Load(object sender, EventArgs e)
		{
			this.uid = UserHelper.GetUserId;
			bool flag = !this.Page.IsPostBack;
			if (flag)
			{
				this.Bind();
			}
		}

		public void Bind()
		{
			string text = "  select top 200 id, \r\n        begintime, \r\n        endtime, \r\n       roomname , \r\n       numbers, \r\ncontactname,\r\n       intro  from book_booklist where\r\n        userid=" + this.uid.ToString() + " and  process in (1,3,5)   ";
			bool @checked = this.cb_hiddlepast.Checked;
			if (@checked)
			{
				text += "  and DATEDIFF(day,GETDATE(),begintime)>=0   ";
			}
			text += " order by id desc";
			this.lv_lists.DataSource = DBHelper.Instance.ExeDataSet(text);
			this.lv_lists.DataBind();
		}

		protected void lv_lists_ItemDataBound(object sender, ListViewItemEventArgs e)
		{
			bool flag = e.Item.ItemType == ListViewItemType.DataItem;
			if (flag)
			{
				DataRowView dataRowView = e.Item.DataItem as DataRowView;
				string text = dataRowView["endtime"].ToString();
				PlaceHolder placeHolder = e.Item.FindControl("ph_yanchang") as PlaceHolder;
				PlaceHolder placeHolder2 = e.Item.FindControl("ph_end") as PlaceHolder;
				placeHolder.Visible = this.ShowYanChang(text);
				placeHolder2.Visible = this.ShowEnd(text);
			}
		}

		protected void lv_lists_PagePropertiesChanging(object sender, PagePropertiesChangingEventArgs e)
		{
			this.DataPager1.SetPageProperties(e.StartRowIndex, e.MaximumRows, false);
			this.Bind();
		}

		protected void cb_hiddlepast_CheckedChanged(object sender, EventArgs e)
		{
			this.Bind();
		}

		public bool ShowYanChang(object _endtime)
		{
			DateTime dateTime = DateTime.Parse(_endtime.ToString());
			DateTime dateTime2 = dateTime.AddMinutes(-20.0);
			DateTime dateTime3 = dateTime.AddMinutes(20.0);
			bool flag = dateTime2 < this.now && this.now < dateTime3;
			return flag;
		}

		public bool ShowEnd(object _endtime)
		{
			string value = _endtime.ToString();
			DateTime d = DateTime.Parse(value);
			bool flag = this.now < d;
			return flag;
		}
	}
}
