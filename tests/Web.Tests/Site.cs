using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

[CollectionDefinition("site")]
public class SiteCollection : ICollectionFixture<Site>
{
}

/// <summary>
/// The booking site, started once for all web tests by host/start.sh on a copy of src/Book with
/// free ports: the SQL Server stand-in on a fresh folder, the mail sink, fastcgi-mono-server4 and
/// nginx. The schema is installed through Install/Default.aspx, as a user does it.
/// </summary>
public class Site : IDisposable
{
    public readonly string Folder;   // the copy of src/Book
    public readonly string Url;      // http://127.0.0.1:port/
    public readonly Browser Installer;  // the browser that installed the site, on the page the install led to
    readonly string run;
    readonly int dbPort;
    readonly Process host;

    public Site()
    {
        string repo = AppDomain.CurrentDomain.BaseDirectory;
        while (!File.Exists(Path.Combine(repo, "Book.sln")))
        {
            repo = Path.GetDirectoryName(repo);
        }
        string temp = Path.Combine(Path.GetTempPath(), "booksite-" + Guid.NewGuid().ToString("N"));
        Folder = Path.Combine(temp, "site");
        run = Path.Combine(temp, "run");
        Directory.CreateDirectory(temp);
        Process.Start("chmod", "700 " + temp).WaitForExit();  // only its owner may enter, as a checkout in a home folder
        Copy(Path.Combine(repo, "src", "Book"), Folder);
        File.Delete(Path.Combine(Folder, "Install", "lock.txt"));

        int[] ports = Enumerable.Range(0, 7).Select(i => FreePort()).ToArray();
        dbPort = ports[2];
        Url = "http://127.0.0.1:" + ports[0] + "/";
        Edit("web.config", s => s.Replace("127.0.0.1,14330", "127.0.0.1," + dbPort));
        Edit("app_data/email.xml", s => Regex.Replace(s, "<value>8025</value>", "<value>" + ports[3] + "</value>").Replace("127.0.0.1:18091", "127.0.0.1:" + ports[4]));
        Edit("web.config", s => s.Replace("127.0.0.1:3389", "127.0.0.1:" + ports[5]));
        Edit("app_data/dd_config.xml", s => s.Replace("127.0.0.1:18090", "127.0.0.1:" + ports[6]).Replace("http://127.0.0.1:8080/", Url));
        Edit("app_data/qywx_config.xml", s => s.Replace("127.0.0.1:18090", "127.0.0.1:" + ports[6]));

        ProcessStartInfo psi = new ProcessStartInfo("setsid", "bash \"" + Path.Combine(repo, "host", "start.sh") + "\"");
        psi.UseShellExecute = false;
        psi.RedirectStandardOutput = true;
        psi.EnvironmentVariables["SITE"] = Folder;
        psi.EnvironmentVariables["RUN"] = run;
        psi.EnvironmentVariables["PORT"] = ports[0].ToString();
        psi.EnvironmentVariables["DB_PORT"] = dbPort.ToString();
        psi.EnvironmentVariables["SMTP_PORT"] = ports[3].ToString();
        psi.EnvironmentVariables["LDAP_PORT"] = ports[5].ToString();
        psi.EnvironmentVariables["API_PORT"] = ports[6].ToString();
        psi.EnvironmentVariables["EWS_PORT"] = ports[4].ToString();
        host = Process.Start(psi);
        try
        {
            WaitUntilUp();
            Installer = new Browser(this);
            string body = Installer.PostBack("Install/Default.aspx",
                new Dictionary<string, string> { { "svr", "127.0.0.1," + dbPort }, { "db", "book" }, { "uid", "sa" }, { "pwd", "sa" } }, "Button1");
            if (!File.Exists(Path.Combine(Folder, "Install", "lock.txt")))
            {
                throw new Exception("install failed: " + body);
            }
        }
        catch
        {
            Stop();  // the logs stay in the run folder
            throw;
        }
    }

    static void Copy(string from, string to)
    {
        Directory.CreateDirectory(to);
        foreach (string f in Directory.GetFiles(from))
        {
            File.Copy(f, Path.Combine(to, Path.GetFileName(f)));
        }
        foreach (string d in Directory.GetDirectories(from))
        {
            Copy(d, Path.Combine(to, Path.GetFileName(d)));
        }
    }

