/*
 * Sets the default report range, from 180 days ago through today, as yyyy-MM-dd strings in public
 * fields.
 */
using System;
using System.Web;
using System.Web.UI;

namespace Book.Report
{
    public class _default1 : System.Web.UI.Page
    {
        public string dt1 = "";
        public string dt2 = "";

        protected void Page_Load(object sender, EventArgs e)
        {
            //默认显示过去半年
            dt1 = DateTime.Today.AddDays(-180).ToString("yyyy-MM-dd");
            dt2 = DateTime.Today.ToString("yyyy-MM-dd");
        }
    }
}
