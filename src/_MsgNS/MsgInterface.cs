using System.Web;


namespace _MsgNS
{
    public class _Msg
    {
        public string touser;
        public int agentid;
        public string msgtype = "text";
        public _content text;
    }

    public class _content
    {
        public string content;

    }
}
