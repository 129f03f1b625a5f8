using System;
using System.IO;
using System.Web;
using System.Web.UI.WebControls;

public class AppHelper
{
    /// <summary>
    /// Virtual root of the site ending in "/": the apppath setting, else the application path.
    /// </summary>
    public static string GetAppPath()
    {
        string apppath = Helper.GetWebconfig("apppath");
        if (apppath == "")
        {
            apppath = HttpContext.Current.Request.ApplicationPath;
        }
        return apppath.EndsWith("/") ? apppath : apppath + "/";
    }

    /// <summary>
    /// Saves the upload under upload/yyyyMM/ with a new name and returns its URL path.
    /// </summary>
    public static string SaveFile(FileUpload f)
    {
        string dir = GetAppPath() + "upload/" + DateTime.Now.ToString("yyyyMM") + "/";
        Directory.CreateDirectory(HttpContext.Current.Server.MapPath(dir));
        string path = dir + Guid.NewGuid().ToString("N") + Path.GetExtension(f.FileName).ToLower();
        f.SaveAs(HttpContext.Current.Server.MapPath(path));
        return path;
    }
}
