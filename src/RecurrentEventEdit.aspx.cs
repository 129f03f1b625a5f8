/*
 * Edits a booking in book_booklist that may belong to a recurring series. The Mode property picks
 * one of four cases from the query keys master, id and start. Page_Load loads the target row and
 * the series master, enables the buttons only for users with the repeat role who own the booking
 * or hold an Audit role, and on first load fills the form and _rule. ButtonSave_Click checks
 * rights again through CanModify, then updates the master, updates an existing exception, inserts
 * a new exception linked by masterid, or updates a regular booking. DelSave_Click deletes a whole
 * series. Both handlers close the parent dialog by script.
 */
using System;

using System.Data;

using System.Text;
using System.Web.UI;
using DayPilot.Web.Ui.Recurrence;

public partial class Calendar_RecurrentEventEdit : System.Web.UI.Page
{
    /// <summary>
    /// The rule is set only inside the first-load switch, so on a postback RecurrenceJson reports
    /// NoRepeat.
    /// </summary>
    private RecurrenceRule _rule = RecurrenceRule.NoRepeat;
    public int targetId;
    public int masterId;
    /// <summary>
    /// Set on first load only, to the date one year ahead in yyyy-MM-dd form.
    /// </summary>
    public string nextyear ="";

    public bool iseng = false;
    protected void Page_Load(object sender, System.EventArgs e)
    {
        iseng = LngHelper.IsEn;
        if (!Page.IsPostBack)
        {
            nextyear = DateTime.Now.AddYears(1).ToString("yyyy-MM-dd");
            if (iseng)
            {
                ButtonDel.Text = "Delete Serial";
                 
                ButtonSave.Text = "Save"; 
            } 
            // Without the repeat role, both buttons are disabled and the save button shows a
            // no-right label in the current language.
            if (!UserHelper.IsInRole("repeat"))
            {
                if (iseng)
                {
                    ButtonSave.Text = "No right"; 
                }
                else
                {
                    ButtonSave.Text = "无权预定"; 
                }
                ButtonSave.Enabled = false;
                ButtonDel.Enabled = false;
                 
            }
            string eventid="0";

            // Ownership is checked against the series master when one is given, otherwise against
            // the booking itself. TryParse turns a missing or non-numeric value into 0.
            if (Request.QueryString["master"] != null)
                eventid = Request.QueryString["master"];
            else
                eventid = Request.QueryString["id"];
            int eventidValue;
            int.TryParse(eventid, out eventidValue);
            string owner = DBHelper.Instance.ExeScalar("select userid from book_booklist where id=" + eventidValue.ToString())?.ToString() ?? "";
            // A user who is not the owner needs one of the Audit roles; otherwise both buttons
            // stay disabled.
            if (owner != UserHelper.GetUserId.ToString() && !UserHelper.IsInAnyRoles(BookConst.Audit))
            {
                ButtonSave.Enabled = false;
                ButtonDel.Enabled = false;
            }
        }
        // No-store makes the browser fetch the form again instead of showing a cached copy after
        // an edit.
        Response.Cache.SetNoStore();
        // Convert.ToInt32 gives 0 for a missing key, so a request without id looks up row 0, finds
        // nothing, and leaves modified with default values.
        targetId = Convert.ToInt32(Request.QueryString["id"]);
        masterId = Convert.ToInt32(Request.QueryString["master"]);

        Event modified = new Event();
        Event master = new Event();

        // Both rows are read on every request, postbacks included. When both exist, hf_roomid ends
        // up with the master's room because the master is read second.
        DataTable dtm = DBHelper.Instance.ExeDataSet(" select * from book_booklist where id=" + targetId + ";").Tables[0];
        if (dtm.Rows.Count > 0)
        {
            DataRow rm = dtm.Rows[0];
            modified.id = int.Parse(rm["id"].ToString());
            modified.name = rm["intro"].ToString();
            modified.eventstart = DateTime.Parse(rm["begintime"].ToString());
            modified.eventend = DateTime.Parse(rm["endtime"].ToString());
            modified.recurrence = rm["rec"].ToString();
            hf_roomid.Value = rm["roomid"].ToString();
        }
         
        DataTable dtmaster = DBHelper.Instance.ExeDataSet(" select * from book_booklist where id=" + masterId.ToString()).Tables[0];
         
        if (dtmaster.Rows.Count > 0)
        {
            DataRow row = dtmaster.Rows[0];
            master.id = int.Parse(row["id"].ToString());
            master.name = row["intro"].ToString();
            master.eventstart = DateTime.Parse(row["begintime"].ToString());
            master.eventend = DateTime.Parse(row["endtime"].ToString());
            master.recurrence = row["rec"].ToString();
            hf_roomid.Value = row["roomid"].ToString();
        }
     
         
      
        // The form is filled only on first load, so values the user typed survive the postback
        // into ButtonSave_Click.
        if (!IsPostBack)
            switch (Mode)
            {
                case EventMode.Master:
                    _rule = RecurrenceRule.Decode(master.recurrence);
                    TextBoxStart.Text = master.eventstart.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxEnd.Text = master.eventend.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxName.Text = master.name;
                  
                   
                    ButtonDel.Visible = true;
                    txt_needupdate.Text = "1";
                    break;
                // A new exception starts at the clicked occurrence and keeps the master's length;
                // for example, a master from 09:00 to 10:30 and an occurrence at 14:00 give 14:00
                // to 15:30.
                case EventMode.NewException:
                    _rule = RecurrenceRule.Exception;
                    DateTime start = Occurrence;
                    TimeSpan duration = master.eventend - master.eventstart;
                    DateTime end = start + duration;
                    TextBoxStart.Text = start.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxEnd.Text = end.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxName.Text = master.name;
                    break;
                case EventMode.Exception:
                    _rule = RecurrenceRule.Exception;
                    TextBoxStart.Text = modified.eventstart.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxEnd.Text = modified.eventend.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxName.Text = modified.name;
                    break;
                case EventMode.Regular:
                    _rule = RecurrenceRule.NoRepeat;
                    TextBoxStart.Text = modified.eventstart.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxEnd.Text = modified.eventend.ToString("yyyy-MM-dd HH:mm:ss");
                    TextBoxName.Text = modified.name;
                    break;
                default:
                    ButtonSave.Enabled = false;
                    throw new ArgumentOutOfRangeException();
            }
    }

