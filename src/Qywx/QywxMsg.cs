/*
 * Shape of the JSON body WxHelper.SendNotice posts for a WeCom text message.
 */
using System.Web;


namespace Qywx
{
    public class QywxMsg
    {
        public string touser;
        public int agentid;
        public string msgtype = "text";
        public QywxText text;
    }

    public class QywxText
    {
        public string content;

    }
}