    static int FreePort()
    {
        TcpListener l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    void WaitUntilUp()
    {
        for (int i = 0; i < 180; i++)
        {
            Browser b = new Browser(this);
            try
            {
                b.Get("login.aspx");
                if (b.Status == 200)
                {
                    return;
                }
            }
            catch (WebException)
            {
            }
            Thread.Sleep(1000);
        }
        throw new Exception("the site did not start; see " + run);
    }

    /// <summary>
    /// Rewrites a file of the site copy (a path relative to its root) and waits for the site.
    /// </summary>
    public void Edit(string file, Func<string, string> change)
    {
        string path = Path.Combine(Folder, file);
        File.WriteAllText(path, change(File.ReadAllText(path)));
        if (host != null)
        {
            Thread.Sleep(3000);  // the site notices the change and restarts
            WaitUntilUp();
        }
    }

    /// <summary>
    /// Sets an appSettings value of the site's web.config (the site restarts).
    /// </summary>
    public void Setting(string key, string value)
    {
        Edit("web.config", s => Regex.Replace(s, "(<add key=\"" + key + "\" value=\")[^\"]*", "${1}" + value));
    }

    /// <summary>
    /// Form fields from name, value pairs.
    /// </summary>
    public static Dictionary<string, string> F(params string[] kv)
    {
        Dictionary<string, string> d = new Dictionary<string, string>();
        for (int i = 0; i < kv.Length; i += 2)
        {
            d[kv[i]] = kv[i + 1];
        }
        return d;
    }

    /// <summary>
    /// Rows of a query on the site's database; @p0, @p1, ... are the values.
    /// </summary>
    public DataTable Query(string sql, params object[] values)
    {
        using (SqlConnection con = new SqlConnection("Data Source=127.0.0.1," + dbPort + ";Initial Catalog=book;User ID=sa;Password=sa;"))
        {
            SqlCommand cmd = new SqlCommand(sql, con);
            for (int i = 0; i < values.Length; i++)
            {
                cmd.Parameters.AddWithValue("@p" + i, values[i]);
            }
            DataTable dt = new DataTable();
            new SqlDataAdapter(cmd).Fill(dt);
            return dt;
        }
    }

    /// <summary>
    /// The newest mail the sink received for the address (headers, then the decoded body), waiting
    /// up to 20 seconds; null when none came.
    /// </summary>
    public string Mail(string to)
    {
        for (int i = 0; i < 40; i++)
        {
            string log = File.ReadAllText(Path.Combine(run, "mail.log"));
            string mail = Regex.Split(log, "-+ MESSAGE FOLLOWS -+").Skip(1).Select(m => m.Split(new[] { "------------ END MESSAGE" }, StringSplitOptions.None)[0])
                .Where(m => Regex.IsMatch(m, "^To: .*" + Regex.Escape(to), RegexOptions.Multiline)).LastOrDefault();
            if (mail != null)
            {
                int split = mail.IndexOf("\n\n", StringComparison.Ordinal);
                string body = mail.Substring(split + 2).Trim();
                if (mail.Substring(0, split).Contains("Content-Transfer-Encoding: base64"))
                {
                    body = Encoding.UTF8.GetString(Convert.FromBase64String(body));
                }
                return mail.Substring(0, split) + "\n\n" + body;
            }
            Thread.Sleep(500);
        }
        return null;
    }

    /// <summary>
    /// A log of the run folder, e.g. openapi.log (the WeCom messages the stand-in received) or
    /// ews.log (the mails the Exchange stand-in took).
    /// </summary>
    public string Log(string name)
    {
        return File.ReadAllText(Path.Combine(run, name));
    }

    /// <summary>
    /// A browser that has registered a new user through Register.aspx and so is signed in.
    /// </summary>
    public Browser Register(string username, string password, string email)
    {
        Browser b = new Browser(this);
        b.PostBack("Register.aspx", new Dictionary<string, string> { { "username", username }, { "password", password },
            { "confirmpassword", password }, { "email", email }, { "txt_displayname", username + " D" } }, "submit");
        return b;
    }

    /// <summary>
    /// A browser that has signed in through login.aspx (or tried to: see its Body).
    /// </summary>
    public Browser Login(string username, string password)
    {
        Browser b = new Browser(this);
        b.PostBack("login.aspx", new Dictionary<string, string> { { "txt_username", username }, { "txt_pwd", password } }, "Button1");
        return b;
    }

    /// <summary>
    /// Makes the user an administrator through book/InitAdminRole.aspx; it takes effect at the next sign-in.
    /// </summary>
    public void MakeAdmin(string username)
    {
        new Browser(this).PostBack("book/InitAdminRole.aspx", new Dictionary<string, string> { { "TextBox1", username } }, "Button1");
    }

    void Stop()
    {
        Process.Start("kill", "-TERM -- -" + host.Id).WaitForExit();
        host.WaitForExit(10000);
    }

    public void Dispose()
    {
        Stop();
        Directory.Delete(Path.GetDirectoryName(Folder), true);
    }
}

/// <summary>
/// A browser without script: a cookie jar, redirects followed, forms posted back with all their fields.
/// </summary>
public class Browser
{
    readonly Site site;
    public readonly CookieContainer Cookies = new CookieContainer();
    public string Url;      // address of the last page, after redirects
    public string Host;     // a Host header other than the address's own
    public int Status;
    public string Body;

    public Browser(Site site)
    {
        this.site = site;
    }

    /// <summary>
    /// GETs a page (a path relative to the site root, or an absolute URL) and returns its body.
    /// </summary>
    public string Get(string url)
    {
        return Send(new Uri(new Uri(site.Url), url), null);
    }

