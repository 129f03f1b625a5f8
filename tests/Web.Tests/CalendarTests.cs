/*
 * Tests that drive the booking site through a Browser against the shared Site fixture. Each test
 * seeds areas, resources and bookings straight into the database, then fetches or posts back pages
 * and checks the rendered HTML, JSON or plain answer. Area creates every test area on its first
 * call and waits for the site to list them. Book inserts a live booking and then patches extra
 * columns. User registers an account tied to an area. The area map is static, so whichever test
 * first calls Area pays for the setup and the restart.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;
using static Site;

/// <summary>
/// Calendars, free-room search, pickers, floor plan and room calendar JSON.
/// </summary>
[Collection("site")]
public class CalendarTests
{
    /// <summary>
    /// Fixture shared by the "site" collection; every query, registration and Browser in these
    /// tests goes through it.
    /// </summary>
    readonly Site site;
    /// <summary>
    /// Evaluated once, when the class is first used, so every test in the run places its bookings
    /// on the same day.
    /// </summary>
    static readonly DateTime Tomorrow = DateTime.Today.AddDays(1);

    public CalendarTests(Site site)
    {
        this.site = site;
    }

    /// <summary>
    /// Runs the query and converts the first cell of the first row to an int; it is used to read
    /// back ids just inserted.
    /// </summary>
    int Id(string sql, params object[] values)
    {
        return Convert.ToInt32(site.Query(sql, values).Rows[0][0]);
    }

    /// <summary>
    /// Null until the first Area call, then keyed by the second word of each setup line. It is
    /// static because xUnit builds a new CalendarTests instance for every test.
    /// </summary>
    static Dictionary<string, int[]> areas;

    /// <summary>
    /// The test area holding the named resource: its id, then its resources' ids. All are made at
    /// the first call; the site then restarts, as it caches the area list, until it lists them.
    /// </summary>
    int[] Area(string name)
    {
        if (areas == null)
        {
            areas = new Dictionary<string, int[]>();
            // Each line reads "type firstName [moreNames]". The area is named after the second
            // word, and every name after the type becomes a resource of that type. For example,
            // "room CurR1 CurR2 CurR3" gives the entry CurR1 → [area id, CurR1 id, CurR2 id, CurR3
            // id].
            foreach (string line in new[] { "room CalR1", "room CldR1", "room CurR1 CurR2 CurR3", "room ChartR1 ChartR2", "room ChartOther", "room MonthR1",
                "room TimesR1", "room PadR1", "room FreeR1 FreeR2", "room IsFreeR1", "room PopR1 PopR2", "pc PopPc1", "projector PopProj1", "room LayerR1", "room DataR1" })
            {
                string[] names = line.Split(' ');
                site.Query("insert into book_category_area(areaname, orderid) values(@p0, 0)", "area-" + names[1]);
                int[] ids = new int[names.Length];
                // The id is read back by name, so area names must be unique in the table.
                ids[0] = Id("select id from book_category_area where areaname=@p0", "area-" + names[1]);
                for (int i = 1; i < names.Length; i++)
                {
                    // Resource i gets orderid i and num 10*i, and only the first one has
                    // hasprojector set. This is why the tests expect CurR2 to show 20 and FreeR1
                    // to show a projector with a capacity of 10.
                    site.Query("insert into book_categories(catname, cattype, areaid, orderid, num, hasprojector) values(@p0, @p1, @p2, @p3, @p4, @p5)",
                        names[i], names[0], ids[0], i, 10 * i, i == 1 ? 1 : 0);
                    ids[i] = Id("select id from book_categories where catname=@p0", names[i]);
                }
                areas[names[1]] = ids;
            }
            // Writing web.config back unchanged makes ASP.NET restart the application, which drops
            // its cached area list.
            site.Edit("web.config", s => s);
            // Polls once a second for up to 60 tries until the PC picker lists the last area
            // created. If it never appears, the loop simply ends and setup goes on.
            for (int i = 0; i < 60 && !new Browser(site).Get("book/Pop_Pc.aspx?dt=2030-01-01&starttime=9:00&endtime=10:00").Contains("area-DataR1"); i++)
            {
                Thread.Sleep(1000);
            }
        }
        // Only second words of the setup lines are keys, so PopPc1 and PopProj1 work here while
        // names such as CurR2 do not.
        return areas[name];
    }

    /// <summary>
    /// A live booking of the room; set holds pairs of a column and its value.
    /// </summary>
    void Book(int room, DateTime begin, int minutes, string intro, params object[] set)
    {
        // The room name, contact and others2 are fixed, and process 1 makes the booking live.
        // Tests pass "process" with 2 or 4 to create bookings that the pages must ignore.
        site.Query("insert into book_booklist(roomid, roomname, begintime, endtime, intro, contactname, contactdept, contacttel, process, others2) values(@p0, 'R', @p1, @p2, @p3, 'Contact', '', '', 1, '内部会议')",
            room, begin, begin.AddMinutes(minutes), intro);
        // Taking max(id) finds the row just inserted. This relies on tests in one xUnit collection
        // running one at a time.
        int id = Id("select max(id) from book_booklist");
        for (int i = 0; i < set.Length; i += 2)
        {
            // The values in set are read in pairs, with the column name at even indexes and its
            // value after it; an odd count throws at set[i + 1].
            site.Query("update book_booklist set " + set[i] + "=@p1 where id=@p0", id, set[i + 1]);
        }
    }

    Browser User(string name, int aid)
    {
        // Every test user gets the password "pw". Setting aid is what makes the area-scoped pages
        // below show that user's area.
        Browser b = site.Register(name, "pw", name + "@example.com");
        site.Query("update users_users set aid=@p0 where username=@p1", aid, name);
        return b;
    }

    [Fact]
    public void Calendar_My_shows_the_own_and_attended_meetings_coloured_by_type_and_navigates()
    {
        int[] a = Area("CalR1");
        Browser b = User("cal1", a[0]);
        int uid = Id("select uid from users_users where username='cal1'");
        // Four bookings: one owned through userid, one where cal1 is a whole entry in the attend
        // list, one where "xcal1;" does not count as cal1, and one owned but with process 2.
        Book(a[1], Tomorrow.AddHours(9), 60, "MineInternal", "userid", uid);
        Book(a[1], Tomorrow.AddHours(11), 60, "Invited", "attend", "x;cal1;", "others2", "外部会议");
        Book(a[1], Tomorrow.AddHours(13), 60, "Others", "attend", "xcal1;");
        Book(a[1], Tomorrow.AddHours(15), 60, "Cancelled", "userid", uid, "process", 2);

        b.Get("book/Calendar_My.aspx");
        // The colour follows others2: the default value and the value set for "Invited" must
        // render as different backgrounds.
        Assert.Matches("background:#3399CC[^>]*>09:00-10:00 MineInternal<", b.Body);
        Assert.Matches("background:#FF99CC[^>]*>11:00-12:00 Invited<", b.Body);
        Assert.DoesNotContain("Others", b.Body);
        Assert.DoesNotContain("Cancelled", b.Body);

        string day = Tomorrow.AddDays(7).ToString("yyyy-MM-dd");
        // Posting the DayPilot control's "navigate|date" argument moves the view to the week of
        // that date, which leaves out tomorrow's meetings.
        b.PostBack(null, F("__EVENTTARGET", "ctl00$cont_form$DayPilotCalendar1", "__EVENTARGUMENT", "navigate|" + day), null);
        Assert.Contains("<th>" + day, b.Body);
        Assert.DoesNotContain("MineInternal", b.Body);
    }

    [Fact]
    public void Cld_shows_one_persons_meetings_and_an_empty_date_means_today()
    {
        int[] a = Area("CldR1");
        // "cld;" matches the username cld, while "xcld;" must not be read as an attendance by cld.
        Book(a[1], Tomorrow.AddHours(9), 60, "ForCld", "attend", "cld;");
        Book(a[1], Tomorrow.AddHours(10), 60, "ForXcld", "attend", "xcld;");

        Browser b = new Browser(site);
        b.Get("book/Cld.aspx?username=cld");
        // The default day span does not reach tomorrow; choosing 7 days in the next postback
        // brings the booking into view.
        Assert.DoesNotContain("ForCld", b.Body);
        b.PostBack(null, F("ddl_selectdays", "7", "__EVENTTARGET", "ddl_selectdays"), null);
        Assert.Contains("09:00-10:00 ForCld[ Contact ,ID", b.Body);
        Assert.DoesNotContain("ForXcld", b.Body);

        string today = DateTime.Today.ToString("yyyy-MM-dd");
        // Submitting an empty date falls back to today, both in the text box and in the calendar
        // header.
        b.PostBack(null, F("TextBox1", ""), "Button1");
        Assert.Contains("value=\"" + today + "\"", b.Body);
        Assert.Contains("<th>" + today, b.Body);
        b.PostBack(null, F("TextBox1", "", "ddl_selectdays", "5", "__EVENTTARGET", "ddl_selectdays"), null);
        Assert.Contains("09:00-10:00 ForCld", b.Body);
        // The username is echoed back HTML-encoded, so "R&D" shows as R&amp;D.
        Assert.Contains(">R&amp;D</span>", b.Get("book/Cld.aspx?username=R%26D"));
    }

    [Fact]
    public void CurrentMeeting_shows_each_rooms_current_and_next_meeting_of_today()
    {
        int[] a = Area("CurR1");
        DateTime now = DateTime.Now;
        // Times are relative to now. NowOne runs from 5 minutes ago to 2 minutes ahead, and
        // NextOne starts in 3 minutes. For CurR2, the booking covering now has process 4, so only
        // NextTwo counts. CurR3 has no bookings and is free in both columns.
        Book(a[1], now.AddMinutes(-5), 7, "NowOne");
        Book(a[1], now.AddMinutes(3), 1, "NextOne");
        Book(a[2], now.AddMinutes(4), 1, "NextTwo");
        Book(a[2], now.AddMinutes(-5), 7, "CancelledTwo", "process", 4);
        Browser b = User("cur1", a[0]);

        // Runs of whitespace are collapsed so that the row markup can be matched as a single
        // string.
        string rows = Regex.Replace(b.Get("book/CurrentMeeting.aspx"), "\\s+", " ");
        Assert.Contains("<td>CurR1</td><td>10</td><td><div class=busy>" + now.AddMinutes(-5).ToString("HH:mm") + "--" + now.AddMinutes(2).ToString("HH:mm") + " Contact NowOne</div></td><td><div class=busy>" + now.AddMinutes(3).ToString("HH:mm"), rows);
        Assert.Matches("<td>CurR2</td><td>20</td><td><div class=free>空闲</div></td><td><div class=busy>[^<]* Contact NextTwo</div>", rows);
        Assert.Contains("<td>CurR3</td><td>30</td><td><div class=free>空闲</div></td><td><div class=free>空闲</div>", rows);
    }

    [Fact]
    public void Chart_gives_each_room_of_the_area_the_share_left_of_its_current_meeting()
    {
        int[] a = Area("ChartR1");
        int[] other = Area("ChartOther");
        // The meeting is halfway through its 60 minutes, so about 50 remains. The regex accepts 48
        // to 50 to allow for minutes passing and for rounding.
        Book(a[1], DateTime.Now.AddMinutes(-30), 60, "Half");
        Browser b = User("chart1", a[0]);

        b.Get("book/Chart.aspx");
        Assert.Matches("\\{\"NAME\":\"ChartR1\",\"count\":(4[89]|50)\\},\\{\"NAME\":\"ChartR2\",\"count\":0\\}\\]", b.Body);
        // Choosing another area in the dropdown re-renders the data source with only that area's
        // rooms.
        b.PostBack(null, F("ddl_area", other[0].ToString(), "__EVENTTARGET", "ctl00$cont_form$area1$ddl_area"), null);
        Assert.Contains("var dataSource = [{\"NAME\":\"ChartOther\",\"count\":0}];", b.Body);
    }

    [Fact]
    public void MonthlyView_and_room_cal_show_a_rooms_month_and_stay_on_their_page()
    {
        int[] a = Area("MonthR1");
        // The booking falls on the 10th of next month at 09:00, outside the current month's view.
        DateTime next = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1).AddMonths(1);
        Book(a[1], next.AddDays(9).AddHours(9), 60, "NextMonth");
        Book(a[1], next.AddDays(9).AddHours(11), 60, "Gone", "process", 2);
        Browser b = User("month1", a[0]);

        b.Get("book/MonthlyView.aspx");
        b.PostBack(null, F("ddl_room", a[1].ToString(), "__EVENTTARGET", "ctl00$cont_form$ddl_room"), null);
        // Choosing a room redirects to a URL carrying roomid. The records are still empty because
        // the booking lies in the next month.
        Assert.Contains("MonthlyView.aspx?roomid=" + a[1], b.Url);
        Assert.Contains("var records=[];", b.Body);
        // btn_next moves to the first day of the next month, where the live booking appears and
        // the process 2 one does not.
        b.PostBack(null, F(), "btn_next");
        Assert.EndsWith("MonthlyView.aspx?dt=" + next.ToString("yyyy-MM-dd"), b.Url);
        string d = next.AddDays(9).ToString("yyyy-MM-dd");
        Assert.Contains("\"begintime\":\"" + d + " 09:00:00\",\"endtime\":\"" + d + " 10:00:00\",\"title\":\"NextMonth\"", b.Body);
        Assert.DoesNotContain("Gone", b.Body);

        b.Get("book/room_cal.aspx");
        // room_cal preselects the area's only room, a[1], without any roomid in the URL.
        Assert.Contains("selected=\"selected\" value=\"" + a[1] + "\"", b.Body);
        b.PostBack(null, F(), "btn_next");
        Assert.EndsWith("room_cal.aspx?dt=" + next.ToString("yyyy-MM-dd"), b.Url);
        Assert.Contains("\"title\":\"NextMonth\"", b.Body);
        b.PostBack(null, F(), "btn_prev");
        Assert.EndsWith("room_cal.aspx?dt=" + next.AddMonths(-1).ToString("yyyy-MM-dd"), b.Url);
    }

    [Fact]
    public void Month_Times_counts_each_departments_live_meetings_a_day()
    {
        int[] a = Area("TimesR1");
        DateTime day = DateTime.Today;
        Book(a[1], day.AddHours(1), 30, "T1", "contactdept", "TimesDept");
        Book(a[1], day.AddHours(2), 30, "T2", "contactdept", "TimesDept");
        // T3 has process 2, so TimesDept counts 2 meetings today. T4 checks that a department name
        // containing markup is encoded.
        Book(a[1], day.AddHours(3), 30, "T3", "contactdept", "TimesDept", "process", 2);
        Book(a[1], day.AddHours(4), 30, "T4", "contactdept", "R<b>D");
        Browser b = User("times1", a[0]);

        b.Get("book/Month_Times.aspx");
        Assert.Contains("<td class=\"tbheader hd\">TimesDept</td>", b.Body);
        Assert.Contains("<td class=\"tbheader hd\">R&lt;b&gt;D</td>", b.Body);
        Assert.Contains("ViewMeeting.aspx?dept=TimesDept&dt=" + day.ToString("yyyy-MM-dd") + "','1000','550','查看会议');return false;\" class=contleave>2</div>", b.Body);
        // The link for next month: day.Month % 12 + 1 turns 5 into 6 and 12 into 1. That month has
        // no TimesDept bookings, so its header disappears.
        b.PostBack(null, F("__EVENTTARGET", "ctl00$cont_form$lb_m" + (day.Month % 12 + 1)), null);
        Assert.DoesNotContain("TimesDept", b.Body);
    }

    [Fact]
    public void Pad_lists_todays_live_meetings()
    {
        int[] a = Area("PadR1");
        Book(a[1], DateTime.Today.AddHours(8), 30, "PadMeeting");
        Book(a[1], DateTime.Today.AddHours(9), 30, "PadCancelled", "process", 2);

        string body = User("pad1", a[0]).Get("book/Pad.aspx");
        Assert.Contains("<td>08:00</td><td>08:30</td><td>PadMeeting</td><td>Contact</td>", body);
        Assert.DoesNotContain("PadCancelled", body);
    }

    [Fact]
    public void FreeSearch_finds_the_free_rooms_by_features_and_capacity_and_sees_recurrences_when_enabled()
    {
        int[] a = Area("FreeR1");
        Book(a[1], Tomorrow.AddHours(9), 60, "Busy");
        // A daily recurrence that began three days before tomorrow at 14:00, so one occurrence
        // falls on tomorrow 14:00 to 15:00 in FreeR2.
        Book(a[2], Tomorrow.AddDays(-3).AddHours(14), 60, "Daily", "rec", "FREQ=DAILY;INTERVAL=1");
        Browser b = User("free1", a[0]);
        string date = Tomorrow.ToString("yyyy-MM-dd");

        b.PostBack("book/FreeSearch.aspx", F("txt_startdate", date, "ddl_starttime", "09:00", "ddl_endtime", "10:00"), "Button3");
        // FreeR1 is the one with a projector and holds 10. FreeR2 is free, and its quick-booking
        // link carries the URL-encoded slot.
        Assert.Contains("<td>FreeR1 投影仪,人数10</td><td><font color=red>使用中Busy</font></td>", b.Body);
        Assert.Contains("<td>FreeR2 人数20</td><td><font color=green>空闲中Free  <a href=addbook.aspx?date=" + date + "&from=" + date + "+09%3a00&to=" + date + "+10%3a00&roomid=" + a[2] + ">快速预定</a>", b.Body);
        // A capacity of 15 leaves out FreeR1 (10). The next search drops the capacity and requires
        // a projector, which leaves out FreeR2.
        b.PostBack(null, F("txt_num", "15"), "Button3");
        Assert.DoesNotContain("<td>FreeR1", b.Body);
        b.PostBack(null, F("txt_num", "", "ctl00$cont_form$cb_hasprojector", "on"), "Button3");
        Assert.DoesNotContain("<td>FreeR2", b.Body);

        b.PostBack("book/FreeSearch.aspx", F("txt_startdate", date, "ddl_starttime", "14:00", "ddl_endtime", "15:00"), "Button3");
        Assert.Contains("<td>FreeR2 人数20</td><td><font color=red>使用中Busy", b.Body);
        // Rewrites the digit of enableFormRecycle in tool.xml. The finally block restores 1 even
        // when the assertion fails. With 0, the recurring booking is ignored and FreeR2 shows as
        // free.
        Action<string> recurrence = on => site.Edit("app_data/tool.xml", s => Regex.Replace(s, "(<name>enableFormRecycle</name>\\s*<value>)\\d", "${1}" + on));
        recurrence("0");
        try
        {
            b.PostBack("book/FreeSearch.aspx", F("txt_startdate", date, "ddl_starttime", "14:00", "ddl_endtime", "15:00"), "Button3");
            Assert.Contains("<td>FreeR2 人数20</td><td><font color=green>空闲中Free", b.Body);
        }
        finally
        {
            recurrence("1");
        }
    }

    [Fact]
    public void IsFree_answers_1_for_a_free_slot_and_0_for_a_clash_and_in_edit_mode_ignores_the_old_slot()
    {
        int[] a = Area("IsFreeR1");
        Book(a[1], Tomorrow.AddHours(9), 60, "Held");
        Book(a[1], Tomorrow.AddHours(11), 60, "Dropped", "process", 2);
        Browser b = new Browser(site);
        // "%20" is the encoded space between the date and the time in the start and end
        // parameters.
        string d = Tomorrow.ToString("yyyy-MM-dd") + "%20";
        Func<string, string, string, string> ask = (from, to, more) => b.Get("book/IsFree.aspx?type=room&roomid=" + a[1] + "&start=" + d + from + "&end=" + d + to + more);

        // 09:30 to 10:30 overlaps the live 09:00 to 10:00 booking, so the answer is 0.
        Assert.Equal("0", ask("09:30", "10:30", ""));
        // 10:00 to 11:30 only touches the end of the held booking, and it overlaps a process 2
        // booking, so the answer is 1.
        Assert.Equal("1", ask("10:00", "11:30", ""));
        string old = "&mod=edit&ostart=" + d + "09:00&oend=" + d + "10:00";
        // In edit mode the old slot, 09:00 to 10:00, is left out, so the same range is free.
        // Moving the old slot to 13:00 to 14:00 brings the clash back for 08:00 to 09:30.
        Assert.Equal("1", ask("09:30", "10:30", old));
        Assert.Equal("0", ask("08:00", "09:30", old.Replace("09:00", "13:00").Replace("10:00", "14:00")));
    }

    [Fact]
    public void Resource_pickers_list_the_areas_rooms_pcs_and_projectors_free_or_clashing()
    {
        int[] rooms = Area("PopR1");
        int[] pcs = Area("PopPc1");
        int[] projectors = Area("PopProj1");
        // A room booking with pcid set also occupies PopPc1 for that hour, so the PC picker
        // reports a clash.
        Book(rooms[1], Tomorrow.AddHours(9), 60, "PopRoom", "pcid", pcs[1]);
        Browser b = User("pop1", pcs[0]);
        string slot = "?dt=" + Tomorrow.ToString("yyyy-MM-dd") + "&starttime=09:00&endtime=10:00";

        string body = b.Get("book/Pop_Room.aspx" + slot + "&roomid=" + rooms[2]);
        // The first room's row shows √ for its projector flag and a clash for the booked hour. The
        // pick call hands back the room's id, name and area id.
        Assert.Contains("pick({ hf_roomid: \"" + rooms[1] + "\", hf_roomname: \"PopR1\", txt_room: \"PopR1\", hf_aid: \"" + rooms[0] + "\" });'>PopR1</a></td><td>10</td><td>√</td><td></td><td></td><td></td><td><font color=red>冲突</font>", body);
        Assert.Contains(">PopR2</a></td><td>20</td><td></td><td></td><td></td><td></td><td><font color=green>空闲</font>", body);
        Assert.Contains("pick({ hf_pcid: \"" + pcs[1] + "\", txt_pc: \"PopPc1\" });'>PopPc1</a></td><td><font color=red>冲突</font>", b.Get("book/Pop_Pc.aspx" + slot));
        // The projector picker switches to the projector area through a dropdown postback.
        b.PostBack("book/Pop_Projector.aspx" + slot, F("ddl_area", projectors[0].ToString(), "__EVENTTARGET", "ddl_area"), null);
        Assert.Contains("pick({ hf_projectorid: \"" + projectors[1] + "\", txt_projector: \"PopProj1\" });'>PopProj1</a></td><td><font color=green>空闲</font>", b.Body);
    }

    [Fact]
    public void User_pickers_find_users_and_hand_back_every_chosen_one()
    {
        site.Query("insert into users_dept(catname, orderid) values(@p0, 99)", "PickDept");
        site.Register("pick2", "pw", "pick2@example.com");
        site.Query("update users_users set department=@p0 where username='pick2'", "R'D");
        Browser b = site.Register("pick1", "pw", "pick1@example.com");
        int uid = Id("select uid from users_users where username='pick1'"), uid2 = Id("select uid from users_users where username='pick2'");

        b.Get("book/Popup2.aspx?t=open");
        b.PostBack(null, F("txtAD", "pick"), "Search");
        Assert.Matches("name=\"BhMover1\\$left\"><option value=\"0\">pick1 Dpick1（）</option><option value=\"1\">pick2 Dpick2（R&#39;D）</option></select>", b.Body);
        // Option 0 is moved twice. After pick1 leaves the left list, pick2 becomes option 0, so
        // both users are chosen.
        b.PostBack(null, F("BhMover1$left", "0", "BhMover1$move", ">"), null);
        b.PostBack(null, F("BhMover1$left", "0", "BhMover1$move", ">"), null);
        b.PostBack(null, F(), "Close");
        // Each chosen user is serialized as uid$username$display$dept$$email$ and ends with ';'.
        // Close passes the whole string to the opener.
        Assert.Contains("window.opener.SetOpValue('" + uid + "$pick1$pick1 D$$$pick1@example.com$;" + uid2 + "$pick2$pick2 D$R\\u0027D$$pick2@example.com$;'); window.close();", b.Body);

        b.PostBack("book/Searchusers.aspx", F("txt_search", "pick1"), "btn_search");
        Assert.Contains("return add(\"pick1@example.com\");'>pick1 D</a>", b.Body);
        Assert.Contains("[\"pick1\",\"pick1 D\",\"pick1@example.com\",\"\",\"0\",\"\"]", b.Get("book/json_users.aspx"));
        Assert.Contains("{\"href\":\"#\",\"link\":\"false\",\"text\":\"PickDept\",\"tags\":\"PickDept\"}", b.Get("book/json_dept.aspx"));
    }

    [Fact]
    public void RoomLayer_shows_the_areas_rooms_at_their_saved_places_and_lets_administrators_move_them()
    {
        int[] a = Area("LayerR1");
        User("layer1", a[0]);
        site.MakeAdmin("layer1");
        Browser admin = site.Login("layer1", "pw");
        Browser user = User("layer2", a[0]);

        admin.Get("book/RoomLayer.aspx");
        Assert.Contains("<div class=\"room\" data-id=\"" + a[1] + "\">LayerR1<br />(10人)</div>", admin.Body);
        Assert.Contains("var layout = [];", admin.Body);
        Assert.Contains("保存布局", admin.Body);
        // The second save overwrites the first, so users see left 310, not 300.
        string json = "[{\"id\":" + a[1] + ",\"left\":300,\"top\":120}]";
        admin.Get("book/SaveRoomLayer.aspx?aid=" + a[0] + "&json=" + Uri.EscapeDataString(json));
        // A successful save answers with an empty body.
        Assert.Equal("", admin.Body);
        admin.Get("book/SaveRoomLayer.aspx?aid=" + a[0] + "&json=" + Uri.EscapeDataString(json.Replace("300", "310")));

        user.Get("book/RoomLayer.aspx");
        Assert.Contains("var layout = " + json.Replace("300", "310") + ";", user.Body);
        // The same page hides the save button from a user who is not an administrator.
        Assert.DoesNotContain("保存布局", user.Body);
    }

    [Fact]
    public void Room_calendar_json_lists_the_rooms_live_meetings_from_yesterday_or_from_dt_for_dayspan_days()
    {
        int[] a = Area("DataR1");
        Book(a[1], Tomorrow.AddHours(9), 60, "DataMeeting");
        Book(a[1], Tomorrow.AddHours(11), 60, "DataGone", "process", 4);
        Book(a[1], Tomorrow.AddDays(3).AddHours(9), 60, "DataLater");
        Browser b = new Browser(site);
        string day = Tomorrow.ToString("yyyy-MM-dd");

        // With no dt, data1 lists the room's live meetings with full date-times and skips the
        // process 4 booking.
        b.Get("data1.ashx?roomid=" + a[1]);
        Assert.Contains("\"title\":\"DataMeeting Contact\",\"day1\":\"" + day + "\",\"starttime\":\"" + day + " 09:00:00\",\"endtime\":\"" + day + " 10:00:00\"", b.Body);
        Assert.DoesNotContain("DataGone", b.Body);
        // With dt set to tomorrow and dayspan 2, the meeting three days later is outside the span,
        // and times are given without the date.
        b.Get("data2.ashx?roomid=" + a[1] + "&dt=" + day + "&dayspan=2");
        Assert.Contains("\"title\":\"DataMeeting Contact\",\"day1\":\"" + day + "\",\"starttime\":\"09:00:00\",\"endtime\":\"10:00:00\"", b.Body);
        Assert.DoesNotContain("DataLater", b.Body);
    }
}
