/*
 * Tests directory sign-in, DingTalk sign-in, the DingTalk and WeCom department trees with their
 * user lists, the WeCom settings pages, and two car-module endpoints, all against the Site passed
 * in by the "site" collection. Most tests set up state by writing rows straight into the database
 * with Query and then read it back through the pages or through further queries. Any test that
 * turns on a site setting switches it back off in a finally block, so tests that run later see the
 * default. Users turns a table page into a list of user names, and DingTalk drives the login form
 * that the DingTalk tests build on.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;
using static Site;

/// <summary>
/// Sign-in through the directory (slapd) and DingTalk, the DingTalk and WeCom department
/// views and settings (the open API stand-in), and the car module's location and free/busy pages.
/// </summary>
[Collection("site")]
public class DirectoryTests
{
    readonly Site site;

    public DirectoryTests(Site site)
    {
        this.site = site;
    }

    /// <summary>
    /// Takes the text of the first cell of each row. For example,
    /// "&lt;tr&gt;&lt;td&gt;fe11&lt;/td&gt;…" yields "fe11". A row whose first cell holds markup
    /// does not match and is left out, so the count covers only plain-text user cells.
    /// </summary>
    static string[] Users(string body)
    {
        return Regex.Matches(body, "<tr><td>([^<]*)</td>").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
    }

    /// <summary>
    /// Signs in through the stand-in's DingTalk login, starting at dingtalk/autologin.aspx.
    /// </summary>
    Browser DingTalk(string userid)
    {
        Browser b = new Browser(site);
        b.Get("dingtalk/autologin.aspx");
        // Checks that the login form with its account field came back before posting, so a broken
        // page fails here rather than through a puzzling result further on.
        Assert.Contains("钉钉账号", b.Body);
        // Posts to the URL the browser actually ended on, which can differ from the requested path
        // after a redirect. The browser is returned on whatever page the login produced, and
        // callers inspect that page.
        b.PostBack(b.Url, F("userid", userid), "login");
        return b;
    }

    [Fact]
    public void Ad_login_makes_and_refreshes_the_user_row_from_the_directory()
    {
        // With isusead on, site.Login signs in against the directory instead of the local
        // password.
        site.Setting("isusead", "1");
        try
        {
            Browser b = site.Login("lisi", "pass2");
            Assert.EndsWith("/book/", b.Url.ToLower());
            Assert.Contains("李四</a>", b.Body);
            // The first directory sign-in creates the users_users row, filling display name,
            // email, department, phone and staff code from the directory entry.
            Assert.Equal("李四|lisi@example.org|市场部|010-1002|E1002", string.Join("|",
                site.Query("select displayname, email, department, tel, staffcode from users_users where username='lisi'").Rows[0].ItemArray));

            // Overwrites the row with stale values, so the next sign-in must refresh them from the
            // directory rather than keep them.
            site.Query("update users_users set displayname='old', department='old' where username='lisi'");
            site.Login("lisi", "pass2");
            Assert.Equal("李四|市场部", string.Join("|", site.Query("select displayname, department from users_users where username='lisi'").Rows[0].ItemArray));
            // The repeated sign-in updated the existing row and did not add a second one for the
            // same user name.
            Assert.Equal(1, site.Query("select uid from users_users where username='lisi'").Rows.Count);

            // the user pickers search the directory
            b.Get("book/Popup2.aspx?t=open");
            // Searching the popup for "li" shows the directory entry as display name, account and
            // department in brackets.
            b.PostBack(null, F("txtAD", "li"), "Search");
            Assert.Contains("李四 lisi（市场部）", b.Body);
            // The recipient search for "zhang" returns zhangsan's add link and leaves out lisi, so
            // the keyword filters the directory results.
            b.PostBack("book/Searchusers.aspx", F("txt_search", "zhang"), "btn_search");
            Assert.Contains("return add(\"zhangsan@example.org\");", b.Body);
            Assert.DoesNotContain("lisi@example.org", b.Body);
        }
        finally
        {
            site.Setting("isusead", "0");
        }
    }

    [Fact]
    public void Ad_login_refuses_a_wrong_or_empty_password_an_unknown_account_and_a_disabled_row()
    {
        site.Setting("isusead", "1");
        try
        {
            // A wrong password, an empty password and an unknown account each produce exactly one
            // failure alert.
            Assert.Equal(new[] { "登录失败" }, site.Login("wangwu", "pass1").Alerts);
            Assert.Equal(new[] { "登录失败" }, site.Login("wangwu", "").Alerts);
            Assert.Equal(new[] { "登录失败" }, site.Login("nobody", "pass3").Alerts);
            // A failed directory sign-in creates no users_users row.
            Assert.Equal(0, site.Query("select uid from users_users where username in ('wangwu', 'nobody')").Rows.Count);

            // One good sign-in creates wangwu's row, so that the row exists and can be disabled on
            // the next line.
            site.Login("wangwu", "pass3");
            site.Query("update users_users set isenable=0 where username='wangwu'");
            // The directory still accepts the password, but because the local row is disabled the
            // session stays signed out, and the book page sends it to login.aspx.
            Browser b = site.Login("wangwu", "pass3");
            b.Get("book/");
            Assert.EndsWith("/login.aspx", b.Url);
        }
        finally
        {
            site.Setting("isusead", "0");
        }
    }

    [Fact]
    public void DingTalk_sign_in_sets_the_ddusername_cookie_and_signs_the_user_in()
    {
        // The DingTalk user id has to match an existing local account, so that account is
        // registered first.
        site.Register("chenliu", "pw", "chenliu@example.com");
        Browser b = DingTalk("chenliu");
        Assert.EndsWith("/book/", b.Url.ToLower());
        Assert.Contains("chenliu D</a>", b.Body);
        Assert.NotNull(b.Cookies.GetCookies(new Uri(site.Url))["ddusername"]);
    }

    [Fact]
    public void DingTalk_sign_in_refuses_a_disabled_or_unknown_user_and_a_bad_code()
    {
        site.Register("zhouqi", "pw", "zhouqi@example.com");
        site.Query("update users_users set isenable=0 where username='zhouqi'");
        Browser disabled = DingTalk("zhouqi");
        // A disabled account gets only the plain-text message as its body and no userinfo cookie.
        Assert.Equal("账户被禁用", disabled.Body.Trim());
        Assert.DoesNotContain("userinfo", disabled.Cookies.GetCookieHeader(new Uri(site.Url)));

        // A user id with no local account gets a different message and no ddusername cookie.
        Browser unknown = DingTalk("sunba");
        Assert.Equal("账户错误，请重新登录来修复账户", unknown.Body.Trim());
        Assert.Null(unknown.Cookies.GetCookies(new Uri(site.Url))["ddusername"]);

        Browser bad = new Browser(site);
        // A code the API rejects produces an error text. A request with no code at all shows the
        // login form again.
        Assert.StartsWith("钉钉登录失败", bad.Get("dingtalk/AutoLogin2.aspx?code=nosuchcode"));
        bad.Get("dingtalk/AutoLogin2.aspx");
        Assert.Contains("钉钉账号", bad.Body);
    }

    [Fact]
    public void DingTalk_departments_show_user_counts_and_each_departments_users_with_search_and_paging()
    {
        // 前端组 sits under 研发部. The eleven users placed in 前端组 are therefore counted at both levels
        // (11 and 11), while 市场部 gets its single user.
        site.Query("insert into dd_dept(deptid, deptname, parentid, fullpath) values (102, '研发部', 1, '示例/研发部'), (103, '前端组', 102, '示例/研发部/前端组'), (104, '市场部', 1, '示例/市场部')");
        for (int i = 1; i <= 11; i++)
        {
            site.Query("insert into users_users(username, displayname, email, oudept) values (@p0, @p1, '', '示例/研发部/前端组')", "fe" + i, "前端" + i);
        }
        site.Query("insert into users_users(username, displayname, email, oudept) values ('mk1', '市场一', '', '示例/市场部')");

        string tree = new Browser(site).Get("Admin/DingTalk_Dept.aspx");
        // Each tree link passes the department's full path as root, URL-escaped and lower-cased,
        // and opens in the right-hand frame.
        Assert.Contains("href=\"Dingtalk_Dept_Users.aspx?root=" + Uri.EscapeDataString("示例/研发部/前端组").ToLower() + "\" target=\"_right\"", tree);
        // The parent node comes before its child in the tree. The failing assertion prints the
        // whole tree.
        Assert.True(tree.IndexOf("研发部(11)") < tree.IndexOf("前端组(11)") && tree.Contains("市场部(1)"), tree);

        Browser b = new Browser(site);
        // A parent root also lists users of its sub-departments. Eleven users at ten a page leaves
        // ten rows on the first page.
        b.Get("Admin/Dingtalk_Dept_Users.aspx?root=示例/研发部");
        Assert.Equal(10, Users(b.Body).Length);
        // The event target is the pager's next-page button, which leaves the one remaining user,
        // fe11.
        b.PostBack(b.Url, F(), "DataPager1$ctl00$ctl01");
        Assert.Equal(new[] { "fe11" }, Users(b.Body));
        // The keyword matches anywhere in the name, so "fe1" finds fe1, fe10 and fe11. The results
        // are sorted because the page order is not what is being checked.
        Assert.Equal(new[] { "fe1", "fe10", "fe11" }, Users(b.PostBack(b.Url, F("txt_key", "fe1"), "btn_search")).OrderBy(u => u).ToArray());
        // Posting the search to the page without a root searches across departments and finds the
        // 市场部 user.
        Assert.Equal(new[] { "mk1" }, Users(b.PostBack("Admin/Dingtalk_Dept_Users.aspx", F("txt_key", "市场"), "btn_search")));
    }

    [Fact]
    public void WeCom_departments_hang_under_the_root_and_list_their_users()
    {
        // The WeCom root department has parentid 0, and 202 hangs under it.
        site.Query("insert into qywx_dept(deptid, deptname, parentid, fullpath) values (201, '总部', 0, '总部'), (202, '研发中心', 201, '总部/研发中心')");
        site.Query("insert into users_users(username, displayname, email, oudept) values ('wx1', '微信一', '', '总部/研发中心')");

        string tree = new Browser(site).Get("Admin/Wx_Dept.aspx");
        // Besides the per-department links, the tree has a link with no root for the whole list.
        Assert.Contains("href=\"Qywx_Dept_Users.aspx\" target=\"_right\"", tree);
        Assert.Contains("href=\"Qywx_Dept_Users.aspx?root=" + Uri.EscapeDataString("总部/研发中心").ToLower() + "\" target=\"_right\"", tree);
        Assert.Contains("研发中心(1)", tree);

        // A search under the top department's root also reaches users of its child departments.
        Assert.Equal(new[] { "wx1" }, Users(new Browser(site).PostBack("Admin/Qywx_Dept_Users.aspx?root=总部", F("txt_key", "微信"), "btn_search")));
    }

    [Fact]
    public void WeCom_settings_are_saved_and_the_test_notice_reaches_the_api()
    {
        // The WeCom settings pages save into this XML file, which the test then reads directly.
        string config = Path.Combine(site.Folder, "app_data", "qywx_config.xml");
        Browser b = new Browser(site);
        // The first settings page shows the sign-in address served by wx/AutoLogin_Qywx.aspx.
        Assert.Contains("wx/AutoLogin_Qywx.aspx", b.Get("Admin/Qywx_Setting_1.aspx"));
        b.PostBack("Admin/Qywx_Setting_1.aspx", F("txt_return_url", "http://127.0.0.1/wx/back.aspx"), "btn_save");
        Assert.Equal(new[] { "操作成功" }, b.Alerts);
        Assert.Contains("<value>http://127.0.0.1/wx/back.aspx</value>", File.ReadAllText(config));
        // Saving one field leaves the other values already in the file in place.
        Assert.Contains("<value>ww000000</value>", File.ReadAllText(config));

        // Recipients typed with semicolons reach the API joined by "|" in the touser field of the
        // text message. The log holds the request body the API received.
        b.PostBack("Admin/Qywx_Setting_2.aspx", F("txt_toUser", "chenliu;zhouqi"), "btn_test");
        Assert.Equal(new[] { "请查看企业微信里通知" }, b.Alerts);
        Assert.Contains("{\"touser\": \"chenliu|zhouqi\", \"agentid\": 1000002, \"msgtype\": \"text\", \"text\": {\"content\": \"您好，如果您能收到此消息",
            site.Log("openapi.log"));

        // The third page shows the server check address, and saving it writes the token and the
        // AES key into the same file.
        Assert.Contains("wx/check_qywx_server.aspx", b.Get("Admin/qywx_setting_3.aspx"));
        b.PostBack("Admin/qywx_setting_3.aspx", F("txt_token", "tok1", "txt_aes", "aes1"), "btn_save");
        Assert.Equal(new[] { "操作成功" }, b.Alerts);
        Assert.Contains("<value>tok1</value>", File.ReadAllText(config));

        try
        {
            // The notice switch is written to web.config as an appSettings key, not to the XML
            // file, and is reset to "0" afterwards.
            b.PostBack("Admin/Qywx_Setting_2.aspx", F("cb_wx_notice", "on"), "btn_save");
            Assert.Contains("<add key=\"is_qywx_notice\" value=\"1\" />", File.ReadAllText(Path.Combine(site.Folder, "web.config")));
        }
        finally
        {
            site.Setting("is_qywx_notice", "0");
        }
    }

    [Fact]
    public void WeCom_new_settings_drop_the_token()
    {
        Browser b = new Browser(site);
        // A first test send with the correct secret fetches a token. Its result is not checked
        // here.
        b.PostBack("Admin/Qywx_Setting_2.aspx", F("txt_toUser", "chenliu"), "btn_test");

        // Saving a different secret has to discard the token fetched before it. Otherwise the next
        // send would reuse that token and succeed instead of failing with status 500.
        b.PostBack("Admin/Qywx_Setting_1.aspx", F("txt_appSecret", "wrong"), "btn_save");
        try
        {
            b.PostBack("Admin/Qywx_Setting_2.aspx", F("txt_toUser", "chenliu"), "btn_test");
            Assert.Equal(500, b.Status);
        }
        finally
        {
            // Puts the correct secret back even if the assertion fails, so later tests can still
            // send.
            b.PostBack("Admin/Qywx_Setting_1.aspx", F("txt_appSecret", "appsecret"), "btn_save");
        }
        // After the secret is restored, a send succeeds again, which needs a fresh token.
        b.PostBack("Admin/Qywx_Setting_2.aspx", F("txt_toUser", "chenliu"), "btn_test");
        Assert.Equal(new[] { "请查看企业微信里通知" }, b.Alerts);
    }

    [Fact]
    public void Updatelocation_stores_the_signed_in_users_location()
    {
        // Register returns a browser that is already signed in as the new user, and the location
        // is stored against that user.
        Browser b = site.Register("car1", "pw", "car1@example.com");
        // The address is escaped because it contains non-ASCII text.
        b.Get("m/ajax/updatelocation.ashx?lat=39.9&lng=116.4&address=" + Uri.EscapeDataString("北京市海淀区"));
        Assert.Equal(200, b.Status);
        // The row is found through the user's uid. Its username column holds the display name
        // "car1 D" rather than the account name.
        Assert.Equal("39.9|116.4|car1 D|北京市海淀区", string.Join("|", site.Query(
            "select l.lat, l.lng, l.username, l.address from locations l join users_users u on u.uid=l.uid where u.username='car1'").Rows[0].ItemArray));
    }

    [Fact]
    public void Chk_status_answers_free_or_busy_for_rooms_and_projectors()
    {
        // Both bookings run from 10:00 to 11:00. Room 1 (process 1) also holds projector 5. Room
        // 2's booking has process 2, so it does not make the room busy.
        site.Query("insert into book_booklist(roomid, projectorid, begintime, endtime, process) values (1, 5, '2031-03-03 10:00', '2031-03-03 11:00', 1), (2, 0, '2031-03-03 10:00', '2031-03-03 11:00', 2)");
        Browser b = new Browser(site);
        // The window 09:30–10:30 overlaps room 1's booking, so room 1 is busy, while room 2 stays
        // free.
        string rooms = b.Get("m/ajax/CHK_STATUS.aspx?types=room&dt1=2031-03-03 09:30&dt2=2031-03-03 10:30");
        Assert.Contains("{\"id\":\"1\",\"name\":\"会议室A(10)\",\"status\":\"繁忙\"}", rooms);
        Assert.Contains("{\"id\":\"2\",\"name\":\"会议室B(20)\",\"status\":\"空闲\"}", rooms);
        // A window that starts exactly when the booking ends counts as free, so the booking's end
        // time is exclusive.
        Assert.Contains("{\"id\":\"1\",\"name\":\"会议室A(10)\",\"status\":\"空闲\"}", b.Get("m/ajax/CHK_STATUS.aspx?types=room&dt1=2031-03-03 11:00&dt2=2031-03-03 12:00"));
        // Without types, the answer lists projectors. Projector 5 is busy because 10:30–10:45
        // falls inside the booking that holds it.
        Assert.Contains("{\"id\":\"5\",\"name\":\"投影仪\",\"status\":\"繁忙\"}", b.Get("m/ajax/CHK_STATUS.aspx?dt1=2031-03-03 10:30&dt2=2031-03-03 10:45"));
        // A date that cannot be parsed produces an empty body.
        Assert.Equal("", b.Get("m/ajax/CHK_STATUS.aspx?types=room&dt1=2031-03-03&dt2=tomorrow"));
    }
}