    /// <summary>
    /// Saves the form according to Mode, after the same-day check and CanModify. On success it
    /// clears the response and registers a script that refreshes and closes the parent dialog.
    /// </summary>
    protected void ButtonSave_Click(object sender, System.EventArgs e)
    {
        DateTime starttime =Convert.ToDateTime(this.TextBoxStart.Text);
        DateTime endtime = Convert.ToDateTime(this.TextBoxEnd.Text);
        // Start and end must fall on the same calendar day. For example, 23:00 to 01:00 the next
        // day is rejected with a message and nothing is written.
        if (starttime.ToString("yyyy-MM-dd") != endtime.ToString("yyyy-MM-dd"))
        {
            Helper.Result(this, "日期不能跨天");
            return;
        }
        // Rights are checked on the row that will be written: id for Exception and Regular, master
        // for Master and NewException.
        int editId = Convert.ToInt32(Request.QueryString[(Mode == EventMode.Exception || Mode == EventMode.Regular) ? "id" : "master"]);
        if (!CanModify(editId))
        {
            return;
        }
       
        int targetId = Convert.ToInt32(Request.QueryString["id"]);
        int masterId = Convert.ToInt32(Request.QueryString["master"]);

        Event modified = new Event();
        Event master = new Event();


        string sql = "";

       

        switch (Mode)
        {
            
            case EventMode.Master:
                ButtonDel.Visible = true;
                // FromJson builds the rule from the JSON in the hidden Recurrence field, anchored
                // at the new start, and Encode turns it into the text stored in rec.
                RecurrenceRule rule = RecurrenceRule.FromJson( masterId.ToString(),starttime, Recurrence.Value);
                master.name = TextBoxName.Text;
                master.eventstart = Convert.ToDateTime(TextBoxStart.Text);
                master.eventend = Convert.ToDateTime(TextBoxEnd.Text);
                master.recurrence = rule.Encode();
                string txt = Request["tip"];
                // The master update also stores the tip request value in txt, or an empty string
                // when tip is absent.
                sql = " update book_booklist  set txt=@txt, begintime=@begintime, endtime=@endtime,intro=@intro,rec=@rec  where id=" + masterId.ToString();
                var p3 = new System.Data.SqlClient.SqlParameter[]
                {
                    new System.Data.SqlClient.SqlParameter("@intro",master.name),
                    new System.Data.SqlClient.SqlParameter("@begintime", master.eventstart),
                     new System.Data.SqlClient.SqlParameter("@endtime",master.eventend),
                     new System.Data.SqlClient.SqlParameter("@rec", master.recurrence),
                     new System.Data.SqlClient.SqlParameter("@txt", txt ?? "")
                    

                };

                DBHelper.Instance.ExeNonquery(sql, p3);

                break;
            // Editing an exception changes only its times and title; its rec and masterid stay as
            // they were.
            case EventMode.Exception:
                modified.name = TextBoxName.Text;
                modified.eventstart = Convert.ToDateTime(TextBoxStart.Text);
                modified.eventend = Convert.ToDateTime(TextBoxEnd.Text);
               
                sql = " update book_booklist  set begintime=@begintime, endtime=@endtime, intro=@intro  where id=" + targetId.ToString();

                var p1 = new System.Data.SqlClient.SqlParameter[]
                {
                    new System.Data.SqlClient.SqlParameter("@intro",modified.name),
                    new System.Data.SqlClient.SqlParameter("@begintime", modified.eventstart),
                     new System.Data.SqlClient.SqlParameter("@endtime",modified.eventend)
                    
                    

                };
                DBHelper.Instance.ExeNonquery(sql, p1);

                break;
            case EventMode.NewException:
                // Owner and contact fields are copied from the master row. If the master id has no
                // row, Rows[0] throws.
                DataSet bookds = DBHelper.Instance.ExeDataSet(" select * from book_booklist where id=" + masterId.ToString());

                string contactname = bookds.Tables[0].Rows[0]["contactname"].ToString();
                string contactemail = bookds.Tables[0].Rows[0]["contactemail"].ToString();
                string contacttel = bookds.Tables[0].Rows[0]["contacttel"].ToString();
                string contactdept = bookds.Tables[0].Rows[0]["contactdept"].ToString();
                string userid = bookds.Tables[0].Rows[0]["userid"].ToString();
                string username = bookds.Tables[0].Rows[0]["username"].ToString();
 
                 
                // The new row gets process 1 and masterid pointing at the series. Its rec holds
                // EncodeExceptionModified of the master id and the original occurrence time,
                // recording which occurrence this row stands for.
                sql = @"insert into book_booklist(username, bookdate, begintime,endtime,intro,rec,userid,roomid,process, masterid ,contactname, contactemail, contacttel, contactdept) 
values(@username,getdate(),@begintime, @endtime, @intro,@rec,@uid,@roomid,1, @masterid ,@contactname, @contactemail, @contacttel, @contactdept) ";

                var p = new System.Data.SqlClient.SqlParameter[]
                {
                    new System.Data.SqlClient.SqlParameter("@username",username), 
                    new System.Data.SqlClient.SqlParameter("@begintime", Convert.ToDateTime(this.TextBoxStart.Text)),
                     new System.Data.SqlClient.SqlParameter("@endtime",Convert.ToDateTime(this.TextBoxEnd.Text)),
                     new System.Data.SqlClient.SqlParameter("@intro",this.TextBoxName.Text),
                     new System.Data.SqlClient.SqlParameter("@uid",userid),
                     new System.Data.SqlClient.SqlParameter("@roomid",this.hf_roomid.Value),
                     new System.Data.SqlClient.SqlParameter("@masterid",masterId),
                     new System.Data.SqlClient.SqlParameter("@contactname", contactname),
                     new System.Data.SqlClient.SqlParameter("@contactemail", contactemail),
                     new System.Data.SqlClient.SqlParameter("@contacttel", contacttel),
                     new System.Data.SqlClient.SqlParameter("@contactdept", contactdept),
                     new System.Data.SqlClient.SqlParameter("@rec", RecurrenceRule.EncodeExceptionModified(masterId.ToString(),Occurrence))
                    



                };

                DBHelper.Instance.ExeNonquery(sql,p);  
                break;
         
             
            case EventMode.Regular:
                modified.name = TextBoxName.Text;
                modified.eventstart = Convert.ToDateTime(TextBoxStart.Text);
                modified.eventend = Convert.ToDateTime(TextBoxEnd.Text);

                 // A regular booking can gain a rule here from the Recurrence field; a null
                 // encoding is stored as an empty rec.
                 modified.recurrence=  RecurrenceRule.FromJson(targetId.ToString(),  modified.eventstart,Recurrence.Value).Encode();
                string tip = Request["tip"];
                sql = " update book_booklist  set begintime=@begintime, endtime=@endtime, txt=@txt, intro=@intro, rec=@rec  where id=" + targetId.ToString();
                var p2 = new System.Data.SqlClient.SqlParameter[]
                {
                    new System.Data.SqlClient.SqlParameter("@intro",modified.name),
                    new System.Data.SqlClient.SqlParameter("@begintime", modified.eventstart),
                     new System.Data.SqlClient.SqlParameter("@endtime",modified.eventend),
                     new System.Data.SqlClient.SqlParameter("@rec", modified.recurrence==null?"": modified.recurrence),
                     new System.Data.SqlClient.SqlParameter("@txt", tip)
                    

                };
                DBHelper.Instance.ExeNonquery(sql, p2);


                break;
            default:
                throw new ArgumentOutOfRangeException();
        }


        // Buffered page output is dropped before the script calls parent.ref() and closes every
        // layer dialog in the parent window.
        this.Page.Response.ClearContent();

           

        StringBuilder sb = new StringBuilder();
        sb.Append("<script type='text/javascript'>");
        sb.Append(" parent.ref(); parent.layer.closeAll(); ");
        sb.Append("</script>");
        this.Page.RegisterClientScriptBlock("close", sb.ToString());
    }

