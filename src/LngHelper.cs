/*
 * Reports whether the request's "isen" cookie holds exactly "1"; a missing cookie or any other
 * value means false, which callers read as non-English.
 */
using System.Web;
using System.Web.Security;



public class LngHelper
{
    public static bool IsEn
    {
        get
        {
            if (HttpContext.Current.Request.Cookies["isen"] == null)
            {
                return false;
            }
            else
            {
                return HttpContext.Current.Request.Cookies["isen"].Value == "1";

            }
        }
    }
}
