/*
 * Tests the report pages end to end. Each test writes areas, rooms and meetings straight into the
 * database through Site.Query, signs in a newly registered user, then reads pages or JSON through
 * a Browser and checks counts, hour sums and exported rows. Across these checks, meetings booked
 * with process 2 or 4 are expected to drop out, and those with 1, 3 or 5 to count. Tests keep
 * their data apart on the shared database in three ways: by dates no other test uses (2001, or the
 * year Y), by fresh areas, or by subtracting counts taken before booking.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using MiniExcelLibs;
using Xunit;
using static Site;

/// <summary>
/// The reports of Book/Report and the export to .xlsx.
/// </summary>
[Collection("site")]
public class ReportTests
{
    /// <summary>
    /// The one Site that every test of the "site" collection shares, handed in by xUnit. Its
    /// database outlives each test.
    /// </summary>
    readonly Site site;
    static readonly int Y = DateTime.Today.Year - 5;  // a year the report pages offer and no other test books in

    public ReportTests(Site site)
    {
        this.site = site;
    }

    /// <summary>
    /// A new area with a room for each name; returns the area id and the room ids.
    /// </summary>
    int[] Area(params string[] rooms)
    {
        // The Guid suffix makes the area name unique, so the lookup by name below finds only this
        // area.
        string name = "区" + Guid.NewGuid().ToString("N");
        site.Query("insert into book_category_area(areaname, areavalue, orderid, isdefault) values(@p0, @p0, 50, 0)", name);
        List<int> ids = new List<int> { (int)site.Query("select id from book_category_area where areaname=@p0", name).Rows[0][0] };
        foreach (string r in rooms)
        {
            // Each room gets capacity 10 in num, which the month analysis table shows. Its id is
            // read as the largest id right after its insert.
            site.Query("insert into book_categories(catname, cattype, areaid, orderid, num) values(@p0, 'room', @p1, 1, 10)", r, ids[0]);
            ids.Add((int)site.Query("select max(id) from book_categories").Rows[0][0]);
        }
        // Index 0 is the area id and index i the id of the i-th named room, e.g. Area("MA", "MB")
        // gives [area, MA, MB].
        return ids.ToArray();
    }

    /// <summary>
    /// The meeting ends minutes after begin. dept fills both the contact name and the contact
    /// department, and numbers (attendees) is stored as text.
    /// </summary>
    void Book(DateTime begin, int minutes, string room, int roomid, string dept, int aid, int process = 1, string intro = "", string others1 = "", string others2 = "", int numbers = 1)
    {
        site.Query("insert into book_booklist(begintime, endtime, roomname, roomid, contactname, contactdept, aid, process, intro, others1, others2, numbers) values(@p0, @p1, @p2, @p3, @p4, @p4, @p5, @p6, @p7, @p8, @p9, @p10)",
            begin, begin.AddMinutes(minutes), room, roomid, dept, aid, process, intro, others1, others2, numbers.ToString());
    }

    [Fact]
    public void Dashboard_counts_rooms_and_departments_top_nine_and_others_hours_months_and_lengths()
    {
        Browser b = site.Register("rep1", "pw", "rep1@example.com");
        // With no span chosen, the start date defaults to 180 days before today.
        Assert.Contains("id=\"dt1\" value=\"" + DateTime.Today.AddDays(-180).ToString("yyyy-MM-dd") + "\"", b.Get("Report/default.aspx"));
        Assert.Contains("ajax/data.ashx?t=", b.Body);

        // rooms and departments D0..D10: D0 three meetings (one of two hours), D1 two, the others one each
        for (int i = 0; i < 11; i++)
        {
            Book(new DateTime(2001, 1, 10, 9, 0, 0), 60, "D" + i, 0, "D" + i, 0);
        }
        // D0's February meetings have processes 3 and 5; D1's have 1, 2 and 4; March 1 and DNow
        // fall outside the span used below.
        Book(new DateTime(2001, 2, 10, 9, 0, 0), 120, "D0", 0, "D0", 0, 3);
        Book(new DateTime(2001, 2, 11, 9, 0, 0), 60, "D0", 0, "D0", 0, 5);
        Book(new DateTime(2001, 2, 12, 9, 0, 0), 60, "D1", 0, "D1", 0);
        Book(new DateTime(2001, 2, 13, 9, 0, 0), 60, "D1", 0, "D1", 0, 2);
        Book(new DateTime(2001, 2, 14, 9, 0, 0), 60, "D1", 0, "D1", 0, 4);
        Book(new DateTime(2001, 3, 1, 9, 0, 0), 60, "D1", 0, "D1", 0);
        Book(DateTime.Now, 60, "DNow", 0, "DNow", 0);

        // The span takes in January and February 2001, but not March 1.
        Func<string, string> data = t => b.Get("Report/ajax/data.ashx?t=" + t + "&dt1=2001-01-01&dt2=2001-02-28");
        foreach (string t in new[] { "times", "depttimes" })
        {
            string json = data(t);
            // Ten entries: D0 with 3, D1 with 2 (processes 2 and 4 dropped), seven of the nine
            // one-meeting departments D2..D10, then a last entry holding the remaining two.
            Assert.Equal(10, Regex.Matches(json, "\"name\"").Count);
            Assert.StartsWith("[{\"name\":\"D0\",\"value\":3},{\"name\":\"D1\",\"value\":2},", json);
            Assert.EndsWith("{\"name\":\"其它\",\"value\":2}]", json);
        }
        // This sums hours rather than meetings: D0 has 1 + 2 + 1 = 4.
        Assert.StartsWith("[{\"name\":\"D0\",\"value\":4},{\"name\":\"D1\",\"value\":2},", data("during"));
        Assert.StartsWith("[{\"name\":\"D0\",\"value\":4},{\"name\":\"D1\",\"value\":2},", data("deptduring"));
        // February's 3 are D0's two meetings and D1's one counted meeting.
        Assert.Equal("[{\"name\":\"2001-01\",\"value\":11},{\"name\":\"2001-02\",\"value\":3}]", data("trending"));
        string lengths = data("meetingduring");
        // The eleven January hours plus the two one-hour February meetings make 13.
        Assert.Contains("{\"name\":\"60分钟\",\"value\":13,\"group\":\"时长\"}", lengths);
        Assert.Contains("{\"name\":\"120分钟\",\"value\":1,\"group\":\"时长\"}", lengths);
        // A span with no meetings gives an empty body, not an empty array.
        Assert.Equal("", b.Get("Report/ajax/data.ashx?t=times&dt1=2001-04-01&dt2=2001-04-30"));

        // without a span: from January three years back to next January
        Assert.Contains("\"name\":\"DNow\"", b.Get("Report/ajax/data.ashx?t=times"));
        // Body still holds the last reply; the default span leaves out 2001.
        Assert.DoesNotContain("\"name\":\"D0\"", b.Body);
    }

    [Fact]
    public void Day_strip_counts_five_days_and_lists_the_chosen_day_and_the_older_copy_links_to_itself()
    {
        int[] a = Area("Strip");
        Browser b = site.Register("rep2", "pw", "rep2@example.com");
        // Reads the number inside each hl_ link, in page order, as one count per day of the strip.
        Func<Browser, int[]> counts = x => Regex.Matches(x.Body, "hl_\\w+\" data=\"[^\"]*\" href=\"[^\"]*\">(\\d+)<").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).ToArray();
        b.Get("Report/data_list.aspx");
        // Other tests may book near today, so the check compares differences from these counts.
        int[] before = counts(b);
        DateTime today = DateTime.Today.AddHours(23);
        Book(today.AddDays(-1), 30, "Strip", a[1], "S", a[0], intro: "昨天的会");
        Book(today, 30, "Strip", a[1], "S", a[0], intro: "今天的会");
        Book(today, 30, "Strip", a[1], "S", a[0], 3, intro: "改过的会");
        Book(today, 30, "Strip", a[1], "S", a[0], 2, intro: "取消的会");
        Book(today.AddDays(3), 30, "Strip", a[1], "S", a[0], 4, intro: "管理员取消");
        Book(today.AddDays(3), 30, "Strip", a[1], "S", a[0], 5, intro: "后天之后");

        b.Get("Report/data_list.aspx");
        // The strip runs from yesterday to three days ahead: yesterday 1, today 2 (processes 1 and
        // 3, with 2 dropped), two empty days, then 1, where process 5 counts and 4 does not.
        Assert.Equal(new[] { 1, 2, 0, 0, 1 }, counts(b).Zip(before, (x, y) => x - y).ToArray());
        // The weekday character is picked from the string by DayOfWeek, whose Sunday is 0.
        Assert.Contains(DateTime.Today.ToString("M/d") + ",周" + "日一二三四五六"[(int)DateTime.Today.DayOfWeek], b.Body);
        Assert.Contains("今天的会", b.Body);
        Assert.Contains("改过的会", b.Body);
        Assert.DoesNotContain("取消的会", b.Body);
        Assert.DoesNotContain("昨天的会", b.Body);

        string day3 = DateTime.Today.AddDays(3).ToString("yyyy-MM-dd");
        Assert.Contains("href=\"data_list.aspx?dt=" + day3 + "\"", b.Body);
        int[] strip = counts(b);
        b.Get("Report/data_list.aspx?dt=" + day3);
        // Each meeting begins at 23:00, so the day list shows that start time.
        Assert.Contains("<td>23:00</td>", b.Body);
        Assert.Contains("后天之后", b.Body);
        Assert.DoesNotContain("今天的会", b.Body);
        Assert.DoesNotContain("管理员取消", b.Body);

        b.Get("Report/default.2.aspx");
        // The older copy shows the same strip, and its day links point back to default.2.aspx.
        Assert.Equal(strip, counts(b));
        Assert.Contains("href=\"default.2.aspx?dt=" + day3 + "\"", b.Body);
        Assert.Contains("后天之后", b.Get("Report/default.2.aspx?dt=" + day3));
    }

    [Fact]
    public void Month_analysis_sums_hours_per_room_and_meetings_and_attendees_per_item_of_the_chosen_month()
    {
        int[] a = Area("MA", "MB");
        DateTime march = new DateTime(Y, 3, 5, 9, 0, 0);
        // MA gets 90 minutes with process 1 and 60 with process 3, both counted. Its process 2
        // meeting with 100 attendees is dropped, and MB's only meeting falls in April.
        Book(march, 90, "MA", a[1], "M", a[0], others1: "茶水服务;设备支持;", others2: "外部会议;", numbers: 5);
        Book(march.AddDays(1), 60, "MA", a[1], "M", a[0], 3, others1: "茶水服务;", others2: "内部会议;", numbers: 3);
        Book(march.AddDays(2), 60, "MA", a[1], "M", a[0], 2, others1: "茶水服务;", numbers: 100);
        Book(march.AddMonths(1), 60, "MB", a[2], "M", a[0], others1: "茶水服务;", numbers: 100);
        Browser b = site.Register("rep3", "pw", "rep3@example.com");
        b.Get("Report/DataAnalyze.aspx");
        Assert.Contains("<option selected=\"selected\" value=\"" + DateTime.Today.Month + "\">", b.Body);

        // ddl_month posts back as __EVENTTARGET, with the year and month set.
        b.PostBack("Report/DataAnalyze.aspx", F("ddl_year", Y.ToString(), "ddl_month", "3"), "ddl_month");
        // Fields inside the master page have names ending in "$" plus n.
        Func<string, string> hidden = n => Regex.Match(b.Body, "name=\"[^\"]*\\$" + n + "\" value=\"([^\"]*)\"").Groups[1].Value;
        string[] rooms = hidden("hf_roomids").Split(','), hours = hidden("hf_hours").Split(',');
        // Parallel comma lists: MA has 1.5 + 1 = 2.5 hours, and MB, booked only in April, has an
        // empty entry.
        Assert.Equal("2.500000", hours[Array.IndexOf(rooms, a[1].ToString())]);
        Assert.Equal("", hours[Array.IndexOf(rooms, a[2].ToString())]);
        Assert.Equal("茶水服务,设备支持", hidden("hf_it"));
        Assert.Contains("<td>MB</td><td>10</td>", b.Body);
        // Rows give meetings and attendees per item, e.g. 5 + 3 = 8 for the item in both counted
        // meetings. Items from others2 are counted the same way.
        Assert.Contains("<tr><td>茶水服务</td><td>2</td><td>8</td></tr>", b.Body);
        Assert.Contains("<tr><td>设备支持</td><td>1</td><td>5</td></tr>", b.Body);
        Assert.Contains("<tr><td>外部会议</td><td>1</td><td>5</td></tr>", b.Body);
        Assert.Contains("<tr><td>内部会议</td><td>1</td><td>3</td></tr>", b.Body);
    }

    [Fact]
    public void Area_month_charts_rate_rooms_and_show_lengths_days_and_hours_of_the_area_and_month()
    {
        // RX lies in another area but is booked in the same month, to show that the charts stay
        // within the chosen area.
        int[] a = Area("RA", "RB"), other = Area("RX");
        DateTime march = new DateTime(Y, 3, 5, 9, 0, 0);
        Book(march, 60, "RA", a[1], "R", a[0]);
        Book(march, 30, "RA", a[1], "R", a[0], 5);
        Book(march.AddDays(1), 60, "RB", a[2], "R", a[0]);
        Book(march.AddDays(1), 60, "RB", a[2], "R", a[0], 4);
        Book(march.AddMonths(1), 60, "RB", a[2], "R", a[0]);
        Book(march, 60, "RX", other[1], "R", other[0]);
        Browser b = site.Register("rep4", "pw", "rep4@example.com");
        // Putting the user in the area makes each chart page preselect it.
        site.Query("update users_users set aid=@p0 where username='rep4'", a[0]);

        foreach (string page in new[] { "Rating:rating", "Timing:timing", "Treading:trending", "UsingRating:userate" })
        {
            b.Get("Report/" + page.Split(':')[0] + ".aspx");
            Assert.Contains("<option selected=\"selected\" value=\"" + a[0] + "\">", b.Body);
            // By default the page dates the current month on day 2 and makes its month button
            // green.
            Assert.Contains("lbl_dt\">" + DateTime.Today.Year + "-" + DateTime.Today.Month + "-2<", b.Body);
            Assert.Contains("btn btn-flat btn-xs bg-green\" href=\"javascript:__doPostBack(&#39;ctl00$cont_form$Rpt1$lb_m" + DateTime.Today.Month + "&#39;", b.Body);
            Assert.Contains("rpt('" + page.Split(':')[1] + "')", b.Body);
        }

        // lb_m3 is a month link, posted as __EVENTTARGET, that switches to March of Y.
        b.PostBack("Report/UsingRating.aspx", F("ddl_year", Y.ToString()), "lb_m3");
        Assert.Contains("lbl_dt\">" + Y + "-3-2<", b.Body);
        Assert.Single(Regex.Matches(b.Body, "btn-xs bg-green"));
        Assert.Contains("bg-green\" href=\"javascript:__doPostBack(&#39;ctl00$cont_form$Rpt1$lb_m3&#39;", b.Body);

        Func<string, string> data = t => b.Get("Report/ajax/ajax_getdata.aspx?t=" + t + "&aid=" + a[0] + "&dt=" + Y + "-3-2");
        // RA has 2 (processes 1 and 5) and RB has 1 (process 4 dropped). RX and RB's April meeting
        // stay out.
        Assert.Equal("[{\"name\":\"RA\",\"value\":2},{\"name\":\"RB\",\"value\":1}]", data("rating"));
        Assert.Equal("[{\"name\":\"" + Y + "-03-05\",\"value\":2,\"group\":\"日期\"},{\"name\":\"" + Y + "-03-06\",\"value\":1,\"group\":\"日期\"}]", data("trending"));
        string lengths = data("timing");
        Assert.Contains("{\"name\":\"60分钟\",\"value\":2,\"group\":\"时长\"}", lengths);
        Assert.Contains("{\"name\":\"30分钟\",\"value\":1,\"group\":\"时长\"}", lengths);
        // The minute field holds hours: RA's 60 + 30 minutes give 1.5. The pattern allows trailing
        // zeros.
        Assert.Matches("^\\[\\{\"roomid\":" + a[1] + ",\"catname\":\"RA\",\"minute\":1.50*\\},\\{\"roomid\":" + a[2] + ",\"catname\":\"RB\",\"minute\":1.0*\\}\\]$", data("userate"));
    }

    [Fact]
    public void Export_writes_an_xlsx_under_temp_with_the_rows_of_the_last_half_year_the_users_or_the_departments()
    {
        site.Query("insert into users_dept(catname, orderid) values(@p0, 9)", "导出部");
        Book(DateTime.Today.AddDays(-10).AddHours(9), 60, "EA", 0, "E", 0, intro: "半年内");
        Book(DateTime.Today.AddDays(-10).AddHours(9), 60, "EA", 0, "E", 0, 2, intro: "取消了");
        // Ten days back with processes 1 and 2, and 200 days back, show that the export keeps only
        // counted meetings of the last half year.
        Book(DateTime.Today.AddDays(-200), 60, "EA", 0, "E", 0, intro: "半年前");
        Browser b = site.Register("rep5", "pw", "rep5@example.com");
        Assert.Contains("href=\"Export_Data.aspx?types=booklist\"", b.Get("Report/Export.aspx"));

        Func<string, List<Dictionary<string, object>>> export = t =>
        {
            // After redirects, the reply ends at /temp/ with a GUID-named .xlsx, which the test
            // reads straight from the site folder.
            b.PostBack("Report/Export_Data.aspx?types=" + t, F(), "Button1");
            Assert.Equal(200, b.Status);
            Match m = Regex.Match(b.Url, "/temp/([0-9a-f-]{36}\\.xlsx)$");
            Assert.True(m.Success, b.Url);
            // The first row is read as headers, so each row is keyed by column title.
            return MiniExcel.Query(Path.Combine(site.Folder, "temp", m.Groups[1].Value), true).Cast<IDictionary<string, object>>()
                .Select(r => r.ToDictionary(k => k.Key, k => k.Value)).ToList();
        };
        List<Dictionary<string, object>> rows = export("booklist");
        Dictionary<string, object> row = rows.Single(r => "" + r["会议主题"] == "半年内");
        // The start date column holds yyyy-MM-dd text.
        Assert.Equal(DateTime.Today.AddDays(-10).ToString("yyyy-MM-dd"), row["开始日期"]);
        Assert.Equal("EA", row["会议室"]);
        Assert.DoesNotContain(rows, r => new[] { "取消了", "半年前" }.Contains("" + r["会议主题"]));

        // Register sets the display name to the user name plus " D", so the three joined fields
        // read as shown.
        Assert.Contains(export("users"), r => "" + r["登录名"] + r["显示名"] + r["邮件"] == "rep5rep5 Drep5@example.com");
        Assert.Contains(export("dept"), r => "" + r["部门名称"] == "导出部");
    }
}
