using System.Web.Script.Serialization;
using Qywx;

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
        QywxMsg msg = new QywxMsg();
        msg.touser = string.Join("|", toUser.Split(',', ';'));
        msg.agentid = int.Parse(QywxParam.GetKey("AgentId"));
        msg.text = new QywxText();
        msg.text.content = content;
        string url = QywxParam.GetKey("Msg_URL").Replace("#", "&").Replace("{token}", QywxParam.GetAppAccessToken());
        return HttpUtility2.SendPostHttpRequest(url, "application/json", new JavaScriptSerializer().Serialize(msg));
    }
}
