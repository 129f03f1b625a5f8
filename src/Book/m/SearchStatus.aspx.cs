/*
 * Sets two start strings for the page: the current hour and three hours later, so 14:37 gives
 * "…14:00" and "…17:00".
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Security.Cryptography;
namespace Book.m
{
    public partial class SearchStatus : System.Web.UI.Page
    {
        public string initdt1 = "";
        public string initdt2 = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            initdt1 = DateTime.Now.ToString("yyyy-MM-dd HH:00");
            initdt2 = DateTime.Now.AddHours(3).ToString("yyyy-MM-dd HH:00");
        }
    }
}
