/*
 * User control that lists bookings through Booklisthelper.GetBooklistByUid, highest id first, for
 * the user in uid or for everyone when uid is 0. On first load the autohide query value sets the
 * checkbox. The list is rebound in PreRender so it reflects any postback, and each row's status
 * label and two placeholders are set as it binds. Changing the checkbox reloads the page with the
 * new query value.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

namespace Book.UserControls
{
    public partial class BookList : System.Web.UI.UserControl
    {
        public int uid = 0;
        /// <summary>
        /// Captured once when the control is created, so every row in one request is compared
        /// against the same instant.
        /// </summary>
        public DateTime now = DateTime.Now;
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                string ah = Request.QueryString["autohide"];
                if (ah == "1")
                {
                    cb_autohide.Checked = true;
                }
                else
                {
                    cb_autohide.Checked = false;
                }
            }
        }
        /// <summary>
        /// Binding here, after postback events have run, means the checkbox state that Bind reads
        /// is final for the request.
        /// </summary>
        protected void Page_PreRender(object sender, EventArgs e)
        {
            Bind();
        }
        public void Bind()
        {
            lv_lists.DataSource = BLL.Booklisthelper.GetBooklistByUid(uid, "id", cb_autohide.Checked);
            lv_lists.DataBind();
        }

        protected void lv_lists_ItemDataBound(object sender, ListViewItemEventArgs e)
        {
            if (e.Item.ItemType == ListViewItemType.DataItem)
            {
                DataRowView drv = (DataRowView)((ListViewDataItem)e.Item).DataItem;

                Label lbl_process = e.Item.FindControl("lbl_process") as Label;
                string process = drv.Row["process"].ToString();
                lbl_process.Text = StatusHelper.GetStatus(process);

                string begintime = drv["begintime"].ToString();
                string endtime = drv["endtime"].ToString();

                PlaceHolder ph = e.Item.FindControl("ph_yanchang") as PlaceHolder;
                PlaceHolder ph_end = e.Item.FindControl("ph_end") as PlaceHolder;
                ph.Visible = ShowYanChang(endtime);
                ph_end.Visible = ShowEnd(endtime);


            }
        }

        /// <summary>
        /// 判断当前时间是否在结束时间前后20分钟之内
        /// </summary>
        public bool ShowYanChang(object _endtime)
        {
            DateTime endtime = DateTime.Parse(_endtime.ToString());
            DateTime before = endtime.AddMinutes(-20);
            DateTime endata = endtime.AddMinutes(20);

            // Both bounds are strict: for an end of 15:00 the result is true from just after 14:40
            // until just before 15:20, and false at exactly 14:40.
            if (before < now && now < endata)
            {
                return true;
            }
            return false;
        }
        public bool ShowEnd(object _endtime)
        {
            DateTime endtime = DateTime.Parse(_endtime.ToString());

            // True while the booking has not yet ended; at exactly endtime it is false.
            if (now < endtime)
            {
                return true;
            }
            return false;
        }
        protected void cb_autohide_CheckedChanged(object sender, EventArgs e)
        {
            if (cb_autohide.Checked)
            {
                // The new URL keeps only the autohide value and drops any other query string.
                // Redirect ends the response, so the PreRender binding does not run.
                Response.Redirect(Request.FilePath + "?autohide=1");
            }
            else
            {
                Response.Redirect(Request.FilePath + "?autohide=0");
            }
        }
    }
}
