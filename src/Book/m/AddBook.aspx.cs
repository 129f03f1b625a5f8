namespace Book.m
{
	using global::Book.BLL;
	using System;
	using System.CodeDom.Compiler;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

	public class AddBook : System.Web.UI.Page
	{
		protected TextBox txt_title;

		protected TextBox txt_start;

		protected DropDownList ddl_start;

		protected DropDownList ddl_end;

		protected DropDownList ddl_area;

		protected RadioButtonList rbl_types;

		protected CheckBoxList cb_other1;

		protected TextBox txt_notice;

		protected TextBox txt_specialrequire;

		protected Button btnsubmit;

		protected Panel pn_hide;

		private string username = "";

		private int uid;

		protected TextBox txt_contactname;

		protected TextBox txt_contactdept;

		protected TextBox txt_contacttel;

		protected TextBox txt_contactemail;

		protected HiddenField hf_myemail;

		public string pc_count = "0";

		public string projector_count = "0";

		protected void Page_Load(object sender, EventArgs e)
		{
			this.username = UserHelper.GetUserName;
			this.uid = UserHelper.GetUserId;
			if (!base.Page.IsPostBack)
			{
				this.pc_count = CategoryHelper.GetTotalPc();
				this.projector_count = CategoryHelper.GetTotalProjector();
				this.txt_start.Text = DateTime.Now.ToString("yyyy-MM-dd");
				Helper.FillTimes(this.ddl_start);
				Helper.FillTimes(this.ddl_end);
				AreaHelper.InitArea(this.ddl_area, this.uid);
				System.Data.DataSet dataSet = Helper.Readxml(VarHelper.Other1Xmlpath);
				this.cb_other1.DataSource = dataSet;
				this.cb_other1.DataTextField = "name";
				this.cb_other1.DataValueField = "value";
				this.cb_other1.DataBind();
				System.Data.DataSet dataSet2 = Helper.Readxml(VarHelper.Other2Xmlpath);
				this.rbl_types.DataSource = dataSet2;
				this.rbl_types.DataTextField = "name";
				this.rbl_types.DataValueField = "value";
				this.rbl_types.DataBind();
				this.rbl_types.SelectedIndex = 0;
				try
				{
					this.ddl_start.SelectedIndex = -1;
					this.ddl_end.SelectedIndex = -1;
					this.ddl_start.Items.FindByText(DateTime.Now.ToString("HH") + ":00").Selected = true;
					this.ddl_end.Items.FindByText(DateTime.Now.AddHours(1.0).ToString("HH") + ":00").Selected = true;
				}
				catch
				{
				}
			}
		}

		protected void btnsubmit_Click(object sender, EventArgs e)
		{
			string checkBoxListText = Helper.GetCheckBoxListText(this.cb_other1);
			DateTime dateTime = DateTime.Now;
			DateTime dateTime2 = DateTime.Now;
			string text = this.ddl_area.SelectedItem.Value;
			string text2 = base.Request["ddl_room"];
			string text4 = base.Request["ddl_pc"];
			string text5 = "";
			string text6 = base.Request["ddl_projector"];
			string text7 = "";
			string text8 = base.Request["hf_attend"];
			string text9 = base.Request["hf_attend_text"];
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
				int.Parse(text2).ToString(),
				" ; ",
				" select areaid, catname from book_categories where id=",
				int.Parse(text4).ToString(),
				" ; ",
				" select areaid, catname from book_categories where id=",
				int.Parse(text6).ToString(),
				" ; "
			});
			System.Data.DataSet dataSet = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow dataRow = dataSet.Tables[0].Rows[0];
			string displayName = dataRow["catname"].ToString();
			text = dataRow["areaid"].ToString();
			if (text4 != "0")
			{
				text5 = dataSet.Tables[1].Rows[0]["catname"].ToString();
			}
			if (text6 != "0")
			{
				text7 = dataSet.Tables[2].Rows[0]["catname"].ToString();
			}
			if (!global::MOService.isFree(dateTime, dateTime2, "room", text2))
			{
				Helper.Result(this, "会议室冲突");
				return;
			}
			if (text4 != "0" && !global::MOService.isFree(dateTime, dateTime2, "pc", text4))
			{
				Helper.Result(this, "笔记本冲突");
				return;
			}
			if (text6 != "0" && !global::MOService.isFree(dateTime, dateTime2, "projector", text6))
			{
				Helper.Result(this, "投影仪冲突");
				return;
			}
			strSQL = " select displayname, Tel, Department, email from users_users where uid=" + this.uid.ToString() + " ; ";
			dataSet = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow dataRow2 = dataSet.Tables[0].Rows[0];
			string contactEmail = dataRow2["email"].ToString();
			this.hf_myemail.Value = contactEmail;
			string contactName = dataRow2["displayname"].ToString();
			string department = dataRow2["Department"].ToString();
			string tel = dataRow2["Tel"].ToString();
			string text10 = "";
			string text11 = "";
			string text12 = "";
			string text13 = "";
			string text14 = "";
			text10 = Helper.GetCheckBoxListValue(this.cb_other1);
			text11 = Helper.GetWebconfig("alwaysentto");
			if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				if (text8.Contains(";"))
				{
					string[] array = text8.Split(new char[]
					{
						';'
					});
					strSQL = " select  email from users_users where   username in (";
					string[] array2 = array;
					for (int i = 0; i < array2.Length; i++)
					{
						string text15 = array2[i];
						if (text15 != "")
						{
							strSQL = strSQL + " '" + text15.Replace("'", "''") + "', ";
						}
					}
					strSQL += " '-1' ) ";
					System.Data.DataSet dataSet2 = DBHelper.Instance.ExeDataSet(strSQL);
					foreach (System.Data.DataRow dataRow3 in dataSet2.Tables[0].Rows)
					{
						text12 = text12 + ((dataRow3["email"] == null) ? null : dataRow3["email"].ToString()) + ";";
					}
				}
			}
			text13 = Helper.FormatEmail(contactEmail + ";" + text12 + ";" + this.txt_notice.Text);
			if (Helper.GetWebconfig("issendmail") == "1")
			{
				text14 = text13 + ";" + text11 + ";" + text10;
			}
			if (Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				text14 = text13;
			}
			string value = Guid.NewGuid().ToString();
			object obj = Booklisthelper.InsertBooklist(this.username, this.uid, DateTime.Now, DateTime.Parse(this.txt_start.Text), dateTime, dateTime2, contactName, department, tel, contactEmail, base.Request["total"], this.txt_title.Text, displayName, text2, text5, text4, text7, text6, checkBoxListText, base.Request["meetingtype"], text8, text9, this.txt_notice.Text, this.txt_specialrequire.Text, text13, 1, value, text);
			string body = "";
			if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				body = MailHelper.GetMailContent(int.Parse(obj.ToString()));
			}
			if (Helper.IsSendmail && text14 != "")
			{
				string subject = "[New BookID:" + ((obj == null) ? null : obj.ToString()) + "]" + contactName + "添加了会议室 " + displayName;
				Helper.Sendmail(text14, subject, body);
			}
			if (Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				string text16 = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();
				try
				{
					string text17 = this.hf_myemail.Value == "" ? text12 : text12.Replace(this.hf_myemail.Value, "");
					if (text17.Contains("@"))
					{
						MailHelper.SendMeetingRequest(dateTime, dateTime2, displayName, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), text17.Replace(";", ",").Split(new char[]
						{
							','
						}), value, false, contactName, this.hf_myemail.Value, false, 0);
					}
					if (this.hf_myemail.Value.Contains("@"))
					{
						MailHelper.SendMeetingRequest(dateTime, dateTime2, displayName, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), this.hf_myemail.Value.Split(new char[]
						{
							','
						}), value, false, contactName, text16, true, 0);
					}
				}
				catch (Exception ex)
				{
					base.Response.Write(ex.ToString());
				}
				string subject2 = "[New BookID:" + ((obj == null) ? null : obj.ToString()) + "]" + contactName + "添加了会议室 " + displayName;
				Helper.Sendmail(text10 + ";" + text11, subject2, body);
			}
			base.Session["c"] = null;
			Helper.Result(this, "预定成功", "Mybook.aspx");
		}
	}
}
