/*
 * Creates, updates and deletes WeChat Work calendar schedules for bookings through the
 * qyapi.weixin.qq.com endpoints. Each call gets the access token from QywxParam and appends it to
 * the endpoint URL. CreateCal and UpdateCal split the attendee list into user ids and fill a
 * schedule with organizer, start and end seconds, summary and location. They wrap it under a
 * "schedule" key, post it and return the schedule_id of the reply. UpdateCal and DeleteCal take
 * that id as calID.
 */
using System;
using System.Collections.Generic;
using System.Web;

using System.Net.Configuration;
using System.Web.Configuration;
using System.Security.Cryptography;
using System.Web.Script.Serialization;

namespace Qywx
{
    public class QywxCal
    {
        //創建Cal
        public static string  CreateCal(DateTime begintime,DateTime endtime,string orgName,string attendList,string subject,string room)
        {
            // As in the DingTalk version, the token is fetched before the empty-attendee check.
            string accessToken = QywxParam.GetAppAccessToken();
            string url = "https://qyapi.weixin.qq.com/cgi-bin/oa/schedule/add?access_token=" + accessToken;
            if (string.IsNullOrEmpty(attendList))
            {
                return "";
            }
            // Commas, semicolons and their full-width forms all separate user ids, and empty pieces are
            // skipped, so "u1,u2;;u3" gives three attendees.
            string[] l = attendList.Replace(",", "|").Replace(";", "|").Replace("，", "|").Replace("；", "|").Split(new char[] { '|' });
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
            schedule sc = new schedule();
            sc.organizer = orgName;
            sc.start_time = GetTimeStamp(begintime);
            sc.end_time = GetTimeStamp(endtime);
            sc.attendees = _ls;
            sc.summary = subject;
            sc.location = room;
            JavaScriptSerializer js = new JavaScriptSerializer();
            {
                string req = js.Serialize(sc);
                    // For example {
                    // "schedule":{"organizer":"u0","start_time":...,"end_time":...,...} }.
                    req = "{ \"schedule\":" + req + " }   ";

                string ret = HttpUtility2.SendPostHttpRequest(url, req);

                JavaScriptSerializer js2 = new JavaScriptSerializer();
                result r = js2.Deserialize<result>(ret);
                // result defaults schedule_id to "", so a reply without one, such as an error
                // reply, gives "".
                return r.schedule_id;
            }
        }

        //修改Cal
        public static string UpdateCal(string calID,DateTime begintime, DateTime endtime, string orgName, string attendList, string subject,string room)
        {
            string accessToken = QywxParam.GetAppAccessToken();
            string url = "https://qyapi.weixin.qq.com/cgi-bin/oa/schedule/update?access_token=" + accessToken;
            if (string.IsNullOrEmpty(attendList))
            {
                return "";
            }
            string[] l = attendList.Replace(",", "|").Replace(";", "|").Replace("，", "|").Replace("；", "|").Split(new char[] { '|' });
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
            schedule2 sc = new schedule2();
            sc.organizer = orgName;
            sc.start_time = GetTimeStamp(begintime);
            sc.end_time = GetTimeStamp(endtime);
            sc.attendees = _ls;
            sc.summary = subject;
            sc.location = room;
            // Unlike create, the update body carries the schedule_id of the schedule to change.
            sc.schedule_id = calID;
            JavaScriptSerializer js = new JavaScriptSerializer();
            {
                string req = js.Serialize(sc);
                req = "{ \"schedule\":" + req + " }   ";

                string ret = HttpUtility2.SendPostHttpRequest(url, req);

                JavaScriptSerializer js2 = new JavaScriptSerializer();
                result r = js2.Deserialize<result>(ret);
                // Returns the schedule_id of the update reply, or "" when the reply has none.
                return r.schedule_id;
            }
        }

        //刪除Cal
        public static void  DeleteCal(string calID )
        {
            string accessToken = QywxParam.GetAppAccessToken();
            string url = "https://qyapi.weixin.qq.com/cgi-bin/oa/schedule/del?access_token=" + accessToken;
       
                string req = "{ \"schedule_id\":\"" + calID + "\"}";

                // The reply is not read, so the caller gets no sign of whether the delete
                // succeeded.
                string ret = HttpUtility2.SendPostHttpRequest(url, req);
        }

        /// <summary>
        /// Adds the "timezone" setting in hours to dt before counting seconds since 1970-01-01
        /// 00:00. With timezone -8, an 08:00 time counts as 00:00, so 2018-05-10 08:00 gives
        /// 1525910400.
        /// </summary>
        public static long GetTimeStamp(DateTime dt)
        {
            double timezone = double.Parse(Helper.GetWebconfig("timezone"));
            DateTime bjt = dt.AddHours(timezone);
            TimeSpan ts = bjt - new DateTime(1970, 1, 1, 0, 0, 0, 0);
            return Convert.ToInt64(ts.TotalSeconds);  
        }
    }
    

    
    public class result
    {
        public int errcode;
        public string errmsg="ok";
        public string schedule_id="";
    }

    public class attendee
    {
        public string userid;
    }

    /// <summary>
    /// Flat shape: organizer and location are plain strings here, unlike the nested objects the
    /// DingTalk schedule uses.
    /// </summary>
    public class schedule
    {
        public string organizer;
        public long start_time;
        public long end_time;
        public List<attendee> attendees;
        public string summary;
        public string location;
    }

    public class schedule2:schedule
    {
        public string schedule_id;
    }

   

    

}
