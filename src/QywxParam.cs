using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;

/// <summary>
/// WeCom app settings of ~/app_data/qywx_config.xml and the app access token.
/// </summary>
public class QywxParam
{
    static DateTime _lastGetTimeOfAccessToken = DateTime.Now.AddSeconds(-7201);

    static string _AccessToken = "";

    /// <summary>
    /// Makes the next GetAppAccessToken fetch a new token.
    /// </summary>
    public static void DeleteToken()
    {
        _lastGetTimeOfAccessToken = DateTime.Now.AddMinutes(-5);
    }

    /// <summary>
    /// Token of the app (CorpID and AppSecret), shared by all requests until it expires.
    /// </summary>
    public static string GetAppAccessToken()
    {
        if (_lastGetTimeOfAccessToken < DateTime.Now)
        {
            string url = GetKey("Access_Token_URL").Replace("#", "&").Replace("{corpid}", GetKey("CorpID")).Replace("{secret}", GetKey("AppSecret"));
            Dictionary<string, object> r = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(HttpUtility2.SendGetHttpRequest(url));
            _AccessToken = r["access_token"].ToString();
            _lastGetTimeOfAccessToken = DateTime.Now.AddSeconds(Convert.ToInt32(r["expires_in"]) - 1);
        }
        return _AccessToken;
    }

    public static string GetKey(string key)
    {
        return Helper.ReadConfigValue(Helper.ReadConfigXml("~/app_data/qywx_config.xml"), key).ToString();
    }
}