    protected void ButtonCancel_Click(object sender, System.EventArgs e)
    {
    }

    /// <summary>
    /// Requires the repeat role, and then either that the booking's userid equals the current user
    /// id as text or that the user holds an Audit role. A missing row gives an empty owner, which
    /// matches no user id.
    /// </summary>
    private bool CanModify(int bookId)
    {
        if (!UserHelper.IsInRole("repeat"))
            return false;
        string owner = DBHelper.Instance.ExeScalar("select userid from book_booklist where id=" + bookId.ToString())?.ToString() ?? "";
        return owner == UserHelper.GetUserId.ToString() || UserHelper.IsInAnyRoles(BookConst.Audit);
    }

    protected void DelSave_Click(object sender, System.EventArgs e)
    {
        int targetId = Convert.ToInt32(Request.QueryString["id"]);
        int masterId = Convert.ToInt32(Request.QueryString["master"]);
        string sql = "";

        if (!CanModify(masterId))
        {
            return;
        }
        // Deletes the master row and every row whose masterid points to it in one batch, so the
        // whole series goes whichever occurrence was opened.
        sql = " delete from    book_booklist     where id=" + masterId.ToString() + ";  delete from book_booklist where masterid=" + masterId.ToString();
        try
        {
            DBHelper.Instance.ExeNonquery(sql);
            this.Page.Response.ClearContent();
            StringBuilder sb = new StringBuilder();

            sb.Append("<script type='text/javascript'>");
            sb.Append(" parent.ref(); parent.layer.closeAll(); ");
            sb.Append("</script>");
            this.Page.RegisterClientScriptBlock("close", sb.ToString());
        }
        catch
        {
            // On failure the message is shown and the dialog stays open.
            Helper.Result(this, "删除失败");
        }
    }

