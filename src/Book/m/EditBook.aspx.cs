namespace Book.m
{
	using global::Book.BLL;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Data;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class EditBook : System.Web.UI.Page
	{
		public int id;

		protected TextBox txt_title;

		protected TextBox txt_start;

		protected DropDownList ddl_start;

		protected DropDownList ddl_end;

		protected DropDownList ddl_area;

		protected DropDownList ddl_room;

		protected DropDownList ddl_pc;

		protected DropDownList ddl_projector;

		protected RadioButtonList rbl_types;

		protected CheckBoxList cb_other1;

		protected TextBox txt_notice;

		protected TextBox txt_specialrequire;

		protected HiddenField hf_myemail;

		protected TextBox txt_contactname;

		protected TextBox txt_contactdept;

		protected TextBox txt_contacttel;

		protected Button btnsubmit;

		protected Panel pn_hide;

		private string username = "";

		private int uid;

		protected HiddenField hf_guid;

		public string _hf_attend_text = "";

		public string _hf_attend = "";

		public string _hf_aid = "1";

		public string _meetingtype = "";

		public string num = "";

		public string pc_count = "0";

		public string projector_count = "0";

		protected TextBox txt_contactemail;

		protected void Page_Load(object sender, EventArgs e)
		{
			this.id = int.Parse(base.Request.QueryString["id"]);
			this.username = UserHelper.GetUserName;
			this.uid = UserHelper.GetUserId;
			if (!this.Page.IsPostBack)
			{				
				this.pc_count = CategoryHelper.GetTotalPc();
				this.projector_count = CategoryHelper.GetTotalProjector();				
				this.txt_start.Text = DateTime.Now.ToString("yyyy-MM-dd");
				Helper.FillTimes(this.ddl_start);
				Helper.FillTimes(this.ddl_end);
				DataSet dataSet = Helper.Readxml(VarHelper.Other1Xmlpath);
				this.cb_other1.DataSource = dataSet;
				this.cb_other1.DataTextField = "name";
				this.cb_other1.DataValueField = "value";
				this.cb_other1.DataBind();
				DataSet dataSet2 = Helper.Readxml(VarHelper.Other2Xmlpath);
				this.rbl_types.DataSource = dataSet2;
				this.rbl_types.DataTextField = "name";
				this.rbl_types.DataValueField = "value";
				this.rbl_types.DataBind();
				this.ddl_area.DataSource = AreaHelper.GetArea();
				this.ddl_area.DataTextField = "areaname";
				this.ddl_area.DataValueField = "id";
				this.ddl_area.DataBind();
				DataSet bookInfo = Booklisthelper.GetBooklistById(this.id);
				if (bookInfo.Tables[0].Rows.Count <= 0)
				{
					return;
				}
				DataRow dataRow = bookInfo.Tables[0].Rows[0];
				bool flag = int.Parse(dataRow["userid"].ToString()) != this.uid && !RoleHelper.IsAudit;
				if (flag)
				{
					Helper.Result(this, "无权编辑", "default.aspx");
					return;
				}
				string value = dataRow["aid"].ToString();
				this.ddl_area.Items.FindByValue(value).Selected = true;
				this.txt_title.Text = dataRow["intro"].ToString();
				this.num = dataRow["numbers"].ToString();
				this.txt_start.Text = DateTime.Parse(dataRow["bookdate"].ToString()).ToString("yyyy-MM-dd");
				DateTime dateTime = DateTime.Parse(dataRow["begintime"].ToString());
				this.ddl_start.Items.FindByText(dateTime.ToString("HH:mm")).Selected = true;
				DateTime dateTime2 = DateTime.Parse(dataRow["endtime"].ToString());
				this.ddl_end.Items.FindByText(dateTime2.ToString("HH:mm")).Selected = true;
				try
				{
					foreach (KeyValuePair<string, string> keyValuePair in RoomHelper.GetAllRoom("room", value))
					{
						this.ddl_room.Items.Add(new ListItem(keyValuePair.Key, keyValuePair.Value));
					}
					this.ddl_room.Items.FindByValue(dataRow["roomid"].ToString()).Selected = true;
				}
				catch
				{
					this.ddl_room.Items.Add(new ListItem(dataRow["roomname"].ToString(), dataRow["roomid"].ToString()) { Selected = true });
				}
				try
				{
					Dictionary<string, string> allRoom = RoomHelper.GetAllRoom("pc", value);
					this.ddl_pc.Items.Add(new ListItem("==无需笔记本==", "0"));
					foreach (KeyValuePair<string, string> keyValuePair2 in allRoom)
					{
						this.ddl_pc.Items.Add(new ListItem(keyValuePair2.Key, keyValuePair2.Value));
					}
					this.ddl_pc.Items.FindByValue(dataRow["pcid"].ToString()).Selected = true;
				}
				catch
				{
					this.ddl_pc.Items.Add(new ListItem(dataRow["pcname"].ToString(), dataRow["pcid"].ToString()) { Selected = true });
				}
				try
				{
					Dictionary<string, string> allRoom = RoomHelper.GetAllRoom("projector", value);
					this.ddl_projector.Items.Add(new ListItem("==无需投影仪==", "0"));
					foreach (KeyValuePair<string, string> keyValuePair3 in allRoom)
					{
						this.ddl_projector.Items.Add(new ListItem(keyValuePair3.Key, keyValuePair3.Value));
					}
					this.ddl_projector.Items.FindByValue(dataRow["projectorid"].ToString()).Selected = true;
				}
				catch
				{
					this.ddl_projector.Items.Add(new ListItem(dataRow["projectorname"].ToString(), dataRow["projectorid"].ToString()) { Selected = true });
				}
				this.txt_contactname.Text = dataRow["ContactName"].ToString();
				this.txt_contactdept.Text = dataRow["ContactDept"].ToString();
				this.hf_myemail.Value = (this.txt_contactemail.Text = dataRow["ContactEmail"].ToString());
				this.txt_contacttel.Text = dataRow["ContactTel"].ToString();
				this._meetingtype = dataRow["others2"].ToString();
				bool flag2 = dataRow["others2"].ToString().Contains("外");
				if (flag2)
				{
					this.rbl_types.SelectedIndex = 1;
				}
				else
				{
					this.rbl_types.SelectedIndex = 0;
				}
				Helper.SetCheckBoxListText(dataRow["others1"].ToString(), this.cb_other1);
				this.txt_notice.Text = dataRow["notice"].ToString();
				this.txt_specialrequire.Text = dataRow["Specialrequire"].ToString();
				this._hf_attend = dataRow["attend"].ToString();
				this._hf_attend_text = dataRow["attendtext"].ToString();
				this.hf_guid.Value = dataRow["guid"].ToString();
				base.ViewState["userid"] = dataRow["userid"].ToString();
				base.ViewState["oStart"] = dataRow["begintime"].ToString();
				base.ViewState["oEnd"] = dataRow["endtime"].ToString();
				base.ViewState["oRoomid"] = dataRow["roomid"].ToString();
				base.ViewState["oPcid"] = dataRow["pcid"].ToString();
				base.ViewState["oProjectorid"] = dataRow["projectorid"].ToString();
				base.ViewState["cc"] = dataRow["cc"].ToString();
			}
		}

		protected void btnsubmit_Click(object sender, EventArgs e)
		{
			DataSet currentInfo = Booklisthelper.GetBooklistById(this.id);
			if (currentInfo.Tables[0].Rows.Count <= 0)
			{
				return;
			}
			int ownerId = int.Parse(currentInfo.Tables[0].Rows[0]["userid"].ToString());
			if (ownerId != this.uid && !RoleHelper.IsAudit)
			{
				Helper.Result(this, "无权编辑", "default.aspx");
				return;
			}
			string checkBoxListText = Helper.GetCheckBoxListText(this.cb_other1);
			DateTime dateTime = DateTime.Now;
			DateTime dateTime2 = DateTime.Now;
			string value = this.ddl_room.SelectedItem.Value;
			string text = "";
			string value2 = "0";
			string value3 = this.ddl_pc.SelectedItem.Value;
			string text2 = "";
			string value4 = this.ddl_projector.SelectedItem.Value;
			string text3 = "";
			string text4 = base.Request["hf_attend"];
			string text5 = base.Request["hf_attend_text"];
			dateTime = Convert.ToDateTime(this.txt_start.Text + " " + this.ddl_start.SelectedValue);
			dateTime2 = Convert.ToDateTime(this.txt_start.Text + " " + this.ddl_end.SelectedValue);
			if (dateTime >= dateTime2)
			{
				Helper.Result(this, "开始时间必须小于结束时间");
				return;
			}
			string strSQL = string.Concat(new string[]
			{
				"",
				" select areaid, catname from book_categories where id=",
				int.Parse(value).ToString(),
				" ; ",
				" select areaid, catname from book_categories where id=",
				int.Parse(value3).ToString(),
				" ; ",
				" select areaid, catname from book_categories where id=",
				int.Parse(value4).ToString(),
				" ; "
			});
			System.Data.DataSet dataSet = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow dataRow = dataSet.Tables[0].Rows[0];
			text = dataRow["catname"].ToString();
			value2 = dataRow["areaid"].ToString();
			if (value3 != "0")
			{
				text2 = dataSet.Tables[1].Rows[0]["catname"].ToString();
			}
			if (value4 != "0")
			{
				text3 = dataSet.Tables[2].Rows[0]["catname"].ToString();
			}
			strSQL = " select displayname, Tel, Department, email from users_users where uid=" + this.uid.ToString() + " ; ";
			System.Data.DataSet dataSet2 = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow dataRow2 = dataSet2.Tables[0].Rows[0];
			string text6 = dataRow2["email"].ToString();
			string text7 = dataRow2["displayname"].ToString();
			string text8 = dataRow2["Department"].ToString();
			string text9 = dataRow2["Tel"].ToString();
			string text10 = "";
			string text11 = "";
			string text12 = "";
			string text13 = "";
			string text14 = "";
			text10 = Helper.GetCheckBoxListValue(this.cb_other1);
			text11 = Helper.GetWebconfig("alwaysentto");
			bool flag4 = Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1";
			if (flag4)
			{
				bool flag5 = text4.Contains(";");
				if (flag5)
				{
					string[] array = text4.Split(new char[]
					{
						';'
					});
					strSQL = " select  email from users_users where   username in (";
					string[] array2 = array;
					for (int i = 0; i < array2.Length; i++)
					{
						string text15 = array2[i];
						bool flag6 = text15 != "";
						if (flag6)
						{
							strSQL = strSQL + " '" + text15.Replace("'", "''") + "', ";
						}
					}
					strSQL += " '-1' ) ";
					System.Data.DataSet dataSet3 = DBHelper.Instance.ExeDataSet(strSQL);
					foreach (System.Data.DataRow dataRow3 in dataSet3.Tables[0].Rows)
					{
						text12 = text12 + ((dataRow3["email"] == null) ? null : dataRow3["email"].ToString()) + ";";
					}
				}
			}
			text13 = Helper.FormatEmail(text6 + ";" + text12 + ";" + this.txt_notice.Text);
			bool flag7 = Helper.GetWebconfig("issendmail") == "1";
			if (flag7)
			{
				text14 = text13 + ";" + text11 + ";" + text10;
			}
			bool flag8 = Helper.GetWebconfig("issendmeetingrequest") == "1";
			if (flag8)
			{
				text14 = text13;
			}
			bool flag9 = this.uid == ownerId;
			int process;
			if (flag9)
			{
				process = 3;
			}
			else
			{
				process = 5;
			}
			string strGuid = this.hf_guid.Value;
			int num = int.Parse(DBHelper.Instance.ExeScalar(" select seq from book_booklist where id=" + this.id.ToString()).ToString()) + 5;
			Booklisthelper.UpdateBooklist(this.id, this.username, DateTime.Now, DateTime.Parse(this.txt_start.Text), dateTime, dateTime2, text7, text8, text9, text6, base.Request["total"], this.txt_title.Text, text, value, text2, value3, text3, value4, checkBoxListText, base.Request["meetingtype"], text4, text5, this.txt_notice.Text, this.txt_specialrequire.Text, text13, process, value2, num);
			string s = this.id.ToString();
			string body = "";
			bool flag10 = Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1";
			if (flag10)
			{
				body = MailHelper.GetMailContent(int.Parse(s.ToString()));
			}
			bool flag11 = Helper.IsSendmail && text14 != "";
			if (flag11)
			{
				string subject = "[Update BookID:" + this.id.ToString() + "]" + text7 + "更新了会议室 " + text;
				Helper.Sendmail(text14, subject, body);
			}
			bool flag12 = Helper.GetWebconfig("issendmeetingrequest") == "1";
			if (flag12)
			{
				string text18 = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();
				try
				{
					string text19 = this.hf_myemail.Value == "" ? text12 : text12.Replace(this.hf_myemail.Value, "");
					bool flag13 = text19.Contains("@");
					if (flag13)
					{
						MailHelper.SendMeetingRequest(dateTime, dateTime2, text, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), text19.Replace(";", ",").Split(new char[]
						{
							','
						}), strGuid, false, text7, this.hf_myemail.Value, false, num);
					}
					bool flag14 = this.hf_myemail.Value.Contains("@");
					if (flag14)
					{
						MailHelper.SendMeetingRequest(dateTime, dateTime2, text, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), this.hf_myemail.Value.Split(new char[]
						{
							','
						}), strGuid, false, text7, text18, true, num);
					}
				}
				catch (Exception ex)
				{
					base.Response.Write(ex.ToString());
				}
				string subject2 = "[Update BookID:" + this.id.ToString() + "]" + text7 + "更新了会议室 " + text;
				Helper.Sendmail(text10 + ";" + text11, subject2, body);
			}
			base.Session["c"] = null;
			Helper.Result(this, "预定成功", "Mybook.aspx");
		}
	}
}
