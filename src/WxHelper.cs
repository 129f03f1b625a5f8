using System.Web.Script.Serialization;
using _MsgNS;

/// <summary>
/// WeCom text messages from the app.
/// </summary>
public class WxHelper
{
    /// <summary>
    /// Sends content to the user ids in toUser (separated by ',' or ';'); returns the API reply.
    /// </summary>
    public static string SendNotice(string toUser, string content)
    {
        _Msg msg = new _Msg();
        msg.touser = string.Join("|", toUser.Split(',', ';'));
        msg.agentid = int.Parse(QywxParam.GetKey("AgentId"));
        msg.text = new _content();
        msg.text.content = content;
        string url = QywxParam.GetKey("Msg_URL").Replace("#", "&").Replace("{token}", QywxParam.GetAppAccessToken());
        return HttpUtility2.SendPostHttpRequest(url, "application/json", new JavaScriptSerializer().Serialize(msg));
    }
}
