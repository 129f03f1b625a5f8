using System;
using System.Web;
using System.Web.UI;

/// <summary>
/// Base page of the admin pages: only users in the Administrators role get through.
/// </summary>
public class AdmBase : System.Web.UI.Page
{
    protected override void OnInit(EventArgs e)
    {
        if (UserHelper.GetUserId <= 0)
        {
            Response.Redirect(AppHelper.GetAppPath() + "login.aspx", true);
        }
        if (!RoleHelper.IsAdmin)
        {
            Response.StatusCode = 403;
            Response.ContentType = "text/html; charset=utf-8";
            Response.Write("没有权限");
            Response.End();
        }
        base.OnInit(e);
    }
}
