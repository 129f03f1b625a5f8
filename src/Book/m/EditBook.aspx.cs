/*
 * Lets the owner of a booking, or a user with the audit role, change it. On first load Page_Load
 * reads the booking named by the query-string id, fills the form from it, and stores the original
 * values in ViewState. btnsubmit_Click checks ownership again, resolves the chosen items' names,
 * and updates the row with a raised sequence number. It then sends the same mail and
 * meeting-request notices as AddBook, reusing the booking's stored guid.
 */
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
		/// <summary>
		/// Parsed on every request, so a missing or non-numeric id throws.
		/// </summary>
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

		/// <summary>
		/// These public strings are read by the markup and are filled from the booking on first
		/// load only.
		/// </summary>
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
				this.cb_other1.DataSource = Helper.Readxml(VarHelper.Other1Xmlpath);
				this.cb_other1.DataTextField = "name";
				this.cb_other1.DataValueField = "value";
				this.cb_other1.DataBind();
				this.rbl_types.DataSource = Helper.Readxml(VarHelper.Other2Xmlpath);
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
					// If no booking has this id, the form keeps its defaults.
					return;
				}
				DataRow dataRow = bookInfo.Tables[0].Rows[0];
				// Only the booking's owner or a user with the audit role may continue.
				if (int.Parse(dataRow["userid"].ToString()) != this.uid && !RoleHelper.IsAudit)
				{
					Helper.Result(this, "无权编辑", "default.aspx");
					return;
				}
				string areaId = dataRow["aid"].ToString();
				this.ddl_area.Items.FindByValue(areaId).Selected = true;
				this.txt_title.Text = dataRow["intro"].ToString();
				this.num = dataRow["numbers"].ToString();
				this.txt_start.Text = DateTime.Parse(dataRow["bookdate"].ToString()).ToString("yyyy-MM-dd");
				DateTime start = DateTime.Parse(dataRow["begintime"].ToString());
				// Times are matched by their HH:mm text, so a stored time must equal one of the
				// FillTimes entries.
				this.ddl_start.Items.FindByText(start.ToString("HH:mm")).Selected = true;
				DateTime end = DateTime.Parse(dataRow["endtime"].ToString());
				this.ddl_end.Items.FindByText(end.ToString("HH:mm")).Selected = true;
				// If the area's list cannot be loaded or no longer holds the booked room,
				// FindByValue returns null. The catch then adds the stored name and id as a
				// selected item, so the form still shows the original choice.
				try
				{
					foreach (KeyValuePair<string, string> keyValuePair in RoomHelper.GetAllRoom("room", areaId))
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
					Dictionary<string, string> allRoom = RoomHelper.GetAllRoom("pc", areaId);
					// The "0" entry is added first, so "none" is offered even when the booking had
					// no laptop. The projector list below works the same way.
					this.ddl_pc.Items.Add(new ListItem("==无需笔记本==", "0"));
					foreach (KeyValuePair<string, string> keyValuePair in allRoom)
					{
						this.ddl_pc.Items.Add(new ListItem(keyValuePair.Key, keyValuePair.Value));
					}
					this.ddl_pc.Items.FindByValue(dataRow["pcid"].ToString()).Selected = true;
				}
				catch
				{
					this.ddl_pc.Items.Add(new ListItem(dataRow["pcname"].ToString(), dataRow["pcid"].ToString()) { Selected = true });
				}
				try
				{
					Dictionary<string, string> allRoom = RoomHelper.GetAllRoom("projector", areaId);
					this.ddl_projector.Items.Add(new ListItem("==无需投影仪==", "0"));
					foreach (KeyValuePair<string, string> keyValuePair in allRoom)
					{
						this.ddl_projector.Items.Add(new ListItem(keyValuePair.Key, keyValuePair.Value));
					}
					this.ddl_projector.Items.FindByValue(dataRow["projectorid"].ToString()).Selected = true;
				}
				catch
				{
					this.ddl_projector.Items.Add(new ListItem(dataRow["projectorname"].ToString(), dataRow["projectorid"].ToString()) { Selected = true });
				}
				this.txt_contactname.Text = dataRow["ContactName"].ToString();
				this.txt_contactdept.Text = dataRow["ContactDept"].ToString();
				// hf_myemail keeps the booking's stored contact email, not the editor's own
				// address.
				this.hf_myemail.Value = (this.txt_contactemail.Text = dataRow["ContactEmail"].ToString());
				this.txt_contacttel.Text = dataRow["ContactTel"].ToString();
				this._meetingtype = dataRow["others2"].ToString();
				// Selects the second meeting type when the stored others2 contains that character,
				// and the first otherwise.
				if (dataRow["others2"].ToString().Contains("外"))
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
				// The original owner, times, item ids and cc are kept in ViewState so they survive
				// the postback.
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
			// Ownership is checked again against the stored row, because the page-load check runs
			// only on the first request.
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
			DateTime start = DateTime.Now;
			DateTime end = DateTime.Now;
			// Here the item ids come from the server dropdowns, where "0" means none.
			string roomId = this.ddl_room.SelectedItem.Value;
			string roomName = "";
			string areaId = "0";
			string pcId = this.ddl_pc.SelectedItem.Value;
			string pcName = "";
			string projectorId = this.ddl_projector.SelectedItem.Value;
			string projectorName = "";
			string attend = base.Request["hf_attend"];
			string attendText = base.Request["hf_attend_text"];
			start = Convert.ToDateTime(this.txt_start.Text + " " + this.ddl_start.SelectedValue);
			end = Convert.ToDateTime(this.txt_start.Text + " " + this.ddl_end.SelectedValue);
			if (start >= end)
			{
				Helper.Result(this, "开始时间必须小于结束时间");
				return;
			}
			// Same three-table lookup as AddBook: room, laptop, projector in that order.
			string strSQL = " select areaid, catname from book_categories where id=" + int.Parse(roomId).ToString() + " ; "
				+ " select areaid, catname from book_categories where id=" + int.Parse(pcId).ToString() + " ; "
				+ " select areaid, catname from book_categories where id=" + int.Parse(projectorId).ToString() + " ; ";
			System.Data.DataSet dataSet = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow roomRow = dataSet.Tables[0].Rows[0];
			roomName = roomRow["catname"].ToString();
			areaId = roomRow["areaid"].ToString();
			if (pcId != "0")
			{
				pcName = dataSet.Tables[1].Rows[0]["catname"].ToString();
			}
			if (projectorId != "0")
			{
				projectorName = dataSet.Tables[2].Rows[0]["catname"].ToString();
			}
			// The current user's record supplies the contact fields, so an auditor editing someone
			// else's booking becomes its contact.
			strSQL = " select displayname, Tel, Department, email from users_users where uid=" + this.uid.ToString() + " ; ";
			System.Data.DataSet userSet = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow userRow = userSet.Tables[0].Rows[0];
			string contactEmail = userRow["email"].ToString();
			string contactName = userRow["displayname"].ToString();
			string department = userRow["Department"].ToString();
			string tel = userRow["Tel"].ToString();
			string serviceEmails = "";
			string alwaysSendTo = "";
			string attendEmails = "";
			string cc = "";
			string mailTo = "";
			serviceEmails = Helper.GetCheckBoxListValue(this.cb_other1);
			alwaysSendTo = Helper.GetWebconfig("alwaysentto");
			if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				if (attend.Contains(";"))
				{
					string[] attendees = attend.Split(';');
					strSQL = " select  email from users_users where   username in (";
					foreach (string attendee in attendees)
					{
						if (attendee != "")
						{
							strSQL = strSQL + " '" + attendee.Replace("'", "''") + "', ";
						}
					}
					strSQL += " '-1' ) ";
					System.Data.DataSet attendSet = DBHelper.Instance.ExeDataSet(strSQL);
					foreach (System.Data.DataRow emailRow in attendSet.Tables[0].Rows)
					{
						attendEmails = attendEmails + emailRow["email"] + ";";
					}
				}
			}
			cc = Helper.FormatEmail(contactEmail + ";" + attendEmails + ";" + this.txt_notice.Text);
			if (Helper.GetWebconfig("issendmail") == "1")
			{
				mailTo = cc + ";" + alwaysSendTo + ";" + serviceEmails;
			}
			if (Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				mailTo = cc;
			}
			int process;
			// The process value records whether the owner or another user made the change.
			if (this.uid == ownerId)
			{
				process = (int)BookProcess.UserUpdate;
			}
			else
			{
				process = (int)BookProcess.AdminUpdate;
			}
			// The guid filled on first load, so the requests carry the same identifier as the
			// original booking.
			string strGuid = this.hf_guid.Value;
			// Reads the stored sequence and adds 5, so 0 becomes 5. The new value is saved in the
			// row and passed to both meeting requests.
			int seq = int.Parse(DBHelper.Instance.ExeScalar(" select seq from book_booklist where id=" + this.id.ToString()).ToString()) + 5;
			Booklisthelper.UpdateBooklist(this.id, this.username, DateTime.Now, DateTime.Parse(this.txt_start.Text), start, end, contactName, department, tel, contactEmail, base.Request["total"], this.txt_title.Text, roomName, roomId, pcName, pcId, projectorName, projectorId, checkBoxListText, base.Request["meetingtype"], attend, attendText, this.txt_notice.Text, this.txt_specialrequire.Text, cc, process, areaId, seq);
			string body = "";
			if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				body = MailHelper.GetMailContent(this.id);
			}
			if (Helper.IsSendmail && mailTo != "")
			{
				string subject = "[Update BookID:" + this.id.ToString() + "]" + contactName + "更新了会议室 " + roomName;
				Helper.Sendmail(mailTo, subject, body);
			}
			if (Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				string fromMail = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();
				try
				{
					// Compares against hf_myemail, which holds the booking's stored contact email
					// rather than contactEmail read above.
					string attendTo = this.hf_myemail.Value == "" ? attendEmails : attendEmails.Replace(this.hf_myemail.Value, "");
					if (attendTo.Contains("@"))
					{
						MailHelper.SendMeetingRequest(start, end, roomName, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), attendTo.Replace(";", ",").Split(','), strGuid, false, contactName, this.hf_myemail.Value, false, seq);
					}
					if (this.hf_myemail.Value.Contains("@"))
					{
						MailHelper.SendMeetingRequest(start, end, roomName, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), this.hf_myemail.Value.Split(','), strGuid, false, contactName, fromMail, true, seq);
					}
				}
				catch (Exception ex)
				{
					base.Response.Write(ex.ToString());
				}
				string subject2 = "[Update BookID:" + this.id.ToString() + "]" + contactName + "更新了会议室 " + roomName;
				Helper.Sendmail(serviceEmails + ";" + alwaysSendTo, subject2, body);
			}
			// Clears the cached badge count, as AddBook does.
			base.Session["c"] = null;
			Helper.Result(this, "预定成功", "Mybook.aspx");
		}
	}
}
