using System;
using System.Collections;
using System.Configuration;
using System.Data;
using System.IO;
using System.Net;
using System.Net.Mail;
using System.Security;
using System.Text;
using System.Web;
using System.Web.Caching;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;
using Book.BLL;

public class Helper
{
    public static string GetCon()
    {
        return GetCon("connectionstring");
    }

    public static string GetCon(string name)
    {
        return ConfigurationManager.ConnectionStrings[name].ConnectionString;
    }

    /// <summary>
    /// appSettings value of key, "" when the key is missing.
    /// </summary>
    public static string GetWebconfig(string key)
    {
        return ConfigurationManager.AppSettings[key] ?? "";
    }

    /// <summary>
    /// Writes key into the appSettings of ~/web.config (adds it when missing).
    /// </summary>
    public static void UpdateWebconfig(string key, string value)
    {
        string file = HttpContext.Current.Server.MapPath("~/web.config");
        XmlDocument document = new XmlDocument();
        document.Load(file);
        XmlElement settings = document["configuration"]["appSettings"];
        XmlElement node = settings.SelectSingleNode("add[@key='" + key + "']") as XmlElement;
        if (node == null)
        {
            node = document.CreateElement("add");
            node.SetAttribute("key", key);
            settings.AppendChild(node);
        }
        node.SetAttribute("value", value);
        document.Save(file);
    }

    #region XML
    public static DataTable ReadConfigXml(string xmlpath)
    {
        return Dd.DdParam.ReadConfigXml(xmlpath);
    }

    public static object ReadConfigValue(DataTable dt, string name)
    {
        return Dd.DdParam.ReadConfigValue(dt, name);
    }

    public static DataSet Readxml(string xmlpath)
    {
        DataSet ds = new DataSet();
        ds.ReadXml(HttpContext.Current.Server.MapPath(xmlpath));
        return ds;
    }

    /// <summary>
    /// Sets the value of each named row of dt and writes the table back to xmlpath.
    /// </summary>
    public static void UpdateConfigValue(string xmlpath, DataTable dt, string[] names, string[] values)
    {
        for (int i = 0; i < names.Length; i++)
        {
            dt.Rows.Find(names[i])["value"] = values[i];
        }
        dt.DataSet.WriteXml(HttpContext.Current.Server.MapPath(xmlpath));
    }
    #endregion

    #region Cache / Session
    /// <summary>
    /// DataSet of sql, kept in the application cache under key for ten minutes.
    /// </summary>
    public static object GetCache(string key, string sql)
    {
        object o = HttpRuntime.Cache[key];
        if (o == null)
        {
            o = DBHelper.Instance.ExeDataSet(sql);
            HttpRuntime.Cache.Insert(key, o, null, DateTime.Now.AddMinutes(10), Cache.NoSlidingExpiration);
        }
        return o;
    }

    /// <summary>
    /// DataSet of sql, kept in the user's session under key.
    /// </summary>
    public static object GetSession(string key, string sql)
    {
        object o = HttpContext.Current.Session[key];
        if (o == null)
        {
            o = DBHelper.Instance.ExeDataSet(sql);
            HttpContext.Current.Session[key] = o;
        }
        return o;
    }

    public static void RefreshSession(string key)
    {
        HttpContext.Current.Session.Remove(key);
    }

    /// <summary>
    /// Empties the application cache.
    /// </summary>
    public static void Refresh()
    {
        Refresh("");
    }

    /// <summary>
    /// Removes the cache entries whose key starts with prefix.
    /// </summary>
    public static void Refresh(string prefix)
    {
        ArrayList keys = new ArrayList();
        foreach (DictionaryEntry entry in HttpRuntime.Cache)
        {
            if (entry.Key.ToString().StartsWith(prefix))
            {
                keys.Add(entry.Key);
            }
        }
        foreach (string key in keys)
        {
            HttpRuntime.Cache.Remove(key);
        }
    }
    #endregion

