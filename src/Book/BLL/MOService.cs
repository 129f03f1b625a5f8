/*
 * Decides whether a room is free for a new or moved booking, and sends calendar invitations by
 * e-mail. The booking rows for a room come from book_booklist in two parts: one-off rows, and rows
 * that carry a recurrence rule. GetOutlookCalendarExt expands each rule into occurrences so that
 * ValidDateIsOk can test a slot against concrete intervals. IsRoomFree and IsRoomFree2 compare an
 * old slot with a new one and pass to ValidDateIsOk only the part of the new slot the booking does
 * not already hold.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Text;
using System.Net.Mail;
using System.Net;
using System.Net.Mime;
using DayPilot.Web.Ui.Recurrence;
namespace Book.BLL
{
    public class MOService
    {
        /// <summary>
        /// Returns false at the first row that overlaps [dtstart, dtend), and true otherwise,
        /// including for an empty table. Only rows whose begintime falls on dtstart's calendar day
        /// are checked. A booking that begins the day before is therefore not checked, and a slot
        /// that crosses midnight is tested only against bookings that begin on its first day.
        /// </summary>
        public static bool ValidDateIsOk(DateTime dtstart, DateTime dtend, DataTable dt)
        {
            DataView dv = new DataView(dt);
            // Keeps rows from midnight of dtstart's date up to the next midnight, using DataView
            // date literals. The filtered copy replaces only the local dt, so the caller's table
            // is not changed.
            dv.RowFilter = "begintime>=#" + dtstart.ToString("yyyy-MM-dd") + "# " + "and begintime<#" + dtstart.AddDays(1).ToString("yyyy-MM-dd") + "#";
            dt = dv.ToTable();
            if (dt != null)
            {
                bool ok = true;
                foreach (DataRow dr in dt.Rows)
                {
                    // Intervals are half-open, so touching ends do not clash. Against a booking
                    // from 10:00 to 11:00, a slot from 11:00 to 12:00 passes and a slot from 10:30
                    // to 11:30 fails.
                    if (dtstart >= Convert.ToDateTime(dr["endtime"]) || dtend <= Convert.ToDateTime(dr["begintime"]))
                    {
                        ok = true;
                    }
                    else
                    {
                        return false;
                    }
                }
                return ok;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Treats the move as staying in the same room.
        /// </summary>
        public static bool IsRoomFree(DateTime oStart, DateTime oEnd, DateTime nStart, DateTime nEnd, DataTable datatable)
        {
            return IsRoomFree(oStart, oEnd, nStart, nEnd, datatable, false);
        }
        /// <summary>
        /// Checks a move from [oStart, oEnd) to [nStart, nEnd) in the same room; only the part of
        /// the new slot outside the old one is tested against other bookings. A room change tests
        /// the whole new slot, since none of it is held in the target room.
        /// </summary>
        public static bool IsRoomFree(DateTime oStart, DateTime oEnd, DateTime nStart, DateTime nEnd, DataTable datatable, bool isRoomChange)
        {
            if (isRoomChange)
            {
                return ValidDateIsOk(nStart, nEnd, datatable);
            }
            //三、时间段全在已有时间段之前，增加
            if (nEnd <= oStart)
            {
                return ValidDateIsOk(nStart, nEnd, datatable);
            }
            //四、时间段全在已有时间段之后，增加
            else if (nStart >= oEnd)
            {
                return ValidDateIsOk(nStart, nEnd, datatable);
            }
            //五、时间段前部分在已有时间段之中
            else if (nEnd >= oStart && nEnd <= oEnd && nStart <= oStart)
            {
                // The new slot starts earlier and ends inside the old one. With old 9:00 to 11:00
                // and new 8:00 to 10:00, only 8:00 to 9:00 is tested, so the booking's own row
                // cannot count as a clash.
                return ValidDateIsOk(nStart, oStart, datatable);
            }
            //六、其他情况部分在已有时间段之中
            else if (nStart >= oStart && nStart <= oEnd && nEnd >= oEnd)
            {
                // The mirror case: with old 9:00 to 11:00 and new 10:00 to 12:00, only 11:00 to
                // 12:00 is tested, and the day filter in ValidDateIsOk then uses oEnd's date.
                return ValidDateIsOk(oEnd, nEnd, datatable);
            }
            //一、时间段在已有时间段的内部
            else if (nStart >= oStart && nEnd <= oEnd)
            {
                // The new slot lies inside time the booking already holds, so no lookup is needed.
                return true;
            }
            //二、时间段在已有时间段的外部
            else if (nStart <= oStart && oEnd <= nEnd)
            {
                // Reached only when the new slot starts strictly before the old one and ends
                // strictly after it, because equal starts or ends are taken by the cases above.
                // Both uncovered ends must then be free.
                return ValidDateIsOk(nStart, oStart, datatable) && ValidDateIsOk(oEnd, nEnd, datatable);
            }
            return false;
        }
        /// <summary>
        /// Uses the same cases in the same order as the six-argument IsRoomFree;
        /// ajax_get_available_room2 calls this method.
        /// </summary>
        public static bool IsRoomFree2(DateTime oStart, DateTime oEnd, DateTime nStart, DateTime nEnd, DataTable datatable, bool isRoomChange)
        {
            if (isRoomChange)
            {
                return ValidDateIsOk(nStart, nEnd, datatable);
            }
            //三、时间段全在已有时间段之前，增加
            if (nEnd <= oStart)
            {
                return ValidDateIsOk(nStart, nEnd, datatable);
            }
            //四、时间段全在已有时间段之后，增加
            else if (nStart >= oEnd)
            {
                return ValidDateIsOk(nStart, nEnd, datatable);
            }
            //五、时间段前部分在已有时间段之中
            else if (nEnd >= oStart && nEnd <= oEnd && nStart <= oStart)
            {
                return ValidDateIsOk(nStart, oStart, datatable);
            }
            //六、其他情况部分在已有时间段之中
            else if (nStart >= oStart && nStart <= oEnd && nEnd >= oEnd)
            {
                return ValidDateIsOk(oEnd, nEnd, datatable);
            }
            else if (nStart >= oStart && nEnd <= oEnd)
            {
                return true;
            }
            //二、时间段在已有时间段的外部
            else if (nStart <= oStart && oEnd <= nEnd)
            {
                return ValidDateIsOk(nStart, oStart, datatable) && ValidDateIsOk(oEnd, nEnd, datatable);
            }
            return false;
        }
        public static DataTable GetOutlookCalendar(int catid)
        {
            // Looks up the category's type by its id and passes it on.
            string cattype = DBHelper.Instance.ExeScalar(" select cattype from book_categories where id=" + catid).ToString();
            return GetOutlookCalendar(catid, cattype);
        }
        public static DataTable GetOutlookCalendar(int catid, string cattype)
        {
            // Uses the day before now as the base date, so the next overload covers from two days
            // ago to eight days ahead.
            return GetOutlookCalendar(catid, DateTime.Now.AddDays(-1), cattype);
        }
        public static DataTable GetOutlookCalendar(int catid, DateTime dt, string cattype)
        {
            // The window runs from dt minus one day to dt plus nine days, written in sortable ISO
            // form for the SQL text.
            string strDateFrom = dt.AddDays(-1).ToString("s");
            string strDateTo = dt.AddDays(9).ToString("s");
            string _sql = "";
            string p = "";
            string q = "";
            string r = "";
            // The title column joins the intro with the department, contact name and phone,
            // followed by the booking id in brackets.
            p = @" select 
                    book_booklist.id, 
                    others2,
                    rec, 
                    book_booklist.begintime, 
                    book_booklist.endtime, 
                    book_booklist.intro+'['+book_booklist.contactdept +' '+ contactname+' '+book_booklist.contacttel+',ID'+Convert(nvarchar(20),book_booklist.id)+']' " + " title,\r\n                  userid  ";
            // One-off bookings, those with an empty rec, must lie strictly inside the window. Rows
            // with process 2 or 4 are excluded from both parts.
            q = p + " from book_booklist   where process<>2 and process<>4 and begintime>'" + strDateFrom + "'" + " and endtime<'" + strDateTo + "' and roomid=" + catid + " and  rec='' ";

            // Rows with a recurrence rule are returned whenever they begin before the end of the
            // window, because later occurrences may fall inside it; they are not expanded here.
            r = p + " from book_booklist where  process<>2 and process<>4 and roomid=" + catid + " and begintime<'" + strDateTo + "' " + " and rec <>''   ";

            _sql = q + " union  " + r;

            return DBHelper.Instance.ExeDataSet(_sql).Tables[0];

        }
        /// <summary>
        /// Defaults to a range of seven days.
        /// </summary>
        public static DataTable GetOutlookCalendarExt(int catid, DateTime dtstart, string cattype)
        {
            return GetOutlookCalendarExt(catid, dtstart, dtstart.AddDays(7), cattype);
        }
        public static DataTable GetOutlookCalendarExt(int catid, DateTime dtstart, int day, string cattype)
        {
            return GetOutlookCalendarExt(catid, dtstart, dtstart.AddDays(day), cattype);
        }
        /// <summary>
        /// Fetches the raw rows, then has DayPilot's RecurrenceExpander turn each rec rule into its
        /// occurrences between dtstart and dtend, with the column names passed as strings.
        /// </summary>
        public static DataTable GetOutlookCalendarExt(int catid, DateTime dtstart, DateTime dtend, string cattype)
        {
            DataTable dt = GetOutlookCalendarExt2(catid, dtstart, dtend, cattype);
            return RecurrenceExpander.Expand(dt, "rec", "begintime", "endtime", "id", "Mid", dtstart, dtend);
        }
        /// <summary>
        /// One-off rows only need to begin strictly after dtstart and have no upper bound.
        /// Recurring rows are kept if they begin before the day after dtend, so a rule that starts
        /// on dtend's date is still expanded.
        /// </summary>
        private static DataTable GetOutlookCalendarExt2(int catid, DateTime dtstart, DateTime dtend, string cattype)
        {
            DataTable dt = new DataTable();
            string _sql = "";
            string p = @" select  id, rec, begintime, endtime, 
                      intro AS title, userid, contactname, 
                     contactemail, contactdept, contacttel ,others2 ";
            _sql = p + " from book_booklist   where begintime>'" + dtstart.ToString("s") + "'" + " and roomid=" + catid + " and process<>2 and process<>4 and  rec=''  union  ";

            _sql = _sql + p + " from book_booklist   where   roomid=" + catid + " and process<>2 and process<>4 and  rec<>''  and begintime<'" + dtend.AddDays(1).ToString("s") + "'";

            SqlDataAdapter sda = new SqlDataAdapter(_sql, Helper.GetCon("connectionstring"));
            sda.Fill(dt);
            return dt;
        }
        /// <summary>
        /// Does nothing unless the web.config setting issendmeetingrequest is "1". Otherwise it
        /// attaches the iCalendar text as a text/calendar alternate view whose method matches the
        /// METHOD line: CANCEL when iscancel is set, REQUEST otherwise. The message is sent
        /// synchronously from the configured system address, and SMTP errors propagate to the
        /// caller.
        /// </summary>
        public static void SendMeetingRequest(DateTime startTime, DateTime endTime, string location, string subject, string description, string[] attendees, string guid, bool iscancel, string orgUsername, string orgEmail, bool isSelf, int seq)
        {
            if (Helper.GetWebconfig("issendmeetingrequest") == "1")
            {
                DataTable dtemail = Helper.ReadConfigXml("~/app_data/email.xml");
                string userName = Helper.ReadConfigValue(dtemail, "username").ToString();
                string password = Helper.ReadConfigValue(dtemail, "password").ToString();
                string strSMTP = Helper.ReadConfigValue(dtemail, "smtp").ToString();

                string sysemail = Helper.ReadConfigValue(dtemail, "mail").ToString();
                string sysport = Helper.ReadConfigValue(dtemail, "port").ToString();
                string syssiteName = Helper.ReadConfigValue(dtemail, "organizer").ToString();
                bool isssl = false;
                try
                {
                    // A missing or unreadable isssl value leaves SSL off instead of stopping the
                    // send.
                    isssl = Helper.ReadConfigValue(dtemail, "isssl").ToString() == "1";
                }
                catch
                {

                }
                string sysOrgEmail = sysemail;

                // The organizer name and system address from email.xml are used only when isSelf
                // is set.
                string icsStr = BuildIcsFormatString(startTime, endTime, location, subject, description, attendees, guid, iscancel, orgUsername, orgEmail, syssiteName, sysOrgEmail, isSelf, seq);

                ContentType iCalContentType;
                if (iscancel)
                {
                    iCalContentType = new ContentType("text/calendar; method=CANCEL");
                }
                else
                {
                    iCalContentType = new ContentType("text/calendar; method=REQUEST");
                }
                AlternateView alternateViewIcs = AlternateView.CreateAlternateViewFromString(icsStr, iCalContentType);

                MailMessage message = new MailMessage();
                if (attendees != null)
                {
                    // Entries without "@" are skipped here and in the ATTENDEE lines alike, so the
                    // recipients and the listed attendees match.
                    foreach (string attendee in attendees)
                    {
                        if (attendee.Contains("@"))
                        {
                            message.To.Add(attendee);
                        }
                    }
                }
                message.From = new MailAddress(sysemail);
                message.AlternateViews.Add(alternateViewIcs);
                message.IsBodyHtml = true;
                message.Subject = subject;

                message.Body = "时间:" + startTime.ToString("yyyy-MM-dd HH:mm") + " - " + endTime.ToString("yyyy-MM-dd HH:mm") + ". 位置 " + location + "  " + description;

                // int.Parse throws for a non-numeric port before any mail is sent.
                SmtpClient smtpClient = new SmtpClient(strSMTP, int.Parse(sysport));
                smtpClient.EnableSsl = isssl;

                NetworkCredential credentials = new NetworkCredential(userName, password);
                smtpClient.UseDefaultCredentials = false;
                smtpClient.Credentials = credentials;
                // The message and the client are both disposed after the send, even if it throws.
                using (message)
                using (smtpClient)
                {
                    smtpClient.Send(message);
                }

            }
        }
        /// <summary>
        /// Builds a VCALENDAR with one VEVENT, one ATTENDEE line for each address containing "@",
        /// and a display alarm 15 minutes before the start. UID and SEQUENCE let a calendar client
        /// match a later update or cancellation to the same event, with a higher sequence replacing
        /// the earlier one.
        /// </summary>
        public static string BuildIcsFormatString(DateTime startTime, DateTime endTime, string location, string subject, string description, string[] attendees, string guid, bool iscancel, string orgUsername, string orgEmail, string sysOrganizer, string sysEmail, bool isSelf, int seq)
        {
            // The times are shifted by the web.config timezone hours and then written with a
            // literal Z, so the offset has to convert local time to UTC. With timezone -8, a 14:00
            // start is written as T060000Z.
            int timezone = int.Parse(Helper.GetWebconfig("timezone").ToString());
            startTime = startTime.AddHours(timezone);
            endTime = endTime.AddHours(timezone);

            StringBuilder icalBuilder = new StringBuilder();
            icalBuilder.AppendLine("BEGIN:VCALENDAR");
            icalBuilder.AppendLine("VERSION:2.0");
            if (iscancel)
            {
                icalBuilder.AppendLine("METHOD:CANCEL");
                icalBuilder.AppendLine("STATUS:CANCELLED");
            }
            else
            {
                icalBuilder.AppendLine("METHOD:REQUEST");
            }
            icalBuilder.AppendLine("BEGIN:VEVENT");
            if (attendees != null)
            {
                foreach (string attendee in attendees)
                {
                    if (attendee.Contains("@"))
                    {
                        icalBuilder.AppendLine("ATTENDEE;ROLE=REQ-PARTICIPANT;RSVP=TRUE:mailto:" + attendee);
                    }
                }
            }
            icalBuilder.AppendLine("CLASS:PUBLIC");
            // CREATED and DTSTAMP use the real UTC clock, not the shifted event times.
            icalBuilder.AppendLine(string.Format("CREATED:{0:yyyyMMddTHHmmssZ}", DateTime.UtcNow));
            icalBuilder.AppendLine("DESCRIPTION:" + description);
            icalBuilder.AppendLine(string.Format("DTEND:{0:yyyyMMddTHHmmssZ}", endTime));
            icalBuilder.AppendLine(string.Format("DTSTAMP:{0:yyyyMMddTHHmmssZ}", DateTime.UtcNow));
            icalBuilder.AppendLine(string.Format("DTSTART:{0:yyyyMMddTHHmmssZ}", startTime));

            if (isSelf)
            {
                icalBuilder.AppendLine("ORGANIZER;CN=\"" + sysOrganizer + "\":mailto:" + sysEmail);
            }
            else
            {
                icalBuilder.AppendLine("ORGANIZER;CN=\"" + orgUsername + "\":mailto:" + orgEmail);
            }

            icalBuilder.AppendLine("SEQUENCE:" + seq);
            icalBuilder.AppendLine("UID:" + guid);
            icalBuilder.AppendLine("LOCATION:" + location);
            icalBuilder.AppendLine("SUMMARY;LANGUAGE=en-us:" + subject);

            icalBuilder.AppendLine("BEGIN:VALARM");
            icalBuilder.AppendLine("TRIGGER:-PT15M");
            icalBuilder.AppendLine("ACTION:DISPLAY");
            icalBuilder.AppendLine("DESCRIPTION:Reminder");
            icalBuilder.AppendLine("END:VALARM");

            icalBuilder.AppendLine("END:VEVENT");
            icalBuilder.AppendLine("END:VCALENDAR");

            return icalBuilder.ToString();
        }
        /// <summary>
        /// Builds an empty table named calendar. Its primary key is a read-only, unique,
        /// auto-incrementing Int32 id, followed by string columns for subject, location, dtstart,
        /// dtend, busystatus and instancetype. Start and end are stored as text, so they compare as
        /// strings. Unlike the rest of the class, this is an instance method.
        /// </summary>
        public DataTable CreateDataTable()
        {
            // initialise DataTable  
            DataTable dtCalendar = new DataTable("calendar");
            #region Define a Primary key (id)
            // Add unique DbId column.  
            DataColumn column = new DataColumn();
            column.DataType = System.Type.GetType("System.Int32");
            column.ColumnName = "id";
            // AutoIncrement keeps its default seed of 0 and step of 1, so rows added without an id
            // get 0, 1, 2 and so on.
            column.AutoIncrement = true;
            column.ReadOnly = true;
            column.Unique = true;
            dtCalendar.Columns.Add(column);
            #endregion
            #region subject
            // Add subject column  
            column = new DataColumn();
            column.DataType = System.Type.GetType("System.String");
            column.ColumnName = "subject";
            column.AutoIncrement = false;
            column.Caption = "subject";
            column.ReadOnly = false;
            column.Unique = false;
            dtCalendar.Columns.Add(column);
            #endregion
            #region location//会议地点
            // Add location column  
            column = new DataColumn();
            column.DataType = System.Type.GetType("System.String");
            column.ColumnName = "location";
            column.AutoIncrement = false;
            column.Caption = "location";
            column.ReadOnly = false;
            column.Unique = false;
            dtCalendar.Columns.Add(column);
            #endregion
            #region dtstart
            // Add dtstart column  
            column = new DataColumn();
            column.DataType = System.Type.GetType("System.String");
            column.ColumnName = "dtstart";
            column.AutoIncrement = false;
            column.Caption = "dtstart";
            column.ReadOnly = false;
            column.Unique = false;
            dtCalendar.Columns.Add(column);
            #endregion
            #region dtend
            // Add dtend column  
            column = new DataColumn();
            column.DataType = Type.GetType("System.String");
            column.ColumnName = "dtend";
            column.AutoIncrement = false;
            column.Caption = "dtend";
            column.ReadOnly = false;
            column.Unique = false;
            dtCalendar.Columns.Add(column);
            #endregion
            #region busystatus
            // Add busystatus column  
            column = new DataColumn();
            column.DataType = Type.GetType("System.String");
            column.ColumnName = "busystatus";
            column.AutoIncrement = false;
            column.Caption = "busystatus";
            column.ReadOnly = false;
            column.Unique = false;
            dtCalendar.Columns.Add(column);
            #endregion
            #region instancetype
            // Add instancetype column  
            column = new DataColumn();
            column.DataType = Type.GetType("System.String");
            column.ColumnName = "instancetype";
            column.AutoIncrement = false;
            column.Caption = "instancetype";
            column.ReadOnly = false;
            column.Unique = false;
            dtCalendar.Columns.Add(column);
            #endregion
            // Make the id column the primary key column.  
            DataColumn[] PrimaryKeyColumns = new DataColumn[1];
            PrimaryKeyColumns[0] = dtCalendar.Columns["id"];
            dtCalendar.PrimaryKey = PrimaryKeyColumns;
            return dtCalendar;
        }
    }
}