    /// <summary>
    /// GETs the page, then posts its form back as a browser does when the button is clicked: every
    /// field with its current value, overridden by fields (matched by name, or by the end of a
    /// name inside a master page, "…$name"). A null url posts back the page already open; a null
    /// button posts the form as a script's __doPostBack does (its fields among the given ones).
    /// </summary>
    public string PostBack(string url, IDictionary<string, string> fields, string button)
    {
        if (url != null)
        {
            Get(url);
        }
        Dictionary<string, string> form = new Dictionary<string, string>();
        Dictionary<string, string> buttons = new Dictionary<string, string>();
        foreach (Match m in Regex.Matches(Body, "<input[^>]*>"))
        {
            string type = Attr(m.Value, "type") ?? "text";
            string name = Attr(m.Value, "name");
            if (name == null || ((type == "checkbox" || type == "radio") && !m.Value.Contains("checked")))
            {
                continue;
            }
            (type == "submit" ? buttons : form)[name] = Attr(m.Value, "value") ?? "";
        }
        foreach (Match m in Regex.Matches(Body, "<textarea[^>]*name=\"([^\"]*)\"[^>]*>(.*?)</textarea>", RegexOptions.Singleline))
        {
            form[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
        }
        foreach (Match m in Regex.Matches(Body, "<select[^>]*name=\"([^\"]*)\"[^>]*>(.*?)</select>", RegexOptions.Singleline))
        {
            MatchCollection options = Regex.Matches(m.Groups[2].Value, "<option[^>]*>");
            Match selected = options.Cast<Match>().FirstOrDefault(o => o.Value.Contains("selected")) ?? options.Cast<Match>().FirstOrDefault();
            if (selected != null)
            {
                form[m.Groups[1].Value] = Attr(selected.Value, "value");
            }
        }
        foreach (KeyValuePair<string, string> f in fields)
        {
            form[Name(form.Keys, f.Key)] = f.Value;
        }
        if (button != null)
        {
            string b = Name(buttons.Keys, button);
            // a link or an AutoPostBack list posts its name as __EVENTTARGET through the page's script
            List<string> targets = Regex.Matches(Body, "__doPostBack\\(\\\\?&#39;([^&\\\\]*)").Cast<Match>().Select(m => m.Groups[1].Value).ToList();
            if (buttons.ContainsKey(b))
            {
                form[b] = buttons[b];
            }
            else if (targets.Contains(Name(targets, button)))
            {
                form["__EVENTTARGET"] = Name(targets, button);
            }
            else
            {
                throw new Exception("no button " + button + " on " + Url + " (" + Status + "): " + Body);
            }
        }
        string action = WebUtility.HtmlDecode(Attr(Regex.Match(Body, "<form[^>]*>").Value, "action"));
        return Send(new Uri(new Uri(Url), action), string.Join("&", form.Select(f => Uri.EscapeDataString(f.Key) + "=" + Uri.EscapeDataString(f.Value))));
    }

    /// <summary>
    /// The alert messages the page's scripts show.
    /// </summary>
    public string[] Alerts
    {
        get { return Regex.Matches(Body, "alert\\('([^']*)'\\)").Cast<Match>().Select(m => Regex.Unescape(m.Groups[1].Value)).ToArray(); }
    }

    static string Name(IEnumerable<string> names, string name)
    {
        return names.FirstOrDefault(n => n == name) ?? names.FirstOrDefault(n => n.EndsWith("$" + name)) ?? name;
    }

    static string Attr(string tag, string name)
    {
        Match m = Regex.Match(tag, "\\s" + name + "=\"([^\"]*)\"");
        return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
    }

    string Send(Uri url, string post)
    {
        for (int i = 0; i < 10; i++)
        {
            HttpWebRequest req = (HttpWebRequest)WebRequest.Create(url);
            req.AllowAutoRedirect = false;
            req.CookieContainer = Cookies;
            if (Host != null)
            {
                req.Host = Host;
            }
            if (post != null)
            {
                req.Method = "POST";
                req.ContentType = "application/x-www-form-urlencoded";
                byte[] data = Encoding.UTF8.GetBytes(post);
                using (Stream s = req.GetRequestStream())
                {
                    s.Write(data, 0, data.Length);
                }
            }
            HttpWebResponse res;
            try
            {
                res = (HttpWebResponse)req.GetResponse();
            }
            catch (WebException e) when (e.Response != null)
            {
                res = (HttpWebResponse)e.Response;
            }
            using (res)
            {
                Url = url.ToString();
                Status = (int)res.StatusCode;
                Body = new StreamReader(res.GetResponseStream(), Encoding.UTF8).ReadToEnd();
                if (Status < 300 || Status >= 400)
                {
                    return Body;
                }
                url = new Uri(url, res.Headers["Location"]);
                post = null;
            }
        }
        throw new Exception("too many redirects: " + Url);
    }
}
