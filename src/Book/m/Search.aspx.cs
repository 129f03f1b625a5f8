/*
 * Mobile search over bookings whose process is 1, 3 or 5, newest first. Bind rebuilds the SQL on
 * each call from the contact name, a date choice and a keyword. It runs on first load, on the
 * search button and on each page change of DataPager1.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Security.Cryptography;

namespace Book.m
{
    public partial class Search : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {

                Bind();
            }
        }
        protected void Button3_Click(object sender, EventArgs e)
        {
            Bind();
        }
        protected void lv_lists_PagePropertiesChanging(object sender, PagePropertiesChangingEventArgs e)
        {
            //set current page startindex, max rows and rebind to false
            DataPager1.SetPageProperties(e.StartRowIndex, e.MaximumRows, false);
            // Rebinding is needed because SetPageProperties was told not to bind.
            Bind();
        }
        public void Bind()
        {

            string ss = @"   select id, 
        begintime, 
        endtime, 
       roomname , 
       numbers, 
      contactname,
       intro  from book_booklist   
            
            where    process in (1,3,5)  ";


            if (txt_contactname.Text != "")
            {
                // Input longer than 20 characters is cut to its first 19; for example, a
                // 25-character name becomes 19 characters, and the text box shows the cut value.
                if (txt_contactname.Text.Length > 20)
                {
                    txt_contactname.Text = txt_contactname.Text.Substring(0, 19);
                }

                // No wildcards are added here, so the name must match in full unless the user
                // types %.
                ss = ss + " and contactname like '" + txt_contactname.Text.Replace("'", "''") + "' ";
            }

            // "today" keeps begintimes from midnight today up to, but not including, midnight
            // tomorrow. "week" covers the seven days starting today. The dates are written with
            // the culture's default ToString format.
            if (rbl_date.SelectedItem.Value == "today")
            {
                ss = ss + " and  begintime>='" + DateTime.Today.ToString() + "'";
                ss = ss + " and  begintime< '" + DateTime.Today.AddDays(1).ToString() + "'";

            }
            if (rbl_date.SelectedItem.Value == "tomorrow")
            {
                ss = ss + " and  begintime>='" + DateTime.Today.AddDays(1).ToString() + "'";
                ss = ss + " and  begintime< '" + DateTime.Today.AddDays(2).ToString() + "'";

            }
            if (rbl_date.SelectedItem.Value == "week")
            {
                ss = ss + " and  begintime>='" + DateTime.Today.ToString() + "'";
                ss = ss + " and  begintime< '" + DateTime.Today.AddDays(7).ToString() + "'";

            }
            if (txt_key.Text != "")
            {
                if (txt_key.Text.Length > 20)
                {
                    txt_key.Text = txt_key.Text.Substring(0, 19);
                }
          
            // The keyword is searched in room name and intro joined together, so a match may span
            // the two.
            ss = ss + " and roomname+intro like '%" + txt_key.Text.Replace("'", "''") + "%' ";
            }



            ss = ss + "    order by id desc ";




            // The whole statement is lowercased and these four words are removed everywhere,
            // including from user text and the leading select. That is why "select " is put back
            // in front at 889.
            ss = ss.ToLower().Replace("update", "").Replace("insert", "").Replace("delete", "").Replace("select", "");

            lv_lists.DataSource = DBHelper.Instance.ExeDataSet("select " + ss);
            lv_lists.DataBind();
        }
        
    }
}
