/*
 * Checks booking through the booking form, recurrence rules, quick booking from the calendar,
 * editing, cancelling, details and the booking lists. Resource adds a room, pc or projector, Book
 * posts the booking form with defaults that any field can override, Last gives a room's newest
 * booking, and Q and Row read one row back as a "|"-joined string. Role grants a role by inserting
 * a users_usersinroles row. Each test books its own new rooms, so clash checks and Last see only
 * that test's bookings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;
using static Site;

/// <summary>
/// Booking, recurrence, quick booking, editing, cancelling and the booking lists.
/// </summary>
[Collection("site")]
public class BookingTests
{
    readonly Site site;

    public BookingTests(Site site)
    {
        this.site = site;
    }

    /// <summary>
    /// A new resource (room, pc or projector) of the default area; its id.
    /// </summary>
    string Resource(string name, string type = "room", string roles = "All Roles")
    {
        // The resource goes to area 1 with order 9; cattype selects room, pc or projector, and
        // allowroles limits who may book it.
        site.Query("insert into book_categories(catname, cattype, areaid, orderid, allowroles) values(@p0, @p1, 1, 9, @p2)", name, type, roles);
        // Read back by name, so each name is used once; with repeats the first row is taken.
        return site.Query("select id from book_categories where catname=@p0", name).Rows[0][0].ToString();
    }

    /// <summary>
    /// Posts the booking form for the room on the day from one time to another; more fields override.
    /// </summary>
    static void Book(Browser b, string room, string day, string from, string to, params string[] more)
    {
        // Defaults for the form: the intro "会议" plus the room id, the room name "R" plus the id, a
        // department and a phone.
        Dictionary<string, string> f = F("txt_intro", "会议" + room, "txt_startdate", day, "ddl_starttime", from, "ddl_endtime", to,
            "hf_roomid", room, "hf_roomname", "R" + room, "txt_contactdept", "研发部", "txt_contacttel", "1");
        // more holds name, value pairs that add or replace fields, so its length must be even.
        for (int i = 0; i < more.Length; i += 2)
        {
            f[more[i]] = more[i + 1];
        }
        b.PostBack("book/addbook.aspx", f, "btn_add");
    }

    string Last(string room)
    {
        // The highest id for the room is its newest booking; with none, the null maximum gives "".
        return site.Query("select max(id) from book_booklist where roomid=@p0", int.Parse(room)).Rows[0][0].ToString();
    }

    /// <summary>
    /// The first row of the query, its values joined by "|", times as yyyy-MM-dd HH:mm.
    /// </summary>
    string Q(string sql, params object[] values)
    {
        // A begintime of 2031-03-03 09:00:00 gives "2031-03-03 09:00"; a database null gives "".
        return string.Join("|", site.Query(sql, values).Rows[0].ItemArray.Select(o => o is DateTime ? ((DateTime)o).ToString("yyyy-MM-dd HH:mm") : o.ToString()));
    }

    string Row(string id, string columns)
    {
        return Q("select " + columns + " from book_booklist where id=@p0", int.Parse(id));
    }

    void Role(string username, string role)
    {
        // Inserts one role row per user with that name, or none if the user doesn't exist.
        site.Query("insert into users_usersinroles(uid, rolename) select uid, @p1 from users_users where username=@p0", username, role);
    }

    [Fact]
    public void AddBook_opened_from_FreeSearch_books_the_room_and_lands_on_mybook()
    {
        string room = Resource("预定室1");
        Browser b = site.Register("bk1", "pw", "bk1@example.com");
        // The query string fills the form: date, start and end time, and the room.
        string form = b.Get("book/addbook.aspx?date=2031-03-03&from=2031-03-03%2009:00&to=2031-03-03%2010:00&roomid=" + room);
        Assert.Contains("name=\"hf_roomid\" value=\"" + room + "\"", form);
        Assert.Contains("value=\"预定室1\"", form);
        Assert.Contains("<option selected=\"selected\" value=\"09:00\">", form);
        Assert.Contains("value=\"bk1@example.com\"", form);

        // Only intro, department and phone are posted; the room and times still come from the
        // query string.
        b.PostBack("book/addbook.aspx?date=2031-03-03&from=2031-03-03%2009:00&to=2031-03-03%2010:00&roomid=" + room,
            F("txt_intro", "产品评审", "txt_contactdept", "研发部", "txt_contacttel", "1"), "btn_add");
        Assert.Equal(new[] { "申请成功" }, b.Alerts);
        Assert.Contains("window.location='mybook.aspx'", b.Body);
        // A new booking gets process 1 and the stored default in others2.
        Assert.Equal("bk1 D|产品评审|预定室1|2031-03-03 09:00|2031-03-03 10:00|1|内部会议", Row(Last(room), "username, intro, roomname, begintime, endtime, process, others2"));

        string list = b.Get("book/mybook.aspx");
        Assert.Contains("产品评审", list);
        // A live booking shows the green mark in the own list.
        Assert.Contains("green.jpg", list);
    }

    [Fact]
    public void AddBook_refuses_a_bad_date_reversed_times_no_room_and_a_clash_of_room_pc_or_projector()
    {
        string room = Resource("预定室2"), other = Resource("预定室3"), pc = Resource("笔记本2", "pc"), projector = Resource("投影仪2", "projector");
        Browser b = site.Register("bk2", "pw", "bk2@example.com");
        // Month 13 and day 45 give the date alert.
        Book(b, room, "2031-13-45", "09:00", "10:00");
        Assert.Equal(new[] { "日期错误" }, b.Alerts);
        Book(b, room, "2031-03-04", "10:00", "09:00");
        Assert.Equal(new[] { "开始时间必须小于结束时间,请重新选择时间" }, b.Alerts);
        Book(b, "", "2031-03-04", "09:00", "10:00");
        Assert.Equal(new[] { "请选择会议室" }, b.Alerts);

        // Books room, pc and projector together, so each can clash below.
        Book(b, room, "2031-03-04", "09:00", "10:00", "txt_pc", "笔记本2", "hf_pcid", pc, "txt_projector", "投影仪2", "hf_projectorid", projector);
        Assert.Equal(new[] { "申请成功" }, b.Alerts);
        // The same room at 09:30–10:30 overlaps 09:00–10:00.
        Book(b, room, "2031-03-04", "09:30", "10:30");
        Assert.Equal(new[] { "会议室冲突" }, b.Alerts);
        // Another room, but the pc is already booked in that time.
        Book(b, other, "2031-03-04", "09:30", "10:30", "txt_pc", "笔记本2", "hf_pcid", pc);
        Assert.Equal(new[] { "笔记本冲突" }, b.Alerts);
        Book(b, other, "2031-03-04", "09:30", "10:30", "txt_projector", "投影仪2", "hf_projectorid", projector);
        Assert.Equal(new[] { "投影仪冲突" }, b.Alerts);
        // Refused posts store nothing: only the first booking exists in both rooms.
        Assert.Equal(1, site.Query("select id from book_booklist where roomid in (@p0, @p1)", int.Parse(room), int.Parse(other)).Rows.Count);

        // 10:00–11:00 starts when the first ends, which is not a clash.
        Book(b, room, "2031-03-04", "10:00", "11:00");
        Assert.Equal(new[] { "申请成功" }, b.Alerts);
    }

    [Fact]
    public void Booking_editing_and_cancelling_mail_the_attendees_and_send_the_meeting_requests()
    {
        string room = Resource("预定室4");
        site.Register("att4", "pw", "att4@example.com");
        // The booker has no email address.
        Browser b = site.Register("bk4", "pw", "");
        // Turns on mail and meeting requests in web.config; finally turns them off.
        site.Edit("web.config", s => Regex.Replace(s, "(key=\"(issendmail|issendmeetingrequest)\" value=\")0", "${1}1"));
        try
        {
            Book(b, room, "2031-03-05", "09:00", "10:00", "hf_attend", "att4;", "hf_attend_text", "att4 D;", "txt_notice", "note4@example.com;e4@example.com");
            Assert.Equal(new[] { "申请成功" }, b.Alerts);
            string id = Last(room);
            // The cc list holds the attendee's stored address followed by the notice addresses.
            Assert.Contains("att4@example.com;note4@example.com;e4@example.com;", Row(id, "cc"));
            string request = site.Mail("att4@example.com");
            Assert.Contains("method=REQUEST", request);
            // A new booking sends a REQUEST with sequence 0.
            Assert.Contains("SEQUENCE:0", request);
            Assert.Contains("BookID:" + id + "]", site.Mail("note4@example.com"));

            b.PostBack("book/editbook.aspx?id=" + id, F("ddl_endtime", "11:00"), "btn_add");
            Assert.Equal(new[] { "操作成功" }, b.Alerts);
            // After the edit the request carries sequence 5, and after the cancel below sequence
            // 10.
            Assert.Contains("SEQUENCE:5", site.Mail("att4@example.com"));

            b.PostBack("book/deletebook.aspx?id=" + id, F(), "Button1");
            string cancel = site.Mail("att4@example.com");
            Assert.Contains("method=CANCEL", cancel);
            Assert.Contains("SEQUENCE:10", cancel);

            // With an unusable attendee address the booking is still saved, but the alert reports
            // the failed request.
            site.Query("update users_users set email='att4@@example' where username='att4'");
            Book(b, room, "2031-03-06", "09:00", "10:00", "hf_attend", "att4;", "hf_attend_text", "att4 D;");
            Assert.Equal(new[] { "申请成功，会议请求发送失败" }, b.Alerts);
        }
        finally
        {
            site.Edit("web.config", s => Regex.Replace(s, "(key=\"(issendmail|issendmeetingrequest)\" value=\")1", "${1}0"));
        }
    }

    [Fact]
    public void AddBookOccur_hands_the_rule_or_an_empty_one_to_the_booking_form_which_stores_it_for_Recurring()
    {
        string room = Resource("预定室5");
        site.Register("bk5", "pw", "bk5@example.com");
        // Without the repeat role the form has no link to the recurrence page.
        Assert.DoesNotContain("AddBookOccur.aspx", site.Login("bk5", "pw").Get("book/addbook.aspx"));
        Role("bk5", "repeat");
        Browser b = site.Login("bk5", "pw");
        Assert.Contains("AddBookOccur.aspx", b.Get("book/addbook.aspx"));

        // The JSON rule is turned into the FREQ form and handed to the parent with the tip text.
        b.PostBack("book/AddBookOccur.aspx", F("Recurrence", "{\"repeat\":\"weekly\",\"interval\":1,\"days\":[1],\"count\":4}", "tip", "每周 一 次数 4"), "ButtonSave");
        Match rule = Regex.Match(b.Body, "parent\\.setRule\\('([^']*)','([^']*)'\\); var index = parent\\.layer\\.getFrameIndex");
        Assert.Equal("FREQ=WEEKLY;INTERVAL=1;DAYS=1;COUNT=4|每周 一 次数 4", rule.Groups[1].Value + "|" + rule.Groups[2].Value);
        // Deleting hands the parent an empty rule and empty text.
        b.PostBack("book/AddBookOccur.aspx", F("tip", "每周 一 次数 4"), "ButtonDel");
        Assert.Contains("parent.setRule('',''); var index = parent.layer.getFrameIndex", b.Body);
        b.PostBack("book/AddBookOccur.aspx", F("tip", "Tom's"), "ButtonSave");
        Assert.Contains("parent.setRule('','Tom\\u0027s');", b.Body);

        Book(b, room, "2031-03-03", "09:00", "10:00", "rec", rule.Groups[1].Value, "tip", rule.Groups[2].Value);
        // The form stores the rule in rec and the tip in txt.
        Assert.Equal("FREQ=WEEKLY;INTERVAL=1;DAYS=1;COUNT=4|每周 一 次数 4", Row(Last(room), "rec, txt"));
        Assert.Contains("每周 一 次数 4", b.Get("book/Recurring.aspx"));
        // Recurring lists only the own series.
        Assert.DoesNotContain("每周 一 次数 4", site.Register("bk5b", "pw", "bk5b@example.com").Get("book/Recurring.aspx"));
    }

    [Fact]
    public void RecurrentEventEdit_changes_a_series_and_moves_one_occurrence_for_the_owner_only()
    {
        string room = Resource("预定室6");
        site.Register("bk6", "pw", "bk6@example.com");
        Role("bk6", "repeat");
        Browser b = site.Login("bk6", "pw");
        // A daily series of 5 from 3 March.
        Book(b, room, "2031-03-03", "09:00", "10:00", "rec", "FREQ=DAILY;INTERVAL=1;COUNT=5", "tip", "每天");
        string id = Last(room);

        Assert.Contains("\"repeat\":\"daily\"", b.Get("RecurrentEventEdit.aspx?master=" + id));
        // Saving the master replaces rule, tip and subject.
        b.PostBack("RecurrentEventEdit.aspx?master=" + id, F("Recurrence", "{\"repeat\":\"daily\",\"interval\":2,\"count\":3}", "tip", "间隔 2", "TextBoxName", "新主题"), "ButtonSave");
        Assert.Contains("parent.ref(); parent.layer.closeAll();", b.Body);
        Assert.Equal("FREQ=DAILY;INTERVAL=2;COUNT=3|间隔 2|新主题", Row(id, "rec, txt, intro"));

        string occurrence = "RecurrentEventEdit.aspx?master=" + id + "&start=2031-03-05%2009:00";
        // An occurrence may not end on another day.
        b.PostBack(occurrence, F("TextBoxStart", "2031-03-05 09:00", "TextBoxEnd", "2031-03-06 10:00"), "ButtonSave");
        Assert.Equal(new[] { "日期不能跨天" }, b.Alerts);
        b.PostBack(occurrence, F("TextBoxStart", "2031-03-05 14:00", "TextBoxEnd", "2031-03-05 15:00"), "ButtonSave");
        // Moving the 5 March occurrence adds a row pointing at the master, whose rec names the
        // master and the original start.
        Assert.Equal("EXCEPTION=" + id + ";START=2031-03-05T09:00:00|2031-03-05 14:00", Q("select rec, begintime from book_booklist where masterid=@p0", int.Parse(id)));
        Assert.Contains("<font color=red>循环特列</font>", b.Get("book/Recurring.aspx"));

        site.Register("bk6b", "pw", "bk6b@example.com");
        Role("bk6b", "repeat");
        Browser other = site.Login("bk6b", "pw");
        // Another user sees the form disabled, and the post below leaves the rule unchanged.
        Assert.Contains("disabled", other.Get("RecurrentEventEdit.aspx?master=" + id));
        other.PostBack("RecurrentEventEdit.aspx?master=" + id, F("Recurrence", "{\"repeat\":\"none\"}"), "ButtonSave");
        Assert.Equal("FREQ=DAILY;INTERVAL=2;COUNT=3", Row(id, "rec"));
    }

    [Fact]
    public void QuickBook_books_a_calendar_cell_and_refuses_a_clash_a_forbidden_room_or_an_anonymous_user()
    {
        // The second room allows only the boss role, which this user does not have.
        string room = Resource("预定室7"), closed = Resource("预定室8", "room", "boss");
        Browser b = site.Register("bk7", "pw", "bk7@example.com");
        string cell = "book/QuickBook.aspx?roomid=" + room + "&start=2031-03-06%2009:00&end=2031-03-06%2010:00";
        b.PostBack(cell, F("TextBoxName", "快速会议"), "ButtonOK");
        Assert.Contains("parent.DayPilot.ModalStatic.result = \"OK\"", b.Body);
        // A quick booking gets process 1, area 1 and the user as contact.
        Assert.Equal("快速会议|预定室7|1|1|bk7 D", Row(Last(room), "intro, roomname, process, aid, contactname"));
        // The same cell again clashes with the booking just made.
        b.PostBack(cell, F("TextBoxName", "again"), "ButtonOK");
        Assert.Equal(new[] { "会议室冲突" }, b.Alerts);

        // Opening the forbidden room's cell alerts and disables the OK button.
        b.Get("book/QuickBook.aspx?roomid=" + closed + "&start=2031-03-06%2009:00&end=2031-03-06%2010:00");
        Assert.Equal(new[] { "无权预定" }, b.Alerts);
        Assert.Contains("disabled", Regex.Match(b.Body, "<input[^>]*ButtonOK[^>]*>").Value);
        Browser anonymous = new Browser(site);
        anonymous.Get(cell);
        Assert.Equal(new[] { "请登录后预定" }, anonymous.Alerts);
    }

    [Fact]
    public void Quickbook2_sees_the_occurrences_of_a_series_and_answers_the_layer()
    {
        string room = Resource("预定室9");
        Browser b = site.Register("bk9", "pw", "bk9@example.com");
        // Occurrences run 3 to 7 March, 09:00–10:00.
        Book(b, room, "2031-03-03", "09:00", "10:00", "rec", "FREQ=DAILY;INTERVAL=1;COUNT=5", "tip", "每天");
        // 09:30 on 6 March overlaps an occurrence, so the series is checked, not only its first
        // day.
        b.PostBack("book/quickbook.2.aspx?roomid=" + room + "&start=2031-03-06%2009:30&end=2031-03-06%2010:30", F("TextBoxName", "x"), "ButtonOK");
        Assert.Equal(new[] { "会议室冲突" }, b.Alerts);
        // 9 March is after the last occurrence; with t=layer the answer sets the cell in the
        // parent.
        b.PostBack("book/quickbook.2.aspx?t=layer&roomid=" + room + "&start=2031-03-09%2009:30&end=2031-03-09%2010:30", F("TextBoxName", "y"), "ButtonOK");
        Assert.Contains("parent._setCell(" + room + ",'09:30:00','10:30:00')", b.Body);
        // A quick booking has no rule.
        Assert.Equal("y|", Row(Last(room), "intro, rec"));

        string closed = Resource("预定室9b", "room", "boss");
        b.PostBack("book/quickbook.2.aspx?roomid=" + closed + "&start=2031-03-10%2009:00&end=2031-03-10%2010:00", F("TextBoxName", "qb2"), "ButtonOK");
        new Browser(site).PostBack("book/quickbook.2.aspx?roomid=" + room + "&start=2031-03-10%2009:00&end=2031-03-10%2010:00", F("TextBoxName", "qb2"), "ButtonOK");
        // Neither the forbidden room nor a visitor stored a booking.
        Assert.Equal(0, site.Query("select id from book_booklist where intro='qb2'").Rows.Count);
    }

    [Fact]
    public void Editbook_lets_the_owner_or_an_auditor_edit_refuses_a_bad_date_excludes_the_booking_itself_from_the_clash_check_and_denies_others()
    {
        string room = Resource("预定室10");
        Browser owner = site.Register("bk10", "pw", "bk10@example.com");
        Book(owner, room, "2031-03-07", "09:00", "10:00");
        Book(owner, room, "2031-03-07", "11:00", "12:00");
        // The 11:00–12:00 booking is the one edited.
        string id = Last(room);

        Assert.Contains("value=\"R" + room + "\"", owner.Get("book/editbook.aspx?id=" + id));
        // Moving the start to 10:00 would overlap the booking's own old time; it passes, so it is
        // left out of the clash check.
        owner.PostBack("book/editbook.aspx?id=" + id, F("ddl_starttime", "10:00"), "btn_add");
        Assert.Equal(new[] { "操作成功" }, owner.Alerts);
        // The owner's edit sets process 3 and sequence 5.
        Assert.Equal("2031-03-07 10:00|3|5|" + room, Row(id, "begintime, process, seq, roomid"));
        // 09:30 overlaps the other 09:00–10:00 booking.
        owner.PostBack("book/editbook.aspx?id=" + id, F("ddl_starttime", "09:30"), "btn_add");
        Assert.Equal(new[] { "会议室冲突" }, owner.Alerts);
        owner.PostBack("book/editbook.aspx?id=" + id, F("txt_startdate", "2100-13-45"), "btn_add");
        Assert.Equal(new[] { "日期错误" }, owner.Alerts);

        Browser other = site.Register("bk10b", "pw", "bk10b@example.com");
        other.Get("book/editbook.aspx?id=" + id);
        // A user who neither owns nor audits the booking is sent to the deny page.
        Assert.EndsWith("/deny.aspx", other.Url);
        Role("bk10b", "Audit");
        Browser auditor = site.Login("bk10b", "pw");
        auditor.PostBack("book/editbook.aspx?id=" + id, F("txt_intro", "改"), "btn_add");
        // The auditor's edit sets process 5 and raises the sequence to 10.
        Assert.Equal("改|5|10", Row(id, "intro, process, seq"));

        // the form of the own booking, posted with another booking's id in the address
        Book(other, room, "2031-03-07", "14:00", "15:00");
        string theirs = Last(room);
        owner.Get("book/editbook.aspx?id=" + id);
        // The form's address is rewritten to name the other user's booking.
        owner.Body = owner.Body.Replace("editbook.aspx?id=" + id, "editbook.aspx?id=" + theirs);
        owner.PostBack(null, F("txt_intro", "改他", "ddl_starttime", "16:00", "ddl_endtime", "17:00"), "btn_add");
        // The other booking keeps its intro, so the change was not applied to it.
        Assert.Equal("会议" + room, Row(theirs, "intro"));
    }

    [Fact]
    public void Deletebook_cancels_as_the_owner_or_an_auditor_frees_the_room_and_denies_others()
    {
        string room = Resource("预定室11");
        Browser owner = site.Register("bk11", "pw", "bk11@example.com");
        Book(owner, room, "2031-03-08", "09:00", "10:00");
        string first = Last(room);
        Browser other = site.Register("bk11b", "pw", "bk11b@example.com");
        other.Get("book/deletebook.aspx?id=" + first);
        Assert.EndsWith("/deny.aspx", other.Url);
        Book(other, room, "2031-03-08", "11:00", "12:00");
        string theirs = Last(room);
        owner.Get("book/deletebook.aspx?id=" + first);
        // The cancel form is pointed at the other user's booking; it stays at process 1.
        owner.Body = owner.Body.Replace("deletebook.aspx?id=" + first, "deletebook.aspx?id=" + theirs);
        owner.PostBack(null, F(), "Button1");
        Assert.Equal("1", Row(theirs, "process"));

        owner.PostBack("book/deletebook.aspx?id=" + first, F(), "Button1");
        Assert.Equal(new[] { "操作成功" }, owner.Alerts);
        // The owner's cancel sets process 2 and records who made it.
        Assert.Equal("2|bk11 D", Row(first, "process, updateuser"));
        Assert.Contains("red.jpg", owner.Get("book/mybook.aspx"));

        // The cancelled booking no longer holds the room, so the same slot books again.
        Book(owner, room, "2031-03-08", "09:00", "10:00");
        Assert.Equal(new[] { "申请成功" }, owner.Alerts);
        Role("bk11b", "Audit");
        site.Login("bk11b", "pw").PostBack("book/deletebook.aspx?id=" + Last(room), F(), "Button1");
        // An auditor's cancel sets process 4.
        Assert.Equal("4", Row(Last(room), "process"));
    }

    [Fact]
    public void Details_shows_the_booking_and_the_cancel_link_to_the_owner_of_a_live_booking_only()
    {
        string room = Resource("预定室12");
        Browser owner = site.Register("bk12", "pw", "bk12@example.com");
        Book(owner, room, "2031-03-09", "09:00", "10:00", "hf_attend_text", "参会甲;");
        string id = Last(room);
        string page = owner.Get("book/Details.aspx?id=" + id);
        Assert.Contains("会议" + room, page);
        Assert.Contains("参会甲;", page);
        Assert.Contains("deletebook.aspx?id=" + id, page);
        // Another user sees the details without the cancel link.
        Assert.DoesNotContain("deletebook.aspx", site.Register("bk12b", "pw", "bk12b@example.com").Get("book/Details.aspx?id=" + id));
        owner.PostBack("book/deletebook.aspx?id=" + id, F(), "Button1");
        // Once cancelled, the owner no longer gets the link either.
        Assert.DoesNotContain("deletebook.aspx", owner.Get("book/Details.aspx?id=" + id));
    }

    [Fact]
    public void MyBook_lists_the_own_bookings_AllBook_everyones_and_autohide_keeps_the_page()
    {
        string room = Resource("预定室13");
        Browser b = site.Register("bk13", "pw", "bk13@example.com");
        // A booking in 2020 is past, so autohide must drop it.
        Book(b, room, "2020-01-06", "09:00", "10:00", "txt_intro", "旧会13");
        Book(b, room, "2031-03-10", "09:00", "10:00", "txt_intro", "新会13");
        Browser other = site.Register("bk13b", "pw", "bk13b@example.com");
        Assert.DoesNotContain("新会13", other.Get("book/mybook.aspx"));
        Assert.Contains("新会13", other.Get("book/AllBook.aspx"));

        string mine = b.Get("book/mybook.aspx");
        Assert.Contains("旧会13", mine);
        Assert.Contains("editbook.aspx?id=" + Last(room), mine);
        Assert.DoesNotContain("旧会13", b.Get("book/mybook.aspx?autohide=1"));

        // The checkbox posts back on its own through __EVENTTARGET, with no button, and the page
        // redirects to autohide=1.
        other.PostBack("book/AllBook.aspx", F("ctl00$cont_form$BookList1$cb_autohide", "on", "__EVENTTARGET", "ctl00$cont_form$BookList1$cb_autohide"), null);
        Assert.EndsWith("/AllBook.aspx?autohide=1", other.Url);
        Assert.Contains("新会13", other.Body);
        Assert.DoesNotContain("旧会13", other.Body);
    }

    [Fact]
    public void ViewMeeting_lists_a_departments_meetings_of_a_day_and_MyConfim_shows()
    {
        string room = Resource("预定室14");
        Browser b = site.Register("bk14", "pw", "bk14@example.com");
        // The department "R+D" is sent as R%2bD in the address, since a raw + would decode as a
        // space.
        Book(b, room, "2031-03-11", "09:00", "11:00", "txt_contactdept", "R+D", "txt_intro", "部门会14");
        string page = b.Get("book/ViewMeeting.aspx?dept=R%2bD&dt=2031-03-11");
        Assert.Contains("部门会14", page);
        // The two-hour booking shows a cell holding 2.
        Assert.Contains("<td>2</td>", page);
        Assert.DoesNotContain("部门会14", b.Get("book/ViewMeeting.aspx?dept=R%2bD&dt=2031-03-12"));
        Assert.Contains("我的确认", b.Get("book/MyConfim.aspx"));
    }
}
