/*
 * Stores one position report. It reads lat, lng and an address from the request, takes the current
 * user's id and name from UserHelper, and inserts one row into locations stamped with the database
 * server's current time. Nothing is written back to the client.
 */
using System;
using System.Web;

using System.Web.Security;
using System.Web.SessionState;

namespace Car.m.ajax
{
    public partial class updatelocation : System.Web.UI.Page
    {
        

        protected void Page_Load(object sender, EventArgs e)
        {
            string lat = Request["lat"];
            string lng = Request["lng"];

            int userid = UserHelper.GetUserId;
            string username = UserHelper.GetUserName;

            // Request values are already URL-decoded by ASP.NET, so this decodes the address a
            // second time.
            string address = Server.UrlDecode( Request["address"]);



            // Missing fields are stored as empty strings rather than NULL, and adddate comes from
            // getdate() on the database server.
            DBHelper.Instance.ExeNonquery("insert into locations (lat,lng,uid,username,address,adddate) values (@lat,@lng,@uid,@username,@address,getdate());",
                new System.Data.SqlClient.SqlParameter[]
                {
                    new System.Data.SqlClient.SqlParameter("@lat", lat ?? ""),
                    new System.Data.SqlClient.SqlParameter("@lng", lng ?? ""),
                    new System.Data.SqlClient.SqlParameter("@uid", userid),
                    new System.Data.SqlClient.SqlParameter("@username", username ?? ""),
                    new System.Data.SqlClient.SqlParameter("@address", address ?? "")
                });
        }

    }
}
