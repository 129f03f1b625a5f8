/*
 * Books a meeting room for one day, with an optional laptop and projector. On first load,
 * Page_Load fills the date box, the hourly dropdowns, the area list and the option lists. On
 * submit, btnsubmit_Click reads the form and raw posted fields, looks up the chosen items' names,
 * and stops if any chosen item is already taken. It then inserts the booking and sends notices.
 * The web config switches decide whether plain mail, calendar meeting requests or both are sent,
 * and clearing Session["c"] makes Default recount its badge.
 */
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

		/// <summary>
		/// Public so the markup can read them. They are set only on first load, so on postbacks
		/// they keep "0".
		/// </summary>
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
				// Defaults the date to today in yyyy-MM-dd form, which the submit handler later
				// joins with the chosen hour.
				this.txt_start.Text = DateTime.Now.ToString("yyyy-MM-dd");
				Helper.FillTimes(this.ddl_start);
				Helper.FillTimes(this.ddl_end);
				AreaHelper.InitArea(this.ddl_area, this.uid);
				this.cb_other1.DataSource = Helper.Readxml(VarHelper.Other1Xmlpath);
				this.cb_other1.DataTextField = "name";
				this.cb_other1.DataValueField = "value";
				this.cb_other1.DataBind();
				this.rbl_types.DataSource = Helper.Readxml(VarHelper.Other2Xmlpath);
				this.rbl_types.DataTextField = "name";
				this.rbl_types.DataValueField = "value";
				this.rbl_types.DataBind();
				this.rbl_types.SelectedIndex = 0;
				// Preselects the current hour and the next one, so at 14:35 start shows 14:00 and
				// end shows 15:00. FindByText returns null when no item has that text, and the
				// empty catch swallows the resulting exception, leaving the selection cleared.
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
			DateTime start = DateTime.Now;
			DateTime end = DateTime.Now;
			// The room, laptop and projector ids are read from the raw form post by name rather
			// than from server controls. An id of "0" means none was chosen.
			string areaId = this.ddl_area.SelectedItem.Value;
			string roomId = base.Request["ddl_room"];
			string pcId = base.Request["ddl_pc"];
			string pcName = "";
			string projectorId = base.Request["ddl_projector"];
			string projectorName = "";
			string attend = base.Request["hf_attend"];
			string attendText = base.Request["hf_attend_text"];
			// Both times share the single date in txt_start, for example "yyyy-MM-dd" + " " +
			// "09:00", so a booking never spans midnight. Start must be strictly earlier than end;
			// otherwise a message is shown and nothing is saved.
			start = Convert.ToDateTime(this.txt_start.Text + " " + this.ddl_start.SelectedValue);
			end = Convert.ToDateTime(this.txt_start.Text + " " + this.ddl_end.SelectedValue);
			if (start >= end)
			{
				Helper.Result(this, "开始时间必须小于结束时间");
				return;
			}
			// One batch returns three tables in the order room, laptop, projector. int.Parse
			// throws on a non-numeric id. Rows of tables 1 and 2 are read only for non-zero ids.
			string strSQL = " select areaid, catname from book_categories where id=" + int.Parse(roomId).ToString() + " ; "
				+ " select areaid, catname from book_categories where id=" + int.Parse(pcId).ToString() + " ; "
				+ " select areaid, catname from book_categories where id=" + int.Parse(projectorId).ToString() + " ; ";
			System.Data.DataSet dataSet = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow roomRow = dataSet.Tables[0].Rows[0];
			string roomName = roomRow["catname"].ToString();
			// The area comes from the room's own category row and replaces the dropdown's value.
			areaId = roomRow["areaid"].ToString();
			if (pcId != "0")
			{
				pcName = dataSet.Tables[1].Rows[0]["catname"].ToString();
			}
			if (projectorId != "0")
			{
				projectorName = dataSet.Tables[2].Rows[0]["catname"].ToString();
			}
			// Each chosen item is checked in turn. The first clash shows its message and returns
			// before anything is written.
			if (!global::MOService.isFree(start, end, "room", roomId))
			{
				Helper.Result(this, "会议室冲突");
				return;
			}
			if (pcId != "0" && !global::MOService.isFree(start, end, "pc", pcId))
			{
				Helper.Result(this, "笔记本冲突");
				return;
			}
			if (projectorId != "0" && !global::MOService.isFree(start, end, "projector", projectorId))
			{
				Helper.Result(this, "投影仪冲突");
				return;
			}
			// Contact details come from the signed-in user's record, not from the txt_contact
			// boxes.
			strSQL = " select displayname, Tel, Department, email from users_users where uid=" + this.uid.ToString() + " ; ";
			dataSet = DBHelper.Instance.ExeDataSet(strSQL);
			System.Data.DataRow userRow = dataSet.Tables[0].Rows[0];
			string contactEmail = userRow["email"].ToString();
			// Kept so the meeting-request step can separate the booker's address from the
			// attendees' addresses.
			this.hf_myemail.Value = contactEmail;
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
				// hf_attend is a semicolon-separated list of usernames and is resolved only when
				// it contains a semicolon. Empty parts are skipped, quotes are doubled, and the
				// closing '-1' absorbs the last comma, so "a;b;" becomes in ( 'a', 'b', '-1' ).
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
			// cc joins the booker, the attendees and the free-text notice field, normalised by
			// FormatEmail.
			cc = Helper.FormatEmail(contactEmail + ";" + attendEmails + ";" + this.txt_notice.Text);
			if (Helper.GetWebconfig("issendmail") == "1")
			{
				mailTo = cc + ";" + alwaysSendTo + ";" + serviceEmails;
			}
			// When meeting requests are on, mailTo shrinks to cc alone, because the service and
			// always-send-to addresses get their own mail at the end.
			if (Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				mailTo = cc;
			}
			// This guid is stored with the booking and passed to the meeting requests. EditBook
			// later reuses it from hf_guid.
			string guid = Guid.NewGuid().ToString();
			object bookId = Booklisthelper.InsertBooklist(this.username, this.uid, DateTime.Now, DateTime.Parse(this.txt_start.Text), start, end, contactName, department, tel, contactEmail, base.Request["total"], this.txt_title.Text, roomName, roomId, pcName, pcId, projectorName, projectorId, checkBoxListText, base.Request["meetingtype"], attend, attendText, this.txt_notice.Text, this.txt_specialrequire.Text, cc, (int)BookProcess.Normal, guid, areaId);
			string body = "";
			if (Helper.GetWebconfig("issendmail") == "1" || Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				body = MailHelper.GetMailContent(int.Parse(bookId.ToString()));
			}
			if (Helper.IsSendmail && mailTo != "")
			{
				string subject = "[New BookID:" + bookId + "]" + contactName + "添加了会议室 " + roomName;
				Helper.Sendmail(mailTo, subject, body);
			}
			if (Helper.GetWebconfig("issendmeetingrequest") == "1")
			{
				string fromMail = Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/email.xml"), "mail").ToString();
				try
				{
					// Strips the booker's address from the attendee list by substring replace.
					// Attendees get a request sent as the booker, and the booker gets a separate
					// one sent from the mail address in app_data/email.xml.
					string attendTo = this.hf_myemail.Value == "" ? attendEmails : attendEmails.Replace(this.hf_myemail.Value, "");
					if (attendTo.Contains("@"))
					{
						MailHelper.SendMeetingRequest(start, end, roomName, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), attendTo.Replace(";", ",").Split(','), guid, false, contactName, this.hf_myemail.Value, false, 0);
					}
					if (this.hf_myemail.Value.Contains("@"))
					{
						MailHelper.SendMeetingRequest(start, end, roomName, this.txt_title.Text, this.txt_specialrequire.Text.Replace("\r\n", " "), this.hf_myemail.Value.Split(','), guid, false, contactName, fromMail, true, 0);
					}
				}
				catch (Exception ex)
				{
					// A failure while sending requests is written into the response instead of
					// stopping the handler. The saved booking, the final mail and the redirect
					// still go ahead.
					base.Response.Write(ex.ToString());
				}
				string subject2 = "[New BookID:" + bookId + "]" + contactName + "添加了会议室 " + roomName;
				Helper.Sendmail(serviceEmails + ";" + alwaysSendTo, subject2, body);
			}
			// Drops the badge count cached by Default.GetCount, so it is recomputed on the next
			// visit.
			base.Session["c"] = null;
			Helper.Result(this, "预定成功", "Mybook.aspx");
		}
	}
}
