/*
 * Checks the administration pages: access by role, areas, the booking-contact list, the SMTP and
 * Exchange mail settings, the database tools, the department rebuild, the admin home and file
 * upload. Admin makes a fresh administrator and returns a browser logged in as that user. Xml and
 * Config read what the pages wrote straight from app_data/email.xml and web.config, so the asserts
 * see the saved files rather than the pages. After a page rewrites web.config the old application
 * keeps answering for a while, so Until polls a page until the new value shows. Tests that change
 * mail or config settings put them back in a finally block for the other tests of the collection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;
using static Site;

/// <summary>
/// The administration pages, the mail settings and the database tools.
/// </summary>
[Collection("site")]
public class AdminTests
{
    readonly Site site;

    public AdminTests(Site site)
    {
        this.site = site;
    }

    /// <summary>
    /// Registers the user, grants the administrator role, and only then logs in, so the returned
    /// browser's session belongs to the administrator.
    /// </summary>
    Browser Admin(string name)
    {
        site.Register(name, "pw", name + "@example.com");
        site.MakeAdmin(name);
        return site.Login(name, "pw");
    }

    string Xml(string name)
    {
        // Takes the value element that follows the named entry; "<name>port</name>
        // <value>25</value>" gives "25", and a name with no entry gives "".
        return Regex.Match(File.ReadAllText(Path.Combine(site.Folder, "app_data", "email.xml")), "<name>" + name + "</name>\\s*<value>([^<]*)</value>").Groups[1].Value;
    }

    string Config(string key)
    {
        // The value attribute of the appSettings entry with that key, or "" when the key is
        // missing, which one test relies on.
        return Regex.Match(File.ReadAllText(Path.Combine(site.Folder, "web.config")), "<add key=\"" + key + "\" value=\"([^\"]*)\"").Groups[1].Value;
    }

    // A page that rewrote web.config is answered by the old application until the site restarts.
    static void Until(Browser b, string url, Func<Browser, bool> done)
    {
        // Up to 30 tries one second apart; on time-out it returns without failing, and an assert
        // after the call, where there is one, reports it.
        for (int i = 0; i < 30; i++)
        {
            // Each round loads the page again, so b's body and url hold the latest answer for the
            // caller's next assert.
            b.Get(url);
            if (done(b))
            {
                return;
            }
            Thread.Sleep(1000);
        }
    }

    [Fact]
    public void Admin_menu_pages_open_for_an_administrator_and_turn_away_others()
    {
        Browser anonymous = new Browser(site);
        anonymous.Get("Admin/DB_Tool.aspx");
        // A visitor is sent to login, while a plain user below gets 403 from every admin page.
        Assert.EndsWith("/login.aspx", anonymous.Url);
        Browser plain = site.Register("plain9", "pw", "plain9@example.com");
        foreach (string page in new[] { "DB_Tool.aspx", "Config_Email.aspx", "Book_Category_Area.aspx", "UserDeptReset.aspx" })
        {
            plain.Get("Admin/" + page);
            Assert.Equal(403, plain.Status);
        }

        Browser b = Admin("adm9menu");
        // Collects the admin links of the booking-home menu; the group drops the leading "..", so
        // "../Admin/About.aspx" gives "/Admin/About.aspx".
        string[] links = Regex.Matches(b.Get("book/"), "href=\"\\.\\.(/Admin/[^\"]+)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
        string[] mine = { "Default", "Book_Category_Area", "Book_Client_Caller", "Config_Email", "DB_Tool", "UserDeptReset", "Upload", "About" };
        // Compares the menu's links with the eight known pages as sets, so order and repeats don't
        // matter.
        Assert.Subset(new HashSet<string>(links), new HashSet<string>(mine.Select(p => "/Admin/" + p + ".aspx")));
        foreach (string link in mine.Select(p => "/Admin/" + p + ".aspx"))
        {
            b.Get(link);
            // The body goes into the message so a failing page shows its error.
            Assert.True(b.Status == 200, link + ": " + b.Body);
        }
    }

    [Fact]
    public void Areas_are_added_set_as_default_and_deleted_and_the_area_lists_follow()
    {
        Browser b = Admin("adm9area");
        // An order that is not a number adds no row.
        b.PostBack("Admin/Book_Category_Area.aspx", F("txt_areaname", "华南", "txt_orderid", "x"), "btn_add");
        Assert.Empty(site.Query("select id from book_category_area where areaname=@p0", "华南").Rows);

        b.PostBack("Admin/Book_Category_Area.aspx", F("txt_areaname", "华南", "txt_orderid", "7"), "btn_add");
        // A successful add answers the page again with its list scripts.
        Assert.Contains("chkAll(); renderStar(); reRender();", b.Body);
        // The area value is stored equal to the name, and the posted order 7 is kept.
        string id = site.Query("select id from book_category_area where areaname=@p0 and areavalue=@p0 and orderid=7", "华南").Rows[0][0].ToString();
        Assert.Contains("<option value=\"" + id + "\">华南</option>", b.Get("book/ChageArea.aspx"));

        // The current default is kept so it can be set back after the check.
        string old = site.Query("select id from book_category_area where isdefault=1").Rows[0][0].ToString();
        b.Get("Admin/Book_Category_Area.aspx?t=set&id=" + id);
        // Setting a default leaves exactly one default row, the new one.
        Assert.Equal(id, string.Join(",", site.Query("select id from book_category_area where isdefault=1").Rows.Cast<System.Data.DataRow>().Select(r => r[0].ToString())));
        b.Get("Admin/Book_Category_Area.aspx?t=set&id=" + old);

        // The id list mixes a valid id with " x"; the valid one is still deleted.
        b.PostBack("Admin/Book_Category_Area.aspx", F("hf_ids", id + ", x"), "btn_del");
        Assert.Empty(site.Query("select id from book_category_area where id=" + id).Rows);
        // Only the chosen area goes; the others remain.
        Assert.NotEmpty(site.Query("select id from book_category_area").Rows);
    }

    [Fact]
    public void Client_caller_lists_each_booking_contact_with_the_number_of_bookings()
    {
        for (int i = 0; i < 2; i++)
        {
            // Two bookings with the same contact, so the list must count them as one line with 2.
            site.Query("insert into book_booklist(contactname, contactdept, contacttel, contactemail, begintime, endtime) values(@p0, @p1, '88', 'c9@example.com', getdate(), getdate())", "联系人九", "九部");
        }
        string body = Admin("adm9call").Get("Admin/Book_Client_Caller.aspx");
        // All whitespace is removed from the body first, so the cell layout of the page doesn't
        // matter.
        Assert.Matches("<td>联系人九</td><td>九部</td><td>88</td><td>c9@example.com</td><td>2</td>", Regex.Replace(body, "\\s+", ""));
    }

    [Fact]
    public void Smtp_settings_are_saved_by_row_and_the_test_mail_reaches_the_sink()
    {
        Browser b = Admin("adm9smtp");
        // The port field shows the value stored in email.xml.
        Assert.Contains("value=\"" + Xml("port") + "\"", b.Get("Admin/Config_Email.aspx"));
        // The old organizer is posted back by the test-mail step; the friendly name is never
        // posted, so it must stay.
        string organizer = Xml("organizer"), friendly = Xml("friendlyname");
        b.PostBack("Admin/Config_Email.aspx", F("txt_organizer", "组织者九", "txt_pwd", "pw9", "cb_issendmail", "on"), "save");
        try
        {
            Assert.Equal(new[] { "操作成功" }, b.Alerts);
            Assert.Equal("组织者九|pw9|" + friendly, Xml("organizer") + "|" + Xml("password") + "|" + Xml("friendlyname"));
            // Saving writes both the send-mail and the SMTP-choice keys as 1 into web.config.
            Assert.Equal("1|1", Config("issendmail") + "|" + Config("isusenetsendmail"));
            // Waits until the restarted site renders the checkbox as checked.
            Until(b, "Admin/Config_Email.aspx", x => x.Body.Contains("checked"));

            // The test button posts the old organizer and an empty password; the last assert shows
            // the test step saves the organizer too.
            b.PostBack("Admin/Config_Email.aspx", F("txt_organizer", organizer, "txt_pwd", "", "txt_testemail", "smtp9@example.com"), "test");
            Assert.Equal(new[] { "系统已经发送邮件，请检测收件箱" }, b.Alerts);
            Assert.Contains("您收到此邮件说明邮件配置正确", site.Mail("smtp9@example.com"));
            Assert.Equal(organizer, Xml("organizer"));
        }
        finally
        {
            // Mail sending is switched off again for the other tests.
            site.Setting("issendmail", "0");
        }
    }

    [Fact]
    public void Mail_pages_switch_by_isusenetsendmail_and_the_exchange_test_mail_reaches_the_stand_in()
    {
        Browser b = Admin("adm9ews");
        // Without the isusenetsendmail key the site must fall back to the SMTP page.
        site.Edit("web.config", s => s.Replace("<add key=\"isusenetsendmail\" value=\"1\" />", ""));
        // Turns an empty or self-closing ews_password value element into one holding pw9.
        site.Edit("app_data/email.xml", s => Regex.Replace(s, "(<name>ews_password</name>\\s*)<value[^>]*>(</value>)?", "$1<value>pw9</value>"));
        try
        {
            Assert.Equal("", Config("isusenetsendmail"));
            b.Get("Admin/Config_Email_EWS.aspx");
            // With the key missing, the Exchange page redirects to the SMTP page.
            Assert.EndsWith("/Admin/Config_Email.aspx", b.Url);

            // The switch link writes 0, choosing Exchange.
            b.PostBack("Admin/Config_Email.aspx", F(), "lb_switch");
            Assert.Equal("0", Config("isusenetsendmail"));
            // Polls until the restarted site redirects the SMTP page to the Exchange page.
            Until(b, "Admin/Config_Email.aspx", x => x.Url.EndsWith("/Admin/Config_Email_EWS.aspx"));
            Assert.EndsWith("/Admin/Config_Email_EWS.aspx", b.Url);

            // The test button saves the posted user and version and sends a test mail to txt_text.
            b.PostBack("Admin/Config_Email_EWS.aspx", F("txt_ews_username", "ews9", "ddl_ews_exchangeversion", "Exchange2013", "txt_text", "ews9@example.com"), "btn_test");
            Assert.Equal(new[] { "请检查邮箱" }, b.Alerts);
            // No password is posted, so the stored pw9 stays.
            Assert.Equal("ews9|Exchange2013|pw9", Xml("ews_username") + "|" + Xml("ews_exchangeversion") + "|" + Xml("ews_password"));
            // The Exchange send is written to ews.log with recipient, subject and body.
            Assert.Contains("To: ews9@example.com\nSubject: test email\n\n你能收到此封邮件说明邮件配置正确。", site.Log("ews.log"));

            b.PostBack("Admin/Config_Email_EWS.aspx", F(), "lb_switch");
            // The link on the Exchange page switches back and writes 1.
            Assert.Equal("1", Config("isusenetsendmail"));
            Until(b, "Admin/Config_Email_EWS.aspx", x => x.Url.EndsWith("/Admin/Config_Email.aspx"));
            Assert.EndsWith("/Admin/Config_Email.aspx", b.Url);
        }
        finally
        {
            // Puts the SMTP choice back whatever the test reached.
            site.Setting("isusenetsendmail", "1");
        }
    }

    [Fact]
    public void DB_Tool_backs_up_purges_old_bookings_clears_temp_and_sets_alwaysentto()
    {
        Browser b = Admin("adm9db");
        b.PostBack("Admin/DB_Tool.aspx", F(), "btn_back");
        // The backup answers with one alert whatever its text, and a .bak file appears in dbback.
        Assert.Single(b.Alerts);
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(site.Folder, "dbback"), "*.bak"));

        // One booking three years back and one a year back, so a two-year purge removes only the
        // first.
        site.Query("insert into book_booklist(intro, begintime, endtime) values('old9', @p0, @p0)", DateTime.Now.AddYears(-3));
        site.Query("insert into book_booklist(intro, begintime, endtime) values('new9', @p0, @p0)", DateTime.Now.AddYears(-1));
        b.PostBack("Admin/DB_Tool.aspx", F("txt_year", "2"), "btn_clear2");
        Assert.Equal("new9", string.Join(",", site.Query("select intro from book_booklist where intro in ('old9','new9')").Rows.Cast<System.Data.DataRow>().Select(r => r[0])));

        string temp = Path.Combine(site.Folder, "temp");
        // Makes sure the folder exists (no-op if it does) before a file is put into it.
        Directory.CreateDirectory(temp);
        File.WriteAllText(Path.Combine(temp, "x.xlsx"), "x");
        b.PostBack("Admin/DB_Tool.aspx", F(), "btn_clear");
        // The clear button empties the temp folder.
        Assert.Empty(Directory.GetFileSystemEntries(temp));

        // The address is written into web.config, then shown by the restarted page.
        b.PostBack("Admin/DB_Tool.aspx", F("txt_alwayto", "cc9@example.com"), "btn_alwayto");
        Assert.Equal("cc9@example.com", Config("alwaysentto"));
        Until(b, "Admin/DB_Tool.aspx", x => x.Body.Contains("value=\"cc9@example.com\""));
        Assert.Contains("value=\"cc9@example.com\"", b.Body);
        // Posting an empty address clears the key's value.
        b.PostBack("Admin/DB_Tool.aspx", F("txt_alwayto", ""), "btn_alwayto");
        Until(b, "Admin/DB_Tool.aspx", x => !x.Body.Contains("cc9@example.com"));
        Assert.Equal("", Config("alwaysentto"));
    }

    [Fact]
    public void DB_Tool_empties_the_tables_not_kept_and_runs_the_script_again_without_doubling_rows()
    {
        Browser b = Admin("adm9sql");
        site.Query("insert into book_booklist(intro) values('gone9')");
        int areas = site.Query("select id from book_category_area").Rows.Count;
        // Emptying removes every booking but keeps the areas and the user rows.
        b.PostBack("Admin/DB_Tool.aspx", F(), "btn_del");
        Assert.Empty(site.Query("select id from book_booklist").Rows);
        Assert.Equal(areas, site.Query("select id from book_category_area").Rows.Count);
        Assert.NotEmpty(site.Query("select uid from users_users where username='adm9sql'").Rows);

        // The table is dropped so re-running the script must create it again; the select below
        // throws if it didn't.
        site.Query("drop table locations");
        int rooms = site.Query("select id from book_categories").Rows.Count;
        b.PostBack("Admin/DB_Tool.aspx", F(), "btn_install");
        Assert.Equal(new[] { "操作成功" }, b.Alerts);
        site.Query("select id, lat, lng, uid, username, address, adddate from locations");
        // Room and area counts are unchanged, so the script does not insert its rows a second
        // time.
        Assert.Equal(rooms, site.Query("select id from book_categories").Rows.Count);
        Assert.Equal(areas, site.Query("select id from book_category_area").Rows.Count);
    }

    [Fact]
    public void UserDeptReset_rebuilds_the_departments_from_the_users()
    {
        // The departments are saved first so they can be written back at the end.
        System.Data.DataTable before = site.Query("select catname, orderid from users_dept");
        // A department no user has, which the rebuild must drop.
        site.Query("insert into users_dept(catname) values('stale9')");
        site.Query("insert into users_users(username, department) values('dept9', '部门九')");
        Browser b = Admin("adm9dept");
        b.PostBack("Admin/UserDeptReset.aspx", F(), "Button2");
        Assert.Equal(new[] { "操作成功" }, b.Alerts);
        string[] depts = site.Query("select catname from users_dept order by catname").Rows.Cast<System.Data.DataRow>().Select(r => r[0].ToString()).ToArray();
        // After the rebuild the departments are exactly the distinct non-empty departments of the
        // users, in the same order.
        Assert.Equal(site.Query("select distinct department from users_users where department!='' order by department").Rows.Cast<System.Data.DataRow>().Select(r => r[0].ToString()), depts);
        Assert.Contains("部门九", depts);

        // the other tests' departments come back
        site.Query("delete from users_users where username='dept9' delete from users_dept");
        // The saved rows go back with their names and order.
        foreach (System.Data.DataRow r in before.Rows)
        {
            site.Query("insert into users_dept(catname, orderid) values(@p0, @p1)", r[0], r[1]);
        }
    }

    [Fact]
    public void Admin_home_shows_the_version_and_saves_the_company_name()
    {
        Browser b = Admin("adm9home");
        // The version is read from the built Book.dll, so the page must show the assembly version.
        string version = AssemblyName.GetAssemblyName(Path.Combine(site.Folder, "bin", "Book.dll")).Version.ToString();
        Assert.Contains(">" + version + "</span>", b.Get("Admin/Default.aspx"));
        string company = Config("companyname");
        b.PostBack("Admin/Default.aspx", F("txt_companyname", "公司九"), "btn_companyname");
        // The booking home still answers 200 after the rewrite of web.config.
        b.Get("book/");
        Assert.Equal(200, b.Status);
        Until(b, "Admin/Default.aspx", x => x.Body.Contains("value=\"公司九\""));
        Assert.Contains("value=\"公司九\"", b.Body);
        // The old company name is saved back and waited for, so later tests see it.
        b.PostBack("Admin/Default.aspx", F("txt_companyname", company), "btn_companyname");
        Until(b, "Admin/Default.aspx", x => x.Body.Contains("value=\"" + company + "\""));
    }

    [Fact]
    public void Upload_saves_an_allowed_file_into_the_upload_folder_and_refuses_another_extension()
    {
        Browser b = Admin("adm9up");
        string body = Upload(b, "a9.txt", "hello9");
        // The answer script hands the opener a path of six digits, a word and ".txt", and the
        // original file name.
        Match m = Regex.Match(body, "window.opener.AddAttach\\('files','div_\\d+','(/upload/\\d{6}/\\w+\\.txt)','a9.txt'\\)");
        Assert.True(m.Success, body);
        // The path from the script, joined to the site folder, holds the uploaded text.
        Assert.Equal("hello9", File.ReadAllText(site.Folder + m.Groups[1].Value));
        Assert.Contains("src=\"" + m.Groups[1].Value + "\"", b.Get("Admin/Upload2.aspx?orginFile=" + Uri.EscapeDataString(m.Groups[1].Value)));

        // Files under upload are counted so the refused upload can be shown to add none.
        int files = Directory.GetFiles(Path.Combine(site.Folder, "upload"), "*", SearchOption.AllDirectories).Length;
        Upload(b, "x9.aspx", "<%@ Page %>");
        Assert.Equal(new[] { "禁止上传.aspx类型的文件" }, b.Alerts);
        Assert.Equal(files, Directory.GetFiles(Path.Combine(site.Folder, "upload"), "*", SearchOption.AllDirectories).Length);
        Assert.Contains("','b9\\u0027s.txt'); self.close();", Upload(b, "b9's.txt", "x"));
    }

    // Posts SimlpeUploadFile.aspx with a file, as the upload window of Admin/Upload.aspx does.
    string Upload(Browser b, string name, string content)
    {
        const string url = "SimlpeUploadFile.aspx?cid=files";
        // The page is loaded first to get its hidden form fields, which the post must send back.
        b.Get(url);
        string boundary = "----b9", form = "";
        foreach (Match m in Regex.Matches(b.Body, "<input type=\"hidden\" name=\"(\\w+)\" id=\"\\w+\" value=\"([^\"]*)\""))
        {
            // Each hidden input becomes a form part; its value is HTML-decoded because the markup
            // holds it encoded.
            form += "--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + m.Groups[1].Value + "\"\r\n\r\n" + WebUtility.HtmlDecode(m.Groups[2].Value) + "\r\n";
        }
        // A part named Button1 makes the page run that button; its value does not matter.
        form += "--" + boundary + "\r\nContent-Disposition: form-data; name=\"Button1\"\r\n\r\nx\r\n";
        // The file goes in the part named f, with the given name as filename, and the closing
        // boundary ends the body.
        form += "--" + boundary + "\r\nContent-Disposition: form-data; name=\"f\"; filename=\"" + name + "\"\r\nContent-Type: application/octet-stream\r\n\r\n" + content + "\r\n--" + boundary + "--\r\n";
        // The relative url is resolved against site.Url.
        HttpWebRequest req = (HttpWebRequest)WebRequest.Create(new Uri(new Uri(site.Url), url));
        req.Method = "POST";
        // The browser's cookies go with the request, so the post runs in the administrator's
        // session.
        req.CookieContainer = b.Cookies;
        req.ContentType = "multipart/form-data; boundary=" + boundary;
        // Encoded as UTF-8, so non-ASCII names and content arrive as sent.
        byte[] data = Encoding.UTF8.GetBytes(form);
        using (Stream s = req.GetRequestStream())
        {
            s.Write(data, 0, data.Length);
        }
        using (WebResponse res = req.GetResponse())
        {
            // The answer becomes b's body, so b holds it as its current page as after its own
            // requests.
            return b.Body = new StreamReader(res.GetResponseStream(), Encoding.UTF8).ReadToEnd();
        }
    }
}
