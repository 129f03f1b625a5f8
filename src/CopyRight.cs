using System;
using System.Web.UI;

public class CopyRight
{
    /// <summary>
    /// Puts the copyright line (company name and the site's version) into the lbl_copyright
    /// control of the page or its master pages, where there is one.
    /// </summary>
    public static void Check(Page page)
    {
        Control c = page.FindControl("lbl_copyright");
        for (MasterPage m = page.Master; c == null && m != null; m = m.Master)
        {
            c = m.FindControl("lbl_copyright");
        }
        ITextControl t = c as ITextControl;
        if (t != null)
        {
            t.Text = "Copyright © " + Helper.GetWebconfig("companyname") + " " + typeof(CopyRight).Assembly.GetName().Version.ToString();
        }
    }
}
