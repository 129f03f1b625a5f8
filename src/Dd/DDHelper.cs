/*
 * Sends DingTalk work notices and reads the settings, access token and directory data that the
 * DingTalk calls need. DdHelper.SendNotice turns a recipient list and text into a markdown message
 * that links back into the DingTalk client, then posts it to the notice URL. DdParam reads each
 * setting from app_data/dd_config.xml through GetDdKey, which caches it in the web session. It
 * builds endpoint URLs by replacing placeholders such as {token}, {appkey} and {appsecret}. The
 * access token is held in static fields shared by all requests and refetched only when its
 * computed expiry has passed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.UI.HtmlControls;


namespace Dd
{

    /// <summary>
    /// 釘釘通知
    /// </summary>
    public class DdHelper
    {
        /// <summary>
        /// True only when the is_dd_notice setting is exactly "1"; any other value turns notices
        /// off.
        /// </summary>
        public static bool IsSendDdNotice
        {
            get
            {
                if (Helper.GetWebconfig("is_dd_notice") != "1")
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Same rule for the is_write_calendar setting: only "1" turns it on.
        /// </summary>
        public static bool IsWriteToCalendar
        {
            get
            {
                if (Helper.GetWebconfig("is_write_calendar") != "1")
                {
                    return false;
                }
                return true;
            }
        }

        public static string SendNotice(string toUser, string msgTitle, string msgContent,string linkTitle="From Helpdesk",string linkUrl= "#")
        {
            // An empty recipient string returns "" without any request.
            if (toUser == "")
            {
                return "";
            }
            // Recipients may be split by commas, semicolons or their full-width forms. Empty pieces are
            // dropped and the rest are joined with commas, so "u1;;u2," becomes "u1,u2".
            string[] l = toUser.Replace(",","|").Replace(";", "|").Replace("，", "|").Replace("；","|").Split(new char[] { '|' });
            string newUsers = "";
            foreach (string s in l)
            {
                if (s != "")
                {
                    newUsers = newUsers + s + "|";
                }
            }
            if(newUsers.EndsWith("|"))
            {
                newUsers = newUsers.Substring(0,newUsers.Length-1);
            }
            if (newUsers.StartsWith("|"))
            {
                newUsers = newUsers.Substring(1, newUsers.Length - 1);
            }
            // A list made only of separators ends up empty, and it too returns "" without sending.
            if (newUsers == "")
            {
                return "";
            }
            newUsers = newUsers.Replace("|", ",");

            linkUrl = System.Web.HttpContext.Current.Server.UrlEncode(linkUrl);
            linkUrl = $"dingtalk://dingtalkclient/page/link?url={linkUrl}&pc_slide=true";

            string m = $" [{linkTitle}]({linkUrl})";

            string url = DdParam.MsgURL;
            string agentId = DdParam.AgentId;
           
            
            {
                DdMarkdown c = new DdMarkdown();
                c.title = msgTitle;
                c.text = msgContent + m;

                DdMsg d = new DdMsg();
                d.markdown = c;

                DdNotice msg = new DdNotice();
                // AgentId must hold an integer, or int.Parse throws.
                msg.agent_id = int.Parse(agentId);
                msg.userid_list = newUsers;
                msg.msg = d;



                System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                string req = js.Serialize(msg);

                // The raw reply text is returned unparsed; the caller must inspect it for errors.
                string ret = HttpUtility2.SendPostHttpRequest(url,"application/json", req);
                return ret;
            }
        }


    }

    /// <summary>
    /// Serializes as
    /// {"userid_list":"u1,u2","agent_id":n,"msg":{"markdown":{"title":...,"text":...},"msgtype":"markdown"}}.
    /// </summary>
    public class DdNotice
    {
        public string userid_list;
        public int agent_id;
        public DdMsg msg;
    }

    public class DdMsg
    {
        public DdMarkdown markdown;
        public string msgtype = "markdown";
    }

    public class DdMarkdown
    {
        public string title;
        public string text;
    }



    public class DdParam
    {
        /// <summary>
        /// This field holds the token's expiry time, not the time it was fetched. Starting 7201
        /// seconds in the past makes the first GetAccessToken call fetch a token.
        /// </summary>
        static DateTime _lastGetTimeOfAccessToken = DateTime.Now.AddSeconds(-7201);

        public static void DeleteToken()
        {
            // Moves the expiry into the past, so the next GetAccessToken call fetches a new token.
            _lastGetTimeOfAccessToken = DateTime.Now.AddMinutes(-5);
        }



        /// <summary>
        /// Shared by every request in the application, together with the expiry field above.
        /// </summary>
        public static string  _AccessToken = "";

        public static string GetAppAccessToken()
        {
            return GetAccessToken();
        }


        public static string GetAccessToken()
        {


            // A new token is requested only once the stored expiry has passed; until then the
            // cached one is returned.
            if (_lastGetTimeOfAccessToken < DateTime.Now)
            {
                string _requestJson = DdHttpUtility.SendGetHttpRequest(Access_Token_URL, "application/x-www-form-urlencoded");
                System.Runtime.Serialization.Json.DataContractJsonSerializer json = 
                new System.Runtime.Serialization.Json.DataContractJsonSerializer(typeof(DdAccessToken));
                System.IO.MemoryStream stream = new System.IO.MemoryStream(System.Text.Encoding.Default.GetBytes(_requestJson));

                DdAccessToken a = (DdAccessToken)json.ReadObject(stream);

                // The expiry is set one second short of the reported lifetime: with expires_in
                // "7200", the token is reused for 7199 seconds.
                _lastGetTimeOfAccessToken = DateTime.Now.AddSeconds(int.Parse(a.expires_in) - 1);
                _AccessToken = a.access_token;
            }
            return _AccessToken;
        }
        public static DdDept[]  GetDdDept(int deptid)
        {
             string url = Dept_URL();
            {
                // The department id is sent as a JSON string, e.g. {"dept_id":"5"}.
                string _requestJson = "{\"dept_id\":\"" + deptid.ToString() +"\"}";
                string _responseString = DdHttpUtility.SendPostHttpRequest(url, _requestJson, "application/json");

                System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                // The length limit is raised so large replies deserialize.
                js.MaxJsonLength = 900000000;
                DdDeptResult result = new DdDeptResult();
                result = js.Deserialize(_responseString, typeof(DdDeptResult)) as DdDeptResult;
                // Returns the parsed result array as is, which stays null when the reply has none.
                return result.result;
                
            }
        }
        public static List<DdUserdetail> GetDdUser()
        {
             // Pages through each department id in the dd_dept table separately and collects every
             // page in one list. No duplicates are removed, so a user returned under two
             // departments appears twice.
             DataSet ds = DBHelper.Instance.ExeDataSet(" select deptid from dd_dept ");


            List<DdUserdetail> retList = new List<DdUserdetail> ();

            foreach (DataRow dr in ds.Tables[0].Rows)
                {
                int _size = 100;
                int offset = 0;
                // Paging starts at cursor 0 with 100 users per page, and each reply's next_cursor
                // is sent back until has_more is false.
                int cursor = 0;
                while (true)
                {
                    offset++;

                    {
                        string url = UserDetailList_URL();
                        string _requestJson = "{\"dept_id\":\"" + dr["deptid"].ToString() + "\", " +
                            "\"cursor\":\"" + cursor.ToString() + "\", " +
                            "\"size\":\"" + _size.ToString() + "\" }";


                        string _responseString = DdHttpUtility.SendPostHttpRequest(url, _requestJson, "application/json");
                        System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                        js.MaxJsonLength = 900000000;
                        DdUserdetailResult result = new DdUserdetailResult();
                        result = js.Deserialize(_responseString, typeof(DdUserdetailResult)) as DdUserdetailResult;

                        if (result.result.list.Length > 0)
                        {
                            retList.AddRange(result.result.list);
                        }
                        if (!result.result.has_more)break;
                        cursor =result.result.next_cursor;
                    }
                }
            }

            return retList;
        }

       

        /// <summary>
        /// The URL template is read once per session; the current access token is put into it at
        /// each call.
        /// </summary>
        public static string UserDetailList_URL()
        {
            string sesionKey="dd_UserDetailList_URL" ;
            if (System.Web.HttpContext.Current.Session[sesionKey] == null)
            {
                string u = GetDdKey("UserDetailList_URL");
                System.Web.HttpContext.Current.Session [sesionKey]= u;
            }
            // Unlike the other URL getters, this one replaces only {token}; "#" is left as it is.
            return System.Web.HttpContext.Current.Session[sesionKey].ToString().Replace("{token}", GetAccessToken());
        }


        public static string CorpID
        {   get
            {
                return GetDdKey("CorpID");
            }
        }

        public static string AppKey
        {
            get
            {
                return GetDdKey("AppKey");
            }
        }

        public static string AppSecret
        {
            get
            {
                return GetDdKey("AppSecret");
            }
        }

        public static string AgentId
        {
            get
            {
                return GetDdKey("AgentId");
            }
        }

        public static string MsgURL
        {
            get
            {
                // The stored value has "#" where the URL needs "&", so "#" is replaced before the
                // token is inserted.
                return GetDdKey("Msg_URL").Replace("#", "&").Replace("{token}", GetAccessToken());
            }
        }


   

        public static string Login_API
        {
            get
            {
                return GetDdKey("Login_API");
            }
        }


        public static string Auto_Login_URL
        {
            get
            {
                return GetDdKey("Auto_Login_URL");
            }
        }


        public static DdUserinfo Get_Userinfo_By_Name(string loginname)
        {
            
                // Fills {token} and {username} into the configured template. The parsed reply is
                // returned, errcode included, without being checked.
                string _responseString = HttpUtility2.SendGetHttpRequest(
                    GetDdKey("Get_Userinfo_By_Name").Replace("#", "&").Replace("{token}", GetAccessToken()).Replace("{username}",loginname));

                System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                js.MaxJsonLength = 900000000;
                DdUserinfo r = new DdUserinfo();
                r = js.Deserialize(_responseString, typeof(DdUserinfo)) as DdUserinfo;
                return r;
        }





        public static string Get_Username_By_UnionID(string unionid)
        {

            string _responseString = DdHttpUtility.SendGetHttpRequest(GetDdKey("Get_Username_By_UnionID").Replace("#", "&").Replace("{token}", GetAccessToken()).Replace("{unionid}",unionid), "application/x-www-form-urlencoded");

            System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
            js.MaxJsonLength = 900000000;
            DdConvertUnionToUsername r = new DdConvertUnionToUsername();
            r = js.Deserialize(_responseString, typeof(DdConvertUnionToUsername)) as DdConvertUnionToUsername;
            // Only the userid member of the reply is returned.
            return r.userid;
        }



        public static string Access_Token_URL

        {
            get
            {
                // Inserts the app key and secret, which are themselves read through GetDdKey.
                return GetDdKey("Access_Token_URL").Replace("#", "&").Replace("{appkey}", AppKey).Replace("{appsecret}", AppSecret);
            }
        }




        public static string Dept_URL()
        {

            return GetDdKey("Dept_URL").Replace("#", "&").Replace("{token}", GetAccessToken());

        }

        

        public static string GetDdKey(string key)
        {

            // Each key is cached under its own "ddl_" session entry, so the XML file is read once
            // per key per session, and later edits reach only new sessions. This method and every
            // getter built on it need an active HttpContext with session state.
            string sesionKey = "ddl_" + key;
            if (System.Web.HttpContext.Current.Session[sesionKey] == null)
            {
                string xmlpath = "~/app_data/dd_config.xml";
                DataTable dt = ReadConfigXml(xmlpath);
                System.Web.HttpContext.Current.Session[sesionKey] = ReadConfigValue(dt, key).ToString();
            }

            return System.Web.HttpContext.Current.Session[sesionKey].ToString();

        }

        #region XML
        public static DataTable ReadConfigXml(string xmlpath)
        {
            DataSet ds = new DataSet();
            // The file's first table is used, and its "name" column becomes the primary key so
            // ReadConfigValue can look rows up with Rows.Find.
            ds.ReadXml(System.Web.HttpContext.Current.Server.MapPath(xmlpath));
            if (ds != null)
            {
                DataTable dt = ds.Tables[0];
                dt.PrimaryKey = new DataColumn[] { dt.Columns["name"] };
                return dt;
            }
            else
                return null;
        }

        public static object ReadConfigValue(DataTable dt, string column)
        {
            // A name not in the file makes Find return null, and reading its value then throws.
            DataRow dr = dt.Rows.Find(column);
            return dr["value"];
        }

        #endregion

    }

    /// <summary>
    /// Reply of the user-by-name lookup; errcode is kept as text here.
    /// </summary>
    public class DdUserinfo
    {
        public string errcode;
        public string unionid;
        public string tel;
        public string mobile;
        public string email;
        public string name;
        public string userid;
        public string[] department;
    }

    public class DdConvertUnionToUsername
    {
        public string errmsg;
        public int errcode;
        public string userid;
    }

    public class DdLoginResult
    {
        public string errmsg;
        public int errcode;
        public DdShurtUserinfo user_info;
    }

    public class DdShurtUserinfo
    {
        public string unionid;
        public string dingId;
        public string openid;
    }

    public class DdDeptResult
    {
        public int errcode;
        public string errmsg;
        public DdDept[] result;
    }

    public class DdDept
    {
        public int dept_id;
        public string name;
        public int parent_id;
    }

    /// <summary>
    /// One page of the department user list; next_cursor and has_more drive the paging loop in
    /// GetDdUser.
    /// </summary>
    public class DdUserdetailResult
    {
        public int errcode;
        public string errmsg;
        public DdUserdetailTemp result;
    }

    public class DdUserdetailTemp
    {
        public bool has_more;
        public int next_cursor;
        public DdUserdetail[] list;
    }

    public class DdUserdetail
    {
        public string userid;
        public string name;
        public string email;
        public string mobile;
        public string telephone;
        public string unionid;
        public string title;
        public string[] dept_id_list;
    }

    public class DdBasicInfo
    {
        public string errcode;
        public string errmsg;
        public string UserId;
        public string DeviceId;
        public string user_ticket;
        public string expires_in;
    }

}
