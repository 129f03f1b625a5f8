/*
 * Tests the room door displays and the JSON they poll, using bookings placed relative to the
 * current clock. now is cut to whole seconds, and Later picks points between now and midnight, so
 * that bookings land later today whenever the test runs. BookedRoom gives a room one meeting in
 * progress, one later today, one cancelled and one tomorrow. Each test uses its own room name so
 * its bookings stay separate. Json fetches a page with a new browser and requires status 200, and
 * Field pulls the quoted values of a key out of the answer.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

/// <summary>
/// The room door displays (Book/Wap, Display) and the JSON they poll.
/// </summary>
[Collection("site")]
public class DisplayTests
{
    readonly Site site;
    // times of today around now: a meeting in progress, one to come later today, one tomorrow
    readonly DateTime now = new DateTime(DateTime.Now.Ticks / TimeSpan.TicksPerSecond * TimeSpan.TicksPerSecond);
    /// <summary>
    /// Midnight at the end of today, which is the start of tomorrow.
    /// </summary>
    readonly DateTime midnight = DateTime.Today.AddDays(1);

    public DisplayTests(Site site)
    {
        this.site = site;
    }

    int Room(string name)
    {
        site.Query("insert into book_categories(catname, cattype, areaid) values(@p0, 'room', 1)", name);
        // The id is looked up by name, so each test must use a room name no other test uses.
        return Convert.ToInt32(site.Query("select id from book_categories where catname=@p0", name).Rows[0][0]);
    }

    void Book(int room, string intro, DateTime begin, DateTime end, int process = 1, string others2 = "内部会议", string rec = "")
    {
        // The contact department is stored with a space, "研发 部". One endpoint returns it without
        // the space.
        site.Query("insert into book_booklist(username, userid, begintime, endtime, contactname, contactdept, intro, roomname, roomid, others2, process, rec) " +
            "values(@p0, 1, @p1, @p2, @p0, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", "联系人" + intro, begin, end, "研发 部", intro, "room" + room, room, others2, process, rec);
    }

    DateTime Later(double part)
    {
        // Moves forward by the given share of the seconds left until midnight, rounded down to
        // whole seconds. For example, at 18:00:00 there are 21600 seconds left, so Later(0.25)
        // gives 19:30:00.
        return now.AddSeconds(Math.Floor((midnight - now).TotalSeconds * part));
    }

    /// <summary>
    /// A room with a meeting in progress (external), one to come today, one cancelled and one tomorrow.
    /// </summary>
    int BookedRoom(string name)
    {
        int room = Room(name);
        // The meeting starts halfway between the start of today and now, and ends at Later(0.25),
        // so it is running now.
        Book(room, name + "进行中", now.AddSeconds(-(now - DateTime.Today).TotalSeconds / 2), Later(0.25), others2: "外部会议");
        Book(room, name + "稍后", Later(0.5), Later(0.6));
        // process 2 marks the booking cancelled, and the door lists must leave it out.
        Book(room, name + "已取消", Later(0.7), Later(0.8), process: 2);
        Book(room, name + "明天", midnight.AddHours(9), midnight.AddHours(10));
        return room;
    }

    string Json(string url)
    {
        Browser b = new Browser(site);
        b.Get(url);
        Assert.Equal(200, b.Status);
        return b.Body;
    }

    static string Field(string json, string name)
    {
        // Matches only quoted string values; numbers and other unquoted values are skipped. The
        // name is used as a regex, so passing "\\w+" collects every quoted value, joined with "|".
        return string.Join("|", Regex.Matches(json, "\"" + name + "\":\\s*\"([^\"]*)\"").Cast<Match>().Select(m => m.Groups[1].Value));
    }

    [Fact]
    public void Door_pages_show_the_room_and_poll_its_meetings()
    {
        int room = Room("门牌室");
        Browser b = new Browser(site);
        Assert.Contains("<span id=\"lbl_roomname\">门牌室</span>", b.Get("Wap/Room.aspx?roomid=" + room));
        // The Wap door page polls the current-meeting and meeting-list pages named in the display
        // call.
        Assert.Contains("display({ now: \"GetAjaxCurrentBook.aspx\", list: \"GetAjaxBookList.aspx\" });", b.Body);

        b.Get("Display/Room1.aspx?roomid=" + room);
        Assert.Contains("<span id=\"lbl_roomname\">门牌室</span>", b.Body);
        Assert.Contains("url(template1/0.png)", b.Body);
        // Room1 passes the room id to the display script along with the list URL one folder up.
        Assert.Contains("\"../Wap/GetAjaxBookList.aspx\" }, \"" + room + "\");", b.Body);

        b.Get("Display/Room2.aspx?roomid=" + room);
        Assert.Contains("<p>示例公司</p>", b.Body);
        Assert.Contains("<span id=\"lbl_roomname\">门牌室</span>", b.Body);
        Assert.Contains("url(template2/0.png)", b.Body);

        // The other door pages, the script and both default background images are served.
        foreach (string page in new[] { "Wap/Room2.aspx", "Wap/Room21.aspx", "Wap/Room3.aspx", "Wap/display.js", "Display/template1/0.png", "Display/template2/0.png" })
        {
            b.Get(page);
            Assert.True(b.Status == 200, page);
        }
        // The booking link on the door page leads to the mobile quick-booking page.
        Assert.Contains("href=\"../m/new.aspx\"", b.Get("Wap/newbook.aspx?roomid=" + room));
    }

    [Fact]
    public void Display_shows_the_rooms_own_image_when_there_is_one()
    {
        int room = Room("有图室");
        // Puts a copy of the default image under the room's id, so that Room2 picks the room's own
        // file.
        File.WriteAllBytes(Path.Combine(site.Folder, "Display", "template2", room + ".png"), File.ReadAllBytes(Path.Combine(site.Folder, "Display", "template2", "0.png")));
        Assert.Contains("url(template2/" + room + ".png)", new Browser(site).Get("Display/Room2.aspx?roomid=" + room));
        // Room1 keeps the default background even when a room image exists.
        Assert.Contains("url(template1/0.png)", new Browser(site).Get("Display/Room1.aspx?roomid=" + room));
    }

    [Fact]
    public void Room_json_gives_the_meeting_now_and_the_meetings_left_today()
    {
        int room = BookedRoom("甲室");
        Assert.Equal("{\"roomname\":\"甲室\"}", Json("Wap/GetRoom.aspx?roomid=" + room));

        string current = Json("Wap/GetAjaxCurrentBook.aspx?roomid=" + room);
        Assert.Equal("甲室进行中", Field(current, "intro"));
        // The end time is printed to the second, which only matches because now was cut to whole
        // seconds.
        Assert.Equal(Later(0.25).ToString("MM/dd/yyyy HH:mm:ss"), Field(current, "ends"));
        // The list leaves out the meeting in progress, the cancelled one and tomorrow's, so only
        // 甲室稍后 remains.
        Assert.Equal("甲室稍后", Field(Json("Wap/GetAjaxBookList.aspx?roomid=" + room), "intro"));
        string next = Json("Wap/GetNextBook.ashx?roomid=" + room);
        Assert.Equal("甲室稍后", Field(next, "intro"));
        Assert.Equal(Later(0.5).ToString("HH:mm"), Field(next, "begintime"));

        current = Json("GetAjaxCurrentBook.ashx?roomid=" + room);
        Assert.Equal("甲室进行中", Field(current, "intro"));
        // This endpoint appends a semicolon to the meeting type. The list endpoint does not.
        Assert.Equal("外部会议;", Field(current, "prop"));
        string list = Json("GetAjaxBookList.ashx?roomid=" + room);
        Assert.Equal("甲室稍后", Field(list, "intro"));
        // The stored department had a space, "研发 部". The answer has it removed.
        Assert.Equal("研发部", Field(list, "contactdept"));
        Assert.Equal("内部会议", Field(list, "prop"));
    }

    [Fact]
    public void All_rooms_json_lists_every_rooms_meetings_of_today_without_the_cancelled_ones()
    {
        int room = BookedRoom("乙室");
        string all = Json("Wap/GetAllRoom.ashx");
        // roomname here comes from the booking row, "room" plus the id, not from the room's
        // catalogue name.
        Assert.Contains("\"roomname\":\"room" + room + "\",\"intro\":\"乙室进行中\",\"prop\":\"外部会议\"", all);
        Assert.Contains("\"intro\":\"乙室稍后\",\"prop\":\"内部会议\"", all);
        Assert.DoesNotContain("乙室已取消", all);
        Assert.DoesNotContain("乙室明天", all);

        all = Json("Wap/ajax/GetAllBook.ashx");
        Assert.Contains("\"title\":\"乙室进行中\"", all);
        Assert.Contains("\"title\":\"乙室稍后\"", all);
        Assert.DoesNotContain("乙室已取消", all);
    }

    [Fact]
    public void A_repeating_booking_shows_on_the_door_on_each_day()
    {
        int room = Room("丙室");
        // The first occurrence started three days ago, one second before now, and lasts 61
        // seconds. A daily rule therefore puts today's occurrence in progress right now.
        Book(room, "每日站会", now.AddDays(-3).AddSeconds(-1), now.AddDays(-3).AddSeconds(60), rec: "FREQ=DAILY;INTERVAL=1");
        Assert.Equal("每日站会", Field(Json("Wap/GetAjaxCurrentBook.aspx?roomid=" + room), "intro"));
        Assert.Contains("\"title\":\"每日站会\"", Json("Wap/ajax/GetAllBook.ashx"));
        // The root-level endpoint returns [] for the repeating booking, while the Wap endpoint and
        // GetAllBook show it.
        Assert.Equal("[]", Json("GetAjaxCurrentBook.ashx?roomid=" + room));
    }

    [Fact]
    public void An_unknown_or_missing_room_is_answered_as_each_page_says()
    {
        // For an unknown room, every quoted field of the current-meeting answer is "0" except one
        // that is empty.
        Assert.Equal("0|0|0|0|0||0", Field(Json("Wap/GetAjaxCurrentBook.aspx?roomid=99999"), "\\w+"));
        Assert.Equal("[]", Json("Wap/GetAjaxBookList.aspx"));
        Assert.Equal("[]", Json("Wap/GetNextBook.ashx?roomid=99999"));
        // A numeric unknown room id returns [], while a non-numeric one returns an empty body.
        Assert.Equal("", Json("Wap/GetNextBook.ashx?roomid=x"));
        Assert.Equal("[]", Json("GetAjaxCurrentBook.ashx?roomid=99999"));
        Assert.Equal("", Json("GetAjaxBookList.ashx"));

        Assert.Equal("{\"roomname\":\"\"}", Json("Wap/GetRoom.aspx?roomid=99999"));
        Assert.Contains("<span id=\"lbl_roomname\"></span>", Json("Display/Room1.aspx?roomid=99999"));
        Assert.Contains("<span id=\"lbl_roomname\"></span>", Json("Display/Room2.aspx?roomid=99999"));
        Browser b = new Browser(site);
        // Without any roomid, Room1 still renders, with an empty name and the default image.
        b.Get("Display/Room1.aspx");
        Assert.Contains("<span id=\"lbl_roomname\"></span>", b.Body);
        Assert.Contains("url(template1/0.png)", b.Body);
    }
}