    #region Page
    /// <summary>
    /// Shows msg in an alert when the page loads in the browser.
    /// </summary>
    public static void Result(Page p, string msg)
    {
        Result(p, msg, "");
    }

    /// <summary>
    /// Shows msg in an alert, then sends the browser to url.
    /// </summary>
    public static void Result(Page p, string msg, string url)
    {
        string js = "alert('" + HttpUtility.JavaScriptStringEncode(msg) + "');";
        if (url != "")
        {
            js += "location.href='" + HttpUtility.JavaScriptStringEncode(url) + "';";
        }
        p.ClientScript.RegisterStartupScript(p.GetType(), "result", js, true);
    }

    /// <summary>
    /// Times of day in half-hour steps, text and value "HH:mm".
    /// </summary>
    public static void FillTimes(ListControl l)
    {
        l.Items.Clear();
        for (DateTime t = DateTime.Today; t < DateTime.Today.AddDays(1); t = t.AddMinutes(30))
        {
            l.Items.Add(new ListItem(t.ToString("HH:mm"), t.ToString("HH:mm")));
        }
    }

    public static string GetCheckBoxListText(CheckBoxList c)
    {
        return JoinSelected(c, li => li.Text);
    }

    public static string GetCheckBoxListValue(CheckBoxList c)
    {
        return JoinSelected(c, li => li.Value);
    }

    /// <summary>
    /// part of each ticked item, each followed by ';'.
    /// </summary>
    static string JoinSelected(CheckBoxList c, Func<ListItem, string> part)
    {
        string s = "";
        foreach (ListItem li in c.Items)
        {
            if (li.Selected)
            {
                s += part(li) + ";";
            }
        }
        return s;
    }

    /// <summary>
    /// Ticks the items whose text is in the ';' list text.
    /// </summary>
    public static void SetCheckBoxListText(string text, CheckBoxList c)
    {
        string[] texts = text.Split(';');
        foreach (ListItem li in c.Items)
        {
            li.Selected = Array.IndexOf(texts, li.Text) >= 0;
        }
    }

