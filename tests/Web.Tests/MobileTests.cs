/*
 * Tests the mobile pages under m/ and m/book/. Each test registers its own users, creates its own
 * rooms through Rooms, and writes bookings straight into book_booklist through Booking, then
 * checks pages, alerts and stored rows. Each test books on its own day offset or its own rooms, so
 * counts are not disturbed by other tests' bookings. Booking defaults to process 1, and other
 * process values set up the cancelled and changed cases. Booking returns the new id, and Row reads
 * that row back after a page has changed it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;
using Xunit;
using static Site;

/// <summary>
/// The mobile site under m/ and m/book/.
/// </summary>
[Collection("site")]
public class MobileTests
{
    readonly Site site;
    /// <summary>
    /// Evaluated once when the class is first used.
    /// </summary>
    static readonly DateTime Today = DateTime.Today;
    /// <summary>
    /// A booking from Today to Late covers the whole day up to 23:59, so it is still running
    /// whenever the test runs before then.
    /// </summary>
    static readonly DateTime Late = Today.AddHours(23).AddMinutes(59);

    public MobileTests(Site site)
    {
        this.site = site;
    }

    static string Day(DateTime d)
    {
        return d.ToString("yyyy-MM-dd");
    }

    int Uid(string username)
    {
        return Convert.ToInt32(site.Query("select uid from users_users where username=@p0", username).Rows[0][0]);
    }

    /// <summary>
    /// New rooms in the first area, so that other tests' bookings stay out of the way: { area id, room ids… }.
    /// </summary>
    int[] Rooms(string name, int rooms)
    {
        // Slot 0 holds the area and slots 1 onward hold the new room ids. For example, Rooms("x",
        // 2) gives { area, room x1, room x2 }.
        int[] ids = new int[rooms + 1];
        ids[0] = Convert.ToInt32(site.Query("select min(id) from book_category_area").Rows[0][0]);
        for (int i = 1; i <= rooms; i++)
        {
            site.Query("insert into book_categories(catname, cattype, areaid, num) values(@p0, 'room', @p1, 8)", name + i, ids[0]);
            ids[i] = Convert.ToInt32(site.Query("select id from book_categories where catname=@p0", name + i).Rows[0][0]);
        }
        return ids;
    }

    int Booking(string username, int room, string intro, DateTime begin, DateTime end, string attend = "", int process = 1)
    {
        // bookdate and begintime both take the start. The area comes from the room's own row. Each
        // booking gets a fresh guid, which the meeting-request mails later carry.
        site.Query("insert into book_booklist(username, userid, contactname, intro, bookdate, begintime, endtime, roomid, roomname, attend, process, numbers, guid, aid) "
            + "values(@p0, @p1, @p0, @p2, @p3, @p3, @p4, @p5, @p6, @p7, @p8, '4', @p9, (select areaid from book_categories where id=@p5))",
            username, Uid(username), intro, begin, end, room, "room" + room, attend, process, Guid.NewGuid().ToString());
        // Returns the highest id, which is the row just inserted.
        return Convert.ToInt32(site.Query("select max(id) from book_booklist").Rows[0][0]);
    }

    DataRow Row(int id)
    {
        return site.Query("select * from book_booklist where id=@p0", id).Rows[0];
    }

    [Fact]
    public void Home_counts_todays_live_meetings_and_sends_strangers_to_the_mobile_login()
    {
        site.Register("mhome1", "pw", "mhome1@example.com");
        site.Register("mhome2", "pw", "mhome2@example.com");
        int room = Rooms("首页区", 1)[1];
        // Of these five bookings, only "own" and "attending" are live and still running today. The
        // cancelled one (process 2), tomorrow's and the one that ended one second after midnight
        // are left out, so the badge shows 2.
        Booking("mhome1", room, "own", Today, Late);
        // mhome1 appears as one of the semicolon-separated names in attend, which is enough to
        // count the booking for that user.
        Booking("mhome2", room, "attending", Today, Late, "x;mhome1;");
        Booking("mhome1", room, "cancelled", Today, Late, "", 2);
        Booking("mhome1", room, "tomorrow", Today.AddDays(1), Late.AddDays(1));
        Booking("mhome1", room, "ended", Today, Today.AddSeconds(1));

        Browser b = new Browser(site);
        b.Get("m/default.aspx");
        // Signed-out visitors to either page are sent to the mobile login.
        Assert.EndsWith("/m/login.aspx", b.Url);
        b.Get("m/my.aspx");
        Assert.EndsWith("/m/login.aspx", b.Url);
        b.PostBack("m/login.aspx", F("txt_username", "mhome1", "txt_pwd", "pw"), "Button1");
        Assert.EndsWith("/m/default.aspx", b.Url);
        Assert.Contains("<span class=mui-badge>2</span>", b.Body);

        // A user with no meetings today gets no badge at all, not a badge showing 0.
        Assert.DoesNotContain("mui-badge", site.Register("mhome3", "pw", "mhome3@example.com").Get("m/default.aspx"));
    }

    [Fact]
    public void My_meetings_list_own_and_attended_bookings_by_page_day_and_date()
    {
        Browser b = site.Register("mmy1", "pw", "mmy1@example.com");
        Browser b2 = site.Register("mmy2", "pw", "mmy2@example.com");
        int room = Rooms("我的区", 1)[1];
        DateTime tomorrow = Today.AddDays(1);
        // mmy1 owns 13 live bookings: today's, ten on the day after tomorrow, 自己也参加 tomorrow and
        // one three days ago. There is also a cancelled one, and mmy2's 旁听的会 lists mmy1 only as an
        // attendee.
        Booking("mmy1", room, "今天的会", Today, Late);
        for (int i = 0; i < 10; i++)
        {
            Booking("mmy1", room, "后天的会" + i, Today.AddDays(2).AddHours(8 + i), Today.AddDays(2).AddHours(9 + i));
        }
        Booking("mmy1", room, "取消的会", tomorrow, tomorrow.AddHours(1), "", 2);
        Booking("mmy2", room, "旁听的会", tomorrow.AddHours(9), tomorrow.AddHours(10), "mmy1;");
        Booking("mmy1", room, "自己也参加", tomorrow.AddHours(11), tomorrow.AddHours(12), "mmy2;mmy1;");
        Booking("mmy1", room, "过去的会", Today.AddDays(-3), Today.AddDays(-3).AddHours(1));

        string my = b.Get("m/my.aspx");
        Assert.Contains("今天的会", my);
        Assert.Contains("自己也参加", my);
        Assert.DoesNotContain("过去的会", my);
        Assert.DoesNotContain("取消的会", my);
        // my.aspx lists only the user's own upcoming live bookings, not those the user only
        // attends.
        Assert.DoesNotContain("旁听的会", my);

        // 13 live bookings, newest first, ten a page; the box hides those before today
        Assert.Equal(10, Regex.Matches(b.Get("m/Mybook.aspx"), "<li>").Count);
        Assert.Contains("过去的会", b.Body);
        Assert.DoesNotContain("今天的会", b.Body);
        // Reads the generated name of the next-page button from the page, so the postback does not
        // depend on the control's naming prefix.
        string next = Regex.Match(b.Body, "name=\"([^\"]*)\" value=\"下一页\"").Groups[1].Value;
        b.PostBack("m/Mybook.aspx", F(), next);
        Assert.Contains("今天的会", b.Body);
        Assert.DoesNotContain("取消的会", b.Body);
        string box = "ctl00$ContentPlaceHolder1$cb_hiddlepast";
        // Ticking the box hides past bookings. Twelve remain, so the first page still shows ten.
        b.PostBack("m/Mybook.aspx", F(box, "on"), "cb_hiddlepast");
        Assert.Equal(10, Regex.Matches(b.Body, "<li>").Count);
        Assert.DoesNotContain("过去的会", b.Body);

        // MyMeeting.aspx groups meetings under day headings. Splitting at tomorrow's heading
        // separates today from the days after.
        string[] days = Regex.Split(b.Get("m/MyMeeting.aspx"), "<h3>明天</h3>");
        Assert.Contains("今天的会", days[0]);
        Assert.DoesNotContain("旁听的会", days[0]);
        // This page, unlike my.aspx, includes meetings the user only attends.
        Assert.Contains("旁听的会", days[1]);
        Assert.Contains("自己也参加", days[1]);
        Assert.DoesNotContain("取消的会", days[1]);

        // one divider a day; a booking the user also attends counts once
        string list = b.Get("m/book/__default.aspx");
        Assert.Contains(Day(Today) + "(今天) <span class=ui-li-count>1</span>", list);
        Assert.Contains(Day(tomorrow) + " <span class=ui-li-count>2</span>", list);
        // The list shows one special-requirement marker per upcoming live meeting: 1 today, 2
        // tomorrow and 10 the day after make 13.
        Assert.Equal(13, Regex.Matches(list, "特别需求").Count);

        // another user's title stays text, and a special requirement with a space stays inside its alert
        int marked = Booking("mmy1", room, "<b>粗体</b>", Today.AddDays(3), Today.AddDays(3).AddHours(1), "mmy2;");
        site.Query("update book_booklist set specialrequire=@p1 where id=@p0", marked, "白板 两块");
        list = b2.Get("m/book/__default.aspx");
        // Another user's view shows the title HTML-escaped.
        Assert.Contains("<p>&lt;b&gt;粗体&lt;/b&gt;</p>", list);
        Assert.Contains("onclick=\"alert('特别需求:白板 两块')\"", list);
    }

    [Fact]
    public void Browse_and_search_find_the_live_bookings_of_a_day_a_room_or_a_keyword()
    {
        Browser b = site.Register("mfind1", "pw", "mfind1@example.com");
        int[] a = Rooms("查找区", 2);
        // Bookings 40 days ahead stay clear of those made by other tests.
        DateTime day = Today.AddDays(40);
        Booking("mfind1", a[1], "项目评审会", day.AddHours(9), day.AddHours(10));
        Booking("mfind1", a[2], "季度总结", day.AddHours(14), day.AddHours(15));
        // process 4 also keeps a booking out of the browse and search results.
        Booking("mfind1", a[2], "取消的评审", day.AddHours(16), day.AddHours(17), "", 4);

        string meetings = b.Get("m/Meeting.aspx?dt=" + Day(day));
        Assert.Contains("项目评审会", meetings);
        Assert.Contains("季度总结", meetings);
        Assert.DoesNotContain("取消的评审", meetings);

        // An empty room choice searches every room on that day.
        b.PostBack("m/Query.aspx", F("ddl_room", "", "txt_start", Day(day)), "btn_search");
        Assert.Contains("项目评审会", b.Body);
        Assert.Contains("季度总结", b.Body);
        // Choosing room a[2] leaves out the booking in a[1], and the process-4 booking in a[2]
        // still stays hidden.
        b.PostBack("m/Query.aspx", F("ddl_room", a[2].ToString(), "txt_start", Day(day)), "btn_search");
        Assert.DoesNotContain("项目评审会", b.Body);
        Assert.Contains("季度总结", b.Body);
        Assert.DoesNotContain("取消的评审", b.Body);

        // the keyword may stand anywhere in room name and title
        b.PostBack("m/Search.aspx", F("txt_key", "评审", "rbl_date", "all"), "Button3");
        Assert.Contains("项目评审会", b.Body);
        Assert.DoesNotContain("季度总结", b.Body);
        Assert.DoesNotContain("取消的评审", b.Body);
        // A booking 40 days ahead falls outside the week range.
        b.PostBack("m/Search.aspx", F("txt_key", "评审", "rbl_date", "week"), "Button3");
        Assert.DoesNotContain("项目评审会", b.Body);

        // The free/busy search form starts at a whole hour.
        Assert.Matches("id=\"dt1\" value=\"\\d{4}-\\d\\d-\\d\\d \\d\\d:00\"", b.Get("m/SearchStatus.aspx"));
        // The calendar header cell for the day carries the day number and a weekday label.
        Assert.Contains("<th data-day=" + day.Day + ">" + day.Day + "日 周", b.Get("m/addcal.aspx?date=" + Day(day)));

        // the month view opens the room asked for, and later the remembered one
        string selected = "<option selected=\"selected\" value=\"" + a[2] + "\">";
        Assert.Contains(selected, b.Get("m/cal_month.aspx?roomid=" + a[2]));
        Assert.Contains(selected, b.Get("m/cal_month.aspx"));
    }

    [Fact]
    public void Quick_book_takes_a_free_slot_of_the_room_and_refuses_a_clash_or_a_reversed_time()
    {
        Browser b = site.Register("mnew1", "pw", "mnew1@example.com");
        int room = Rooms("快速区", 1)[1];
        string url = "m/new.aspx?roomid=" + room;
        // Quick bookings land 41 days ahead.
        string day = Day(Today.AddDays(41));
        b.PostBack(url, F("txt_title", "站会", "txt_start", day, "ddl_start", "09:00", "ddl_end", "10:00", "txt_num", "6", "txt_sr", "白板"), "btnsubmit");
        Assert.Equal(new[] { "预定成功" }, b.Alerts);
        Assert.Contains("location.href='my.aspx'", b.Body);
        Assert.Contains("站会", b.Get("m/my.aspx"));
        DataTable rows = site.Query("select numbers, specialrequire, process, contactname from book_booklist where roomid=@p0", room);
        // The booking keeps the attendee number and the requirement, starts live (process 1), and
        // takes the user's display name as its contact.
        Assert.Equal("6|白板|1|mnew1 D", string.Join("|", rows.Rows[0].ItemArray));

        // 09:30–10:30 overlaps the 09:00–10:00 booking, so it is refused as a clash.
        b.PostBack(url, F("txt_title", "冲突", "txt_start", day, "ddl_start", "09:30", "ddl_end", "10:30"), "btnsubmit");
        Assert.Equal(new[] { "会议室冲突" }, b.Alerts);
        b.PostBack(url, F("txt_title", "倒了", "txt_start", day, "ddl_start", "11:00", "ddl_end", "10:00"), "btnsubmit");
        Assert.Equal(new[] { "开始时间必须小于结束时间" }, b.Alerts);
        // Neither refused request stored a row, so the room still has one booking.
        Assert.Equal(1, site.Query("select id from book_booklist where roomid=@p0", room).Rows.Count);
    }

    [Fact]
    public void Full_booking_offers_the_free_rooms_and_books_one_with_its_attendees()
    {
        Browser b = site.Register("madd1", "pw", "madd1@example.com");
        site.Register("madd2", "pw", "madd2@example.com");
        int[] a = Rooms("预定区", 3);
        DateTime day = Today.AddDays(42);
        Booking("madd2", a[1], "改过的", day.AddHours(9), day.AddHours(10), "", 3);
        Booking("madd2", a[2], "取消的", day.AddHours(9), day.AddHours(10), "", 2);
        string start = Uri.EscapeDataString(Day(day) + " 09:00"), end = Uri.EscapeDataString(Day(day) + " 10:00");

        // a booking its owner changed still holds its room; a cancelled one does not
        string free = b.Get("m/ajax_get_available_room.ashx?t=room&aid=" + a[0] + "&start=" + start + "&end=" + end);
        Assert.DoesNotContain("\"roomid\":\"" + a[1] + "\"", free);
        Assert.Contains("\"roomid\":\"" + a[2] + "\"", free);
        Assert.Contains("\"roomid\":\"" + a[3] + "\"", free);
        // The user list JSON has entries beginning with account name and display name.
        Assert.Contains("[\"madd2\",\"madd2 D\",", b.Get("m/json_users.ashx"));
        // The user picker search shows the matching user and not the one searching.
        b.PostBack("m/pop_users.aspx", F("key", "madd2"), "btn_Search");
        Assert.Contains("data-u=\"madd2\"", b.Body);
        Assert.DoesNotContain("data-u=\"madd1\"", b.Body);

        Dictionary<string, string> form = F("txt_title", "评审", "txt_start", Day(day), "ddl_start", "09:00", "ddl_end", "10:00",
            "ddl_room", a[2].ToString(), "ddl_pc", "0", "ddl_projector", "0", "total", "5", "meetingtype", "外部会议",
            "hf_attend", "madd2;", "hf_attend_text", "madd2 D;", "txt_specialrequire", "");
        b.PostBack("m/AddBook.aspx", form, "btnsubmit");
        Assert.Equal(new[] { "预定成功" }, b.Alerts);
        Assert.Contains("location.href='Mybook.aspx'", b.Body);
        DataTable rows = site.Query("select contactname, numbers, others2, attend, process, aid from book_booklist where intro='评审' and roomid=@p0", a[2]);
        // The booking's area is taken from the booked room, a[0] for these rooms.
        Assert.Equal("madd1 D|5|外部会议|madd2;|1|" + a[0], string.Join("|", rows.Rows[0].ItemArray));

        // now the room is taken at that time: the form's check says so, and a second booking is refused
        string move = "&oStart=" + start + "&oEnd=" + end + "&Start=" + start + "&End=" + end;
        // With oRoomid=0 this is a new booking, and the answer is "0" for a taken room and "1" for
        // a free one.
        Assert.Equal("0", b.Get("m/ajax_get_available_room2.aspx?oRoomid=0&Roomid=" + a[2] + move));
        Assert.Equal("1", b.Get("m/ajax_get_available_room2.aspx?oRoomid=0&Roomid=" + a[3] + move));
        // The same form again clashes with the booking it has just made.
        b.PostBack("m/AddBook.aspx", form, "btnsubmit");
        Assert.Equal(new[] { "会议室冲突" }, b.Alerts);
    }

    [Fact]
    public void Edit_and_cancel_belong_to_the_owner_and_a_move_is_checked_against_other_bookings()
    {
        Browser owner = site.Register("medit1", "pw", "medit1@example.com");
        Browser other = site.Register("medit2", "pw", "medit2@example.com");
        int[] a = Rooms("修改区", 2);
        DateTime day = Today.AddDays(43);
        int id = Booking("medit1", a[1], "待改", day.AddHours(9), day.AddHours(10));
        Booking("medit2", a[2], "占用", day.AddHours(14), day.AddHours(15));

        other.Get("m/EditBook.aspx?id=" + id);
        // A user who does not own the booking gets an alert and is sent back to the home page.
        Assert.Equal(new[] { "无权编辑" }, other.Alerts);
        Assert.Contains("location.href='default.aspx'", other.Body);

        // The window 09:30–14:30 is checked with the booking itself excluded through bookid.
        string check = "m/ajax_get_available_room_edit.aspx?t=room&bookid=" + id + "&start=" + Uri.EscapeDataString(Day(day) + " 09:30") + "&end=" + Uri.EscapeDataString(Day(day) + " 14:30");
        // The booking's own room is free for the window because its only booking there is the one
        // being edited.
        Assert.Equal("1", owner.Get(check + "&catid=" + a[1]));
        // a[2] is busy because its 14:00–15:00 booking overlaps the window.
        Assert.Equal("0", owner.Get(check + "&catid=" + a[2]));
        // catid=0 answers "1".
        Assert.Equal("1", owner.Get(check + "&catid=0"));

        Assert.Contains("value=\"待改\"", owner.Get("m/EditBook.aspx?id=" + id));
        // Moves the booking to 10:00–11:00 in room a[2], which is clear of a[2]'s 14:00 booking.
        owner.PostBack("m/EditBook.aspx?id=" + id, F("txt_title", "改好了", "ddl_start", "10:00", "ddl_end", "11:00", "ddl_room", a[2].ToString(), "txt_specialrequire", ""), "btnsubmit");
        Assert.Equal(new[] { "预定成功" }, owner.Alerts);
        DataRow r = Row(id);
        // After the edit the booking has process 3 and seq 5.
        Assert.Equal("改好了|" + a[2] + "|3|5", r["intro"] + "|" + r["roomid"] + "|" + r["process"] + "|" + r["seq"]);
        Assert.Equal(day.AddHours(10), (DateTime)r["begintime"]);

        // someone else's cancel changes nothing; the owner's marks it cancelled by the owner, and the home count follows
        other.Get("m/book/del.aspx?id=" + id);
        // A non-owner's cancel request leaves process at 3.
        Assert.Equal(3, Convert.ToInt32(Row(id)["process"]));
        int today = Booking("medit1", a[1], "今天", Today, Late);
        // The new booking running today shows up as a badge of 1.
        Assert.Contains("<span class=mui-badge>1</span>", owner.Get("m/default.aspx"));
        owner.Get("m/book/del.aspx?id=" + id);
        owner.Get("m/book/del.aspx?id=" + today);
        // The owner's cancel sets process 2 on both bookings. The moved booking then leaves the
        // list and today's count drops to nothing.
        Assert.Equal("2|2", Row(id)["process"] + "|" + Row(today)["process"]);
        Assert.DoesNotContain("改好了", owner.Get("m/Mybook.aspx"));
        Assert.DoesNotContain("mui-badge", owner.Get("m/default.aspx"));
    }

    [Fact]
    public void Meeting_requests_of_a_booking_its_change_and_its_cancel_carry_the_bookings_guid()
    {
        Browser b = site.Register("mreq1", "pw", "mreq1@example.com");
        site.Register("mreq2", "pw", "mreq2@example.com");
        int room = Rooms("邀请区", 1)[1];
        // Meeting-request mails are only sent while this setting is on, and it is switched off
        // again in finally.
        site.Setting("issendmeetingrequest", "1");
        try
        {
            b.PostBack("m/AddBook.aspx", F("txt_title", "邀请", "txt_start", Day(Today.AddDays(44)), "ddl_start", "09:00", "ddl_end", "10:00",
                "ddl_room", room.ToString(), "ddl_pc", "0", "ddl_projector", "0", "total", "2", "meetingtype", "内部会议",
                "hf_attend", "mreq2;", "hf_attend_text", "mreq2 D;", "txt_specialrequire", ""), "btnsubmit");
            Assert.Equal(new[] { "预定成功" }, b.Alerts);
            DataRow r = site.Query("select id, guid from book_booklist where roomid=@p0", room).Rows[0];
            // Both the attendee's and the organizer's request carry the stored guid as the
            // calendar UID, so later updates and cancels can refer to the same meeting.
            Assert.Contains("UID:" + r["guid"], site.Mail("mreq2@example.com"));
            Assert.Contains("UID:" + r["guid"], site.Mail("mreq1@example.com"));

            b.PostBack("m/EditBook.aspx?id=" + r["id"], F("ddl_start", "10:00", "ddl_end", "11:00", "txt_specialrequire", ""), "btnsubmit");
            Assert.Equal(new[] { "预定成功" }, b.Alerts);
            string update = site.Mail("mreq2@example.com");
            // The update carries SEQUENCE:5, the same number the edit test found stored in seq
            // after an edit, and keeps the same UID.
            Assert.Contains("SEQUENCE:5", update);
            Assert.Contains("UID:" + r["guid"], update);

            b.Get("m/book/del.aspx?id=" + r["id"]);
            string cancel = site.Mail("mreq2@example.com");
            // The owner's cancel sends a CANCEL with the same UID.
            Assert.Contains("METHOD:CANCEL", cancel);
            Assert.Contains("UID:" + r["guid"], cancel);

            // an organizer without an email still sends the change and the cancel to the attendees
            Browser none = site.Register("mreq3", "pw", "");
            int id = Booking("mreq3", room, "无邮箱", Today.AddDays(45).AddHours(9), Today.AddDays(45).AddHours(10), "mreq2;");
            none.PostBack("m/EditBook.aspx?id=" + id, F("ddl_start", "10:00", "ddl_end", "11:00", "txt_specialrequire", ""), "btnsubmit");
            // The change mail reaches the attendee with this booking's guid even though its
            // organizer has no email.
            Assert.Contains("UID:" + Row(id)["guid"], site.Mail("mreq2@example.com"));
            none.Get("m/book/del.aspx?id=" + id);
            cancel = site.Mail("mreq2@example.com");
            Assert.Contains("METHOD:CANCEL", cancel);
            Assert.Contains("UID:" + Row(id)["guid"], cancel);
        }
        finally
        {
            site.Setting("issendmeetingrequest", "0");
        }
    }
}
