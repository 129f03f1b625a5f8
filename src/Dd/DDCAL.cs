/*
 * Builds and sends calendar event requests to the DingTalk open API for bookings: create, update
 * and cancel. CreateCal and UpdateCal split the attendee list and fill a schedule, or a schedule2,
 * which adds the event id. The schedule holds organizer, location, start and end seconds and
 * summary; it is serialized with JavaScriptSerializer and wrapped under an "event" key before
 * posting. Every call first gets the cached access token from DdParam and appends it to the
 * endpoint URL. The small classes below are the JSON shapes of the request and of the create
 * reply.
 */
using System;
using System.Collections.Generic;

namespace Dd
{
    /// <summary>
    /// Holds an expiry value and a token, both as plain strings.
    /// </summary>
    public class LoginToken
    {
        public string expireIn;
        public string accessToken;
    }
   

    /// <summary>
    /// DdParam.GetAccessToken reads this through DataContractJsonSerializer. Without contract
    /// attributes, the public properties are matched by name to the access_token and expires_in
    /// members of the reply.
    /// </summary>
    public class DdAccessToken
    {
        private string _expires_in;
        private string _access_token;

        public string access_token
        {
            get { return _access_token; }
            set { _access_token = value; }
        }
        public string expires_in
        {
            get { return _expires_in; }
            set { _expires_in = value; }
        }
    }

    //日历
    public class DdCal
    {
        //創建Cal
        public static string CreateCal(DateTime begintime, DateTime endtime, string orgName, string attendList, string subject, string room)
        {
            // The token is fetched before the attendee check, so even a call that returns "" early
            // may request a new token.
            string accessToken = DdParam.GetAppAccessToken();
            string url =@"https://oapi.dingtalk.com/topapi/calendar/v2/event/create?access_token=" + accessToken;
            if (string.IsNullOrEmpty(attendList))
            {
                return "";
            }
            // Commas, semicolons and their full-width forms all separate user ids, and empty
            // pieces are skipped, so "a;;b" gives two attendees. If only separators are given, the
            // event is still sent with an empty attendee list.
            string[] l = attendList.Replace(",", "|").Replace(";", "|").Replace("，", "|").Replace("；", "|").Split(new char[] { '|' });
            schedule sc = new schedule();


            List<attendee> _ls = new List<attendee>();
            foreach (string s in l)
            {
                if (s != "")
                {
                    attendee a = new attendee();
                    a.userid = s;
                    _ls.Add(a);
                }
            }
            sc.attendees =_ls;


            attendee organizer = new attendee();
            organizer.userid = orgName;
            sc.organizer = organizer;

            _location location = new _location();
            location.place = room;
            sc.location = location;

            _timestamp _start = new _timestamp();
            // Both platforms use Qywx.QywxCal.GetTimeStamp, so a booking gets the same seconds in
            // each.
            _start.timestamp = Qywx.QywxCal.GetTimeStamp(begintime);
            sc.start = _start;

            _timestamp _end = new _timestamp();
            _end.timestamp = Qywx.QywxCal.GetTimeStamp(endtime);
            sc.end = _end;

            
            sc.summary = subject;


            System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
            {
                string req = js.Serialize(sc);
                // The serialized schedule becomes the value of "event", e.g.
                // {"event":{"organizer":{...},...} }.
                req = "{\"event\":"+req+" } ";

                string ret = HttpUtility2.SendPostHttpRequest(url, req);

                System.Web.Script.Serialization.JavaScriptSerializer js2 = new System.Web.Script.Serialization.JavaScriptSerializer();
                result2 r = js2.Deserialize<result2>(ret);
                // The event id sits inside the nested result object of the reply; an error reply
                // has none, and "" is returned as when no event is created.
                return r.result == null ? "" : r.result.event_id;
            }
        }