    /// <summary>
    /// Absolute URL of a path relative to the application root.
    /// </summary>
    public static string GetFullUrl(string url)
    {
        return HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) + AppHelper.GetAppPath() + url;
    }
    #endregion

    #region Mail
    public static bool IsSendmail
    {
        get { return GetWebconfig("issendmail") == "1"; }
    }

    /// <summary>
    /// Sends over SMTP, or over Exchange when isusenetsendmail is "0"; nothing when to holds no address.
    /// </summary>
    public static void Sendmail(string to, string subject, string body)
    {
        if (FormatEmail(to).Replace(";", "") == "")
        {
            return;
        }
        if (GetWebconfig("isusenetsendmail") == "0")
        {
            SendmailViaEWS(to, subject, body);
        }
        else
        {
            SendmailViaNet(to, subject, body);
        }
    }

    /// <summary>
    /// HTML mail to the ';' separated addresses over the SMTP server set in email.xml.
    /// </summary>
    public static void SendmailViaNet(string to, string subject, string body)
    {
        DataTable dtemail = ReadConfigXml(VarHelper.Emailpath);
        MailMessage message = new MailMessage();
        foreach (string mail in FormatEmail(to).Split(';'))
        {
            if (mail != "")
            {
                message.To.Add(mail);
            }
        }
        message.From = new MailAddress(ReadConfigValue(dtemail, "mail").ToString(), ReadConfigValue(dtemail, "friendlyname").ToString());
        message.Subject = subject;
        message.Body = body;
        message.IsBodyHtml = true;

        SmtpClient smtpClient = new SmtpClient(ReadConfigValue(dtemail, "smtp").ToString(), int.Parse(ReadConfigValue(dtemail, "port").ToString()));
        smtpClient.EnableSsl = ReadConfigValue(dtemail, "isssl").ToString() == "1";
        string userName = ReadConfigValue(dtemail, "username").ToString();
        if (userName != "")
        {
            smtpClient.Credentials = new NetworkCredential(userName, ReadConfigValue(dtemail, "password").ToString());
        }
        smtpClient.Send(message);
    }

    /// <summary>
    /// HTML mail through an Exchange Web Services CreateItem request to the URL set in email.xml.
    /// </summary>
    public static void SendmailViaEWS(string to, string subject, string body)
    {
        DataTable dtemail = ReadConfigXml(VarHelper.Emailpath);
        StringBuilder sb = new StringBuilder();
        sb.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
        sb.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\" xmlns:t=\"http://schemas.microsoft.com/exchange/services/2006/types\" xmlns:m=\"http://schemas.microsoft.com/exchange/services/2006/messages\">");
        sb.Append("<soap:Header><t:RequestServerVersion Version=\"" + SecurityElement.Escape(ReadConfigValue(dtemail, "ews_exchangeversion").ToString()) + "\"/></soap:Header>");
        sb.Append("<soap:Body><m:CreateItem MessageDisposition=\"SendOnly\"><m:Items><t:Message>");
        sb.Append("<t:Subject>" + SecurityElement.Escape(subject) + "</t:Subject>");
        sb.Append("<t:Body BodyType=\"HTML\">" + SecurityElement.Escape(body) + "</t:Body>");
        sb.Append("<t:ToRecipients>");
        foreach (string mail in FormatEmail(to).Split(';'))
        {
            if (mail != "")
            {
                sb.Append("<t:Mailbox><t:EmailAddress>" + SecurityElement.Escape(mail) + "</t:EmailAddress></t:Mailbox>");
            }
        }
        sb.Append("</t:ToRecipients>");
        sb.Append("<t:From><t:Mailbox><t:EmailAddress>" + SecurityElement.Escape(ReadConfigValue(dtemail, "ews_mail").ToString()) + "</t:EmailAddress></t:Mailbox></t:From>");
        sb.Append("</t:Message></m:Items></m:CreateItem></soap:Body></soap:Envelope>");

        WebClient client = new WebClient();
        client.Encoding = Encoding.UTF8;
        client.Credentials = new NetworkCredential(ReadConfigValue(dtemail, "ews_username").ToString(), ReadConfigValue(dtemail, "ews_password").ToString(), ReadConfigValue(dtemail, "ews_domain").ToString());
        client.Headers[HttpRequestHeader.ContentType] = "text/xml; charset=utf-8";
        string ret = client.UploadString(ReadConfigValue(dtemail, "ews_exchangewebservice").ToString(), sb.ToString());
        if (!ret.Contains("ResponseClass=\"Success\""))
        {
            throw new Exception("EWS: " + ret);
        }
    }

    public static string FormatEmail(string email)
    {
        return BookHelper.FormatEmail(email);
    }
    #endregion

    /// <summary>
    /// Sign-in against the directory set in web.config instead of the local password.
    /// </summary>
    public static bool IsUseAd
    {
        get { return GetWebconfig("isusead") == "1"; }
    }

    /// <summary>
    /// A ',' list of the non-empty parts of a ';' list, so "1;2;;" becomes "1,2".
    /// </summary>
    public static string FormatIds(string ids)
    {
        return string.Join(",", ids.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
    }

    static Random _rand = new Random();

    /// <summary>
    /// A number of n digits.
    /// </summary>
    public static string GetRand(int n)
    {
        lock (_rand)
        {
            string s = _rand.Next(1, 10).ToString();
            while (s.Length < n)
            {
                s += _rand.Next(0, 10).ToString();
            }
            return s;
        }
    }

    public static string SimpleEncryptStr(string s)
    {
        return FormsAuthentication.Encrypt(new FormsAuthenticationTicket(s, true, 525600));
    }

    /// <summary>
    /// The text SimpleEncryptStr made, or null for anything else.
    /// </summary>
    public static string SimpleDecryptStr(string s)
    {
        try
        {
            return FormsAuthentication.Decrypt(s).Name;
        }
        catch
        {
            return null;
        }
    }
}
