/*
 * Room display page that works like Room1 but looks for its image under template2. It also exposes
 * companyname from appSettings. It parses roomid, shows the room's catname from book_categories,
 * and sets picid to the room id when template2/{roomid}.png exists, or to 0 when it does not.
 */
using System;
using System.Configuration;

using System.Web.UI;
using System.Web.UI.WebControls;
using System.IO;

namespace Display
{ 
    public partial class Room2 : System.Web.UI.Page
    {
        public string companyname="";
        public int roomid;
        public int picid;
        protected void Page_Load(object sender, EventArgs e)
        {
            // The companyname appSetting must exist. It is read before roomid is checked, so it is
            // set even when the load returns early.
            companyname = ConfigurationManager.AppSettings["companyname"].ToString();



            try
            {
                roomid = int.Parse(Request["roomid"]);

            }
            catch
            {
                // A bad or missing roomid leaves roomid and picid at 0 and the label unset.
                return;
            }
            string sql = "select catname from book_categories where id=" + roomid.ToString();
            lbl_roomname.Text = DBHelper.Instance.ExeScalar(sql)?.ToString() ?? "";

            if (!File.Exists(Server.MapPath("template2/" + roomid.ToString() + ".png")))
            {
                picid = 0;
            }
            else
            {
                picid = roomid;
            }



        }
    }
}
