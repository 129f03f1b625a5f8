/*
 * Answers whether a resource is free for an edited booking by writing "1" or "0". A catid of "0"
 * returns "1" before any dates are parsed.
 */
using System;
using System.Web;

namespace Book.m
{
    public partial class ajax_get_available_room_edit : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

            string start = Request["start"];
            string end = Request["end"];

            string categorytype = Request["t"];
            string catid = Request["catid"];
            string bkid = Request["bookid"];

            //未选择资源（catid为0）时视为可用

            if (catid == "0")
            {
                Response.Write("1");
                return;
            }

            // DateTime.Parse throws on a missing or malformed start or end. The booking id is
            // passed to MOService.isFreeEdit along with the type and catid.
            if (MOService.isFreeEdit(DateTime.Parse(start), DateTime.Parse(end), categorytype, catid, bkid))
            {
                Response.Write("1");
            }
        

            else
            {
                Response.Write("0");
            }

           

            

        }
    }
}
