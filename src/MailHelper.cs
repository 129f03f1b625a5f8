/*
 * GetMailContent reads the first row for the booking and writes one HTML table row for each field,
 * label in the first cell and value in the second. SendMeetingRequest passes its arguments
 * unchanged to MOService.
 */
using System;
using System.Data;
using System.Text;
using System.Web;
using Book.BLL;

public class MailHelper
{
    /// <summary>
    /// HTML body of the mails about booking id.
    /// </summary>
    public static string GetMailContent(int id)
    {
        DataTable dt = Booklisthelper.GetBooklistById(id).Tables[0];
        // An unknown id gives "".
        if (dt.Rows.Count == 0)
        {
            return "";
        }
        DataRow dr = dt.Rows[0];
        // Each pair is a label and a column name, shown in this order. Every column must be in the
        // query result, or the DataRow indexer throws.
        string[,] fields = {
            { "会议主题", "intro" }, { "会议室", "roomname" }, { "开始时间", "begintime" }, { "结束时间", "endtime" },
            { "电脑", "pcname" }, { "投影仪", "projectorname" }, { "服务", "others1" }, { "会议类型", "others2" },
            { "参会人员", "attendtext" }, { "人数", "numbers" }, { "特殊要求", "specialrequire" },
            { "联系人", "contactname" }, { "部门", "contactdept" }, { "电话", "contacttel" }, { "邮件", "contactemail" },
            { "预定人", "username" } };
        StringBuilder sb = new StringBuilder("<table border=1 cellspacing=0 cellpadding=4>");
        for (int i = 0; i < fields.GetLength(0); i++)
        {
            object o = dr[fields[i, 1]];
            // Dates are shown to the minute. A NULL column gives "" through DBNull's ToString, so
            // its cell is empty.
            string v = o is DateTime ? ((DateTime)o).ToString("yyyy-MM-dd HH:mm") : o.ToString();
            // Only the values are HTML-encoded; the labels are fixed text written as they are.
            sb.Append("<tr><td>" + fields[i, 0] + "</td><td>" + HttpUtility.HtmlEncode(v) + "</td></tr>");
        }
        sb.Append("</table>");
        return sb.ToString();
    }

    public static void SendMeetingRequest(DateTime startTime, DateTime endTime, string location, string subject, string description, string[] attendees, string guid, bool iscancel, string orgUsername, string orgEmail, bool isSelf, int seq)
    {
        Book.BLL.MOService.SendMeetingRequest(startTime, endTime, location, subject, description, attendees, guid, iscancel, orgUsername, orgEmail, isSelf, seq);
    }
}
