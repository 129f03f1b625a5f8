/*
 * Checks install, the site root, registration, login, logout, the profile page, area choice, the
 * administrator role and the forgotten-password mail, all driving the running site through Browser
 * and checking the results in its database and files. Every test in the "site" collection works on
 * the one installed site held by the shared Site fixture. Each test makes users under its own
 * names, so rows left by other tests don't meet its asserts. Tests that change the lock file, the
 * install script, web.config or a setting put the old state back in a finally block, so later
 * tests still find the site as installed.
 */
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Xunit;
using static Site;

/// <summary>
/// Install, the site root and the booking home, and the account jobs.
/// </summary>
[Collection("site")]
public class AccountTests
{
    /// <summary>
    /// The fixture shared by the "site" collection; xUnit hands the same instance to every test
    /// class of that collection.
    /// </summary>
    readonly Site site;

    public AccountTests(Site site)
    {
        this.site = site;
    }

    [Fact]
    public void Install_wrote_the_settings_led_to_login_and_refuses_empty_fields_and_a_second_run()
    {
        // Installer holds the answer of the install run the fixture made; that run ended on the
        // login page.
        Assert.Equal(200, site.Installer.Status);
        Assert.EndsWith("/login.aspx", site.Installer.Url);
        string config = File.ReadAllText(Path.Combine(site.Folder, "web.config"));
        Assert.Contains("database=book;", config);
        Assert.Contains("<add key=\"apppath\" value=\"/\" />", config);
        // No assert is needed: the query throws if the install left out any of these columns.
        site.Query("select uid, username, password, email, aid from users_users");

        Browser b = new Browser(site);
        // The password field is empty, so the page stops at its empty-field alert before it looks
        // at anything else.
        b.PostBack("Install/Default.aspx", F("svr", "127.0.0.1,1", "db", "x", "uid", "sa", "pwd", ""), "Button1");
        Assert.Equal(new[] { "参数无法为空" }, b.Alerts);
        // Every field is filled, but the lock file written by the first install is still there, so
        // the second run is refused.
        b.PostBack("Install/Default.aspx", F("svr", "127.0.0.1,1", "db", "x", "uid", "sa", "pwd", "sa"), "Button1");
        Assert.Equal(new[] { "请先删除install下的lock.txt文件" }, b.Alerts);

        // a failing batch of the script, or a web.config without its entries, locks nothing in
        string sql = Path.Combine(site.Folder, "app_data", "book.sql"), script = File.ReadAllText(sql), lockFile = Path.Combine(site.Folder, "Install", "lock.txt");
        // The server is read back from the written config, so the re-run targets the same server:
        // "server=db1;" captures "db1".
        Dictionary<string, string> install = F("svr", Regex.Match(config, "server=([^;]*);").Groups[1].Value, "db", "book", "uid", "sa", "pwd", "sa");
        // Deleting the lock lets the installer get past its lock check and run the script.
        File.Delete(lockFile);
        try
        {
            // The added GO batch names a column that does not exist, so only the last batch fails.
            File.WriteAllText(sql, script + "\nGO\nselect nosuchcolumn from users_users\n");
            Assert.Contains("An error occured", b.PostBack("Install/Default.aspx", install, "Button1"));
            Assert.False(File.Exists(lockFile));

            File.WriteAllText(sql, script);
            // With its connectionStrings section gone, the installer cannot write its entries into
            // web.config.
            site.Edit("web.config", s => Regex.Replace(s, "<connectionStrings>[\\s\\S]*</connectionStrings>", ""));
            b.PostBack("Install/Default.aspx", install, "Button1");
            Assert.Equal(new[] { "系统无法修改web.config文件，请检查该文件。" }, b.Alerts);
            Assert.False(File.Exists(lockFile));
        }
        finally
        {
            // The original script and config text go back, and a lock file is written again, so
            // the site stays installed for the other tests; the lambda ignores the current text.
            File.WriteAllText(sql, script);
            File.WriteAllText(lockFile, "1");
            site.Edit("web.config", s => config);
        }
    }

    [Fact]
    public void Site_root_leads_to_the_booking_home_or_to_login()
    {
        Browser anonymous = new Browser(site);
        anonymous.Get("");
        // A visitor with no session is sent to the login page.
        Assert.EndsWith("/login.aspx", anonymous.Url);

        Browser b = site.Register("root1", "pw", "root1@example.com");
        b.Get("");
        // Lower-cased because the redirect may give the folder as "/Book/".
        Assert.EndsWith("/book/", b.Url.ToLower());
        Assert.Contains("root1 D</a>", b.Body);
        Assert.Contains("href='../logout.aspx'", b.Body);
        // A new user has no area yet, so the home page shows none.
        Assert.Contains("我的区域：无", b.Body);
        // A plain user gets no administration menu.
        Assert.DoesNotContain("系统管理", b.Body);
    }