    /// <summary>
    /// master=5 with start gives NewException, master=5 with id=9 gives Exception, master=5 alone
    /// gives Master, and no master gives Regular. start is checked before id.
    /// </summary>
    private EventMode Mode
    {
        get
        {
            if (!string.IsNullOrEmpty(Request.QueryString["master"]))
            {
                if (!string.IsNullOrEmpty(Request.QueryString["start"]))
                    return EventMode.NewException;
                if (!string.IsNullOrEmpty(Request.QueryString["id"]))
                    return EventMode.Exception;
                return EventMode.Master;
            }
            return EventMode.Regular;
        }
    }

    private DateTime Occurrence
    {
        // A missing start gives DateTime.MinValue, and a value that is not a date throws
        // FormatException.
        get { return Convert.ToDateTime(Request.QueryString["start"]); }
    }

    /// <summary>
    /// Exposes the current rule as JSON for the page markup.
    /// </summary>
    protected string RecurrenceJson { get { return _rule.ToJson(); } }

    /// <summary>
    /// Holds the fields read from one book_booklist row: id, intro as name, the two times and rec.
    /// </summary>
    private class Event
    {
        public int id;
        public string name;
        public DateTime eventstart;
        public DateTime eventend;
        public string recurrence;
    }

    private enum EventMode { Master, NewException, Exception, Regular }
    
     
}
