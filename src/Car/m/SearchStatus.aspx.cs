/*
 * Exposes two public strings with a default time range: the current hour and three hours later,
 * both cut to the whole hour.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using Book.BLL;

namespace Car.m
{
    public partial class SearchStatus : System.Web.UI.Page
    {
        public string initdt1 = "";
        public string initdt2 = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            // At 14:37, initdt1 ends in "14:00" and initdt2 in "17:00"; after 21:00 the second
            // value rolls over to the next date.
            initdt1 = System.DateTime.Now.ToString("yyyy-MM-dd HH:00");

            initdt2 = System.DateTime.Now.AddHours(3).ToString("yyyy-MM-dd HH:00");

        }
    }
}
