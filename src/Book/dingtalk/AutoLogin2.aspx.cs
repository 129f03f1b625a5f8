using System;
using System.Security.Cryptography;
using System.Text;
using System.Web;

namespace Book.dingtalk
{
    /// <summary>
    /// DingTalk comes back here (through autologin.aspx) with the login code: the code gives the
    /// user's unionid, the unionid the DingTalk userid, which is the username of users_users. The
    /// userid goes into the ddusername cookie and autologin.aspx signs the user in.
    /// </summary>
    public partial class AutoLogin2 : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            string code = Request.QueryString["code"];
            if (string.IsNullOrEmpty(code))
            {
                Response.Redirect("GetCode_dd.aspx");
            }

            // The app signs the request: the timestamp in milliseconds, hashed with the app secret.
            string timestamp = ((long)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalMilliseconds).ToString();
            string signature = Convert.ToBase64String(new HMACSHA256(Encoding.UTF8.GetBytes(Dd.DdParam.AppSecret)).ComputeHash(Encoding.UTF8.GetBytes(timestamp)));
            string url = Dd.DdParam.GetDdKey("Get_Userinfo_By_Code").Replace("#", "&").Replace("{appkey}", Dd.DdParam.AppKey)
                .Replace("{timestamp}", timestamp).Replace("{signature}", Server.UrlEncode(signature));
            System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
            string _responseString = DdHttpUtility.SendPostHttpRequest(url, js.Serialize(new { tmp_auth_code = code }), "application/json");
            Dd.DdLoginResult r = js.Deserialize(_responseString, typeof(Dd.DdLoginResult)) as Dd.DdLoginResult;
            if (r.errcode != 0)
            {
                Response.Write("钉钉登录失败：" + Server.HtmlEncode(r.errmsg));
                return;
            }
            string userName = Dd.DdParam.Get_Username_By_UnionID(r.user_info.unionid);
            if (string.IsNullOrEmpty(userName))
            {
                Response.Write("钉钉登录失败：找不到用户");
                return;
            }

            HttpCookie dingduser = new HttpCookie("ddusername");
            dingduser.Value = Server.UrlEncode(Helper.SimpleEncryptStr(userName));
            dingduser.Expires = DateTime.Now.AddDays(7);
            dingduser.Path = AppHelper.GetAppPath();
            Response.Cookies.Add(dingduser);
            Response.Redirect("autologin.aspx");
        }
    }
}