    [Fact]
    public void Register_creates_the_user_and_refuses_a_taken_name_or_when_closed()
    {
        // The department is inserted first so the register page lists it in its department menu.
        site.Query("insert into users_dept(catname, orderid) values(@p0, 1)", "研发部");
        Browser b = new Browser(site);
        Assert.Contains("<DIV class=menuItem id=dept0>研发部</DIV>", b.Get("Register.aspx"));
        b.PostBack("Register.aspx", F("username", "reg1", "password", "pw", "confirmpassword", "pw", "email", "reg1@example.com",
            "txt_department", "研发部", "txt_displayname", "Reg One", "tel", "123"), "submit");
        Assert.EndsWith("/book/", b.Url.ToLower());
        // Each field posted lands in its column, and the password column holds the text as it was
        // typed.
        Assert.Equal("Reg One|研发部|123|pw", string.Join("|", site.Query("select displayname, department, tel, password from users_users where username='reg1'").Rows[0].ItemArray));

        // A second registration under the same name is refused, and the next assert shows no
        // second row was written.
        Assert.Equal(new[] { "用户名存在" }, site.Register("reg1", "other", "x@example.com").Alerts);
        Assert.Equal(1, site.Query("select uid from users_users where username='reg1'").Rows.Count);

        // Registration is closed here and reopened in finally, because most other tests register
        // users.
        site.Setting("isallowregister", "0");
        try
        {
            Assert.Contains("alert('系统禁止注册');location.href='default.aspx';", new Browser(site).Get("Register.aspx"));
        }
        finally
        {
            site.Setting("isallowregister", "1");
        }
    }

    [Fact]
    public void Login_refuses_a_wrong_password_or_a_disabled_account_and_quicklogin_answers_its_script()
    {
        site.Register("log1", "right", "log1@example.com");
        Browser wrong = site.Login("log1", "wrong");
        // The wrong password gives the alert and no session, so the booking home sends the browser
        // back to login.
        Assert.Equal(new[] { "用户名或者密码错误" }, wrong.Alerts);
        wrong.Get("book/");
        Assert.EndsWith("/login.aspx", wrong.Url);

        Browser b = site.Login("log1", "right");
        Assert.EndsWith("/book/", b.Url.ToLower());

        Browser quick = new Browser(site);
        // The t=quicklogin form signs in too, but answers with a script that reloads the parent
        // page and closes the layer frame instead of redirecting.
        quick.PostBack("login.aspx?t=quicklogin", F("txt_username", "log1", "txt_pwd", "right"), "Button1");
        Assert.Contains("parent.location.href='default.aspx'; var index = parent.layer.getFrameIndex(window.name);parent.layer.close(index);", quick.Body);
        quick.Get("book/");
        Assert.EndsWith("/book/", quick.Url.ToLower());

        // A disabled account gets the same message as a wrong password.
        site.Query("update users_users set isenable=0 where username='log1'");
        Assert.Equal(new[] { "用户名或者密码错误" }, site.Login("log1", "right").Alerts);
    }

    [Fact]
    public void Logout_signs_out()
    {
        Browser b = site.Register("out1", "pw", "out1@example.com");
        b.Get("book/");
        Assert.Contains("href='../logout.aspx'", b.Body);
        // After logout the booking home sends the same browser to login, so the session is gone.
        b.Get("logout.aspx");
        Assert.EndsWith("/login.aspx", b.Url);
        b.Get("book/");
        Assert.EndsWith("/login.aspx", b.Url);
    }

    [Fact]
    public void MyProfile_shows_and_saves_the_own_row_and_an_empty_password_keeps_the_old_one()
    {
        Browser anonymous = new Browser(site);
        anonymous.Get("MyProfile.aspx");
        // The profile page needs a session; a visitor is sent to login.
        Assert.EndsWith("/login.aspx", anonymous.Url);

        Browser b = site.Register("prof1", "pw", "prof1@example.com");
        Assert.Contains("value=\"prof1@example.com\"", b.Get("MyProfile.aspx"));
        // No password field is posted, so the stored password must stay as it was, as the next two
        // asserts show.
        b.PostBack("MyProfile.aspx", F("txt_displayname", "Profile One", "tel", "555", "office", "A-1", "ddl_sex", "女"), "submit");
        Assert.Equal(new[] { "操作成功" }, b.Alerts);
        Assert.Equal("Profile One|555|A-1|女|pw", string.Join("|", site.Query("select displayname, tel, office, sex, password from users_users where username='prof1'").Rows[0].ItemArray));
        Assert.EndsWith("/book/", site.Login("prof1", "pw").Url.ToLower());

        // A non-empty password replaces the old one.
        b.PostBack("MyProfile.aspx", F("password", "new"), "submit");
        Assert.EndsWith("/book/", site.Login("prof1", "new").Url.ToLower());
    }