        //修改Cal
        public static string UpdateCal(string calID, DateTime begintime, DateTime endtime, string orgName, string attendList, string subject, string room)
        {
            string accessToken = DdParam.GetAppAccessToken();
            string url = @"https://oapi.dingtalk.com/topapi/calendar/v2/event/update?access_token=" + accessToken;
            if (string.IsNullOrEmpty(attendList))
            {
                return "";
            }
            string[] l = attendList.Replace(",", "|").Replace(";", "|").Replace("，", "|").Replace("；", "|").Split(new char[] { '|' });
            schedule2 sc = new schedule2();
            
            List<attendee> _ls = new List<attendee>();
            foreach (string s in l)
            {
                if (s != "")
                {
                    attendee a = new attendee();
                    a.userid = s;
                    _ls.Add(a);
                }
            }
            
            sc.attendees = _ls;

            attendee organizer = new attendee();
            organizer.userid = orgName;
            sc.organizer= organizer;

            
            _location location= new _location();
            location.place = room;
            sc.location = location;

            _timestamp _start = new _timestamp();
            _start.timestamp = Qywx.QywxCal.GetTimeStamp(begintime);
            sc.start = _start;

            _timestamp _end = new _timestamp();
            _end.timestamp = Qywx.QywxCal.GetTimeStamp(endtime);
            sc.end = _end;

            sc.summary = subject;

            
            sc.event_id = calID;

            System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
            {
                string req = js.Serialize(sc);
                req = "{\"event\":" + req + " } ";

                // The reply is not read; UpdateCal returns "" whatever the outcome.
                string ret = HttpUtility2.SendPostHttpRequest(url, req);

                return "";
            }
        }

        //刪除Cal
        public static void DeleteCal(string calID)
        {
            string accessToken = DdParam.GetAppAccessToken();
            string url = @"https://oapi.dingtalk.com/topapi/calendar/v2/event/cancel?access_token=" + accessToken;

            // The cancel body is built by string concatenation. Besides the event id, it names the
            // primary calendar and the configured agent id. The reply is not read.
            string req = "{ \"event_id\":\"" + calID +"\", \"calendar_id\":\"primary\",\"agentid\":\"" + DdParam.AgentId + "\"}";           
            string ret = HttpUtility2.SendPostHttpRequest(url, req);
        }

        /// <summary>
        /// Shifts dt by the "timezone" setting in hours, then counts seconds since 1970-01-01
        /// 00:00. With timezone -8, 2018-05-10 08:00 gives 1525910400. A missing or non-numeric
        /// setting makes double.Parse throw.
        /// </summary>
        public static long GetTimeStamp(DateTime dt)
        {
            double timezone = double.Parse(Helper.GetWebconfig("timezone"));
            DateTime bjt = dt.AddHours(timezone);
            TimeSpan ts = bjt - new DateTime(1970, 1, 1, 0, 0, 0, 0);
            return Convert.ToInt64(ts.TotalSeconds) ;
        }
    }

    /// <summary>
    /// errmsg defaults to "ok", and result stays null when the reply has no result member.
    /// </summary>
    public class result2
    {
        public int errcode;
        public _result result;
        public string errmsg = "ok";
    }
    public class _result
    {
        public string event_id;
    }
    public class attendee
    {
        public string userid;
    }
    public class _timestamp
    {
        public long timestamp;
    }
    /// <summary>
    /// calendar_id and agentid are filled at construction, so every serialized event names the
    /// primary calendar and the configured agent. Reading AgentId here goes through
    /// DdParam.GetDdKey and so needs a web session.
    /// </summary>
    public class schedule
    {
        public attendee organizer;
        public List<attendee> attendees;
        public string summary;
        public _location location;
        public _timestamp start;
        public _timestamp end;
        public string calendar_id = "primary";
        public string agentid = DdParam.AgentId;
    }
    public class _location
    {
        public string place;
        /// <summary>
        /// Latitude and longitude are always sent as empty strings.
        /// </summary>
        public string latitude  ="";
        public string longitude = "";
    }
    /// <summary>
    /// Adds the event id that the update endpoint uses to find the event.
    /// </summary>
    public class schedule2 : schedule
    {
        public string event_id;
    }
}