    [Fact]
    public void ChageArea_sets_the_users_area_and_the_home_page_shows_it()
    {
        // The area is added with order 9 and isdefault 0, so it is not the one new users get.
        site.Query("insert into book_category_area(areaname, areavalue, orderid, isdefault) values(@p0, @p0, 9, 0)", "北京");
        string aid = site.Query("select id from book_category_area where areaname=@p0", "北京").Rows[0][0].ToString();
        Browser b = site.Register("area1", "pw", "area1@example.com");
        b.Get("book/");
        Assert.Contains("我的区域：无", b.Body);
        // The area page offers the new area under its row id.
        Assert.Contains("<option value=\"" + aid + "\">北京</option>", b.Get("book/ChageArea.aspx"));
        b.PostBack("book/ChageArea.aspx", F("ddl_area", aid), "btn_save");
        Assert.Equal(new[] { "操作成功" }, b.Alerts);
        // Saving writes the chosen id into the user's aid column.
        Assert.Equal(aid, site.Query("select aid from users_users where username='area1'").Rows[0][0].ToString());
        Assert.Contains("我的区域：北京", b.Get("book/"));
    }

    [Fact]
    public void InitAdminRole_makes_an_administrator_who_sees_the_admin_menu()
    {
        site.Register("adm1", "pw", "adm1@example.com");
        // Called twice on purpose: the next assert shows the second call adds no second role row.
        site.MakeAdmin("adm1");
        site.MakeAdmin("adm1");
        Assert.Equal(1, site.Query("select * from users_usersinroles r join users_users u on r.uid=u.uid where u.username='adm1' and r.rolename='administrators'").Rows.Count);
        Assert.Contains("id=\"admin\"", site.Login("adm1", "pw").Get("book/"));

        // MakeAdmin on a name that was never registered still leaves exactly one user row for it.
        site.MakeAdmin("adm2");
        Assert.Equal(1, site.Query("select * from users_users where username='adm2'").Rows.Count);
    }

    [Fact]
    public void Forgot_password_mails_a_link_that_sets_a_new_password_once()
    {
        site.Register("pwd1", "old", "pwd1@example.com");
        Browser b = new Browser(site) { Host = "example.org" };  // the link names the site, whatever host the browser names
        b.PostBack("getpassword.aspx", F("myemail", "pwd1@example.com"), "btn_getpassword");
        Assert.Equal(new[] { "系统已经把账户发送到您的邮件里，由于网络延时，可能需要几分钟" }, b.Alerts);
        // The reset link is the href value up to the first whitespace in the mail sent to that
        // address.
        string link = Regex.Match(site.Mail("pwd1@example.com"), "href=(\\S+)").Groups[1].Value;
        // The link starts with site.Url even though the request named the host example.org.
        Assert.StartsWith(site.Url + "chagepwd.aspx?uid=", link);

        Browser bad = new Browser(site);
        // The same link with code=1 is refused as an expired code.
        bad.PostBack(Regex.Replace(link, "code=\\d+", "code=1"), F("pwd", "bad"), "btn_submit");
        Assert.Equal(new[] { "修改失败，验证码已经过期" }, bad.Alerts);

        // The right link sets the new password and answers with a script back to login.
        b.PostBack(link, F("pwd", "fresh"), "btn_submit");
        Assert.Contains("location.href='login.aspx'", b.Body);
        Assert.EndsWith("/book/", site.Login("pwd1", "fresh").Url.ToLower());
        Assert.Equal(new[] { "用户名或者密码错误" }, site.Login("pwd1", "old").Alerts);

        // A second use of the same link changes nothing: "fresh" still logs in.
        new Browser(site).PostBack(link, F("pwd", "again"), "btn_submit");
        Assert.EndsWith("/book/", site.Login("pwd1", "fresh").Url.ToLower());

        // the tries are counted for the user, so a new session does not start the count again
        for (int i = 0; i < 6; i++)
        {
            // Each try uses a new Browser, so no cookie or session carries over between tries.
            new Browser(site).PostBack(link, F("pwd", "guess"), "btn_submit");
        }
        bad = new Browser(site);
        bad.PostBack(link, F("pwd", "guess"), "btn_submit");
        // After those failed tries a further one, again from a new session, is answered with the
        // paused-changes alert.
        Assert.Equal(new[] { "你多次修改失败，系统暂停修改密码" }, bad.Alerts);
    }

    [Fact]
    public void Forgot_password_refuses_an_unknown_address()
    {
        Browser b = new Browser(site);
        b.PostBack("getpassword.aspx", F("myemail", "nobody@example.com"), "btn_getpassword");
        // An address that belongs to no account gets this alert and no mail.
        Assert.Equal(new[] { "该邮件对应的账户不存在或者系统发生错误" }, b.Alerts);
    }
}
