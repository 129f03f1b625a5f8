/*
 * Lets a user pick people into a two-list mover control and hands the picks back to the page that
 * opened it. The first load lists users for an empty search. Each search clears and refills the
 * left list, from ADHelper when Helper.IsUseAd is set or from the users_users table otherwise.
 * Each item's value packs Uid$Username$DisplayName$Department$Tel$Email$Staffcode. The return
 * button joins the right-hand values into one semicolon-ended string for the caller's SetOpValue
 * script.
 */
using MoverControl;
using System;
using System.Collections.Generic;
using System.Data;
using System.DirectoryServices;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Book.Book
{
    public class Popup2 : System.Web.UI.Page
    {
        protected HtmlHead Head1;

        protected HtmlForm form1;

        protected TextBox txtAD;

        protected Button Search;

        protected bhMover BhMover1;

        protected Button Close;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Filling only on the first request leaves the lists as they stand on later postbacks,
            // such as searches and the return click.
            if (!Page.IsPostBack)
            {
                BhMover1.LeftItems.Clear();
                SearchAD(string.Empty);
            }
        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            BhMover1.LeftItems.Clear();
            string values = "";
            foreach (ListItem item in BhMover1.RightItems)
            {
                // Each value gets a trailing semicolon, so picks A and B give A;B; and no picks
                // give an empty string.
                values += item.Value + ";";
            }

            string returnvalue = "";
            // With t=open the page is its own window and calls its opener; otherwise it sits in a
            // frame and asks the parent to close its layer by this window's frame index.
            if (Request.QueryString["t"] == "open")
            {
                // JavaScriptStringEncode keeps quotes in the values from ending the single-quoted
                // literal.
                returnvalue = "<script language=javascript>window.opener.SetOpValue('" + HttpUtility.JavaScriptStringEncode(values) + "'); window.close();</script>";
            }
            else
            {
                returnvalue = "<script language=javascript>parent.SetOpValue('" + HttpUtility.JavaScriptStringEncode(values) + "');var index = parent.layer.getFrameIndex(window.name);parent.layer.close(index);</script>";
            }
            Page.RegisterStartupScript("returnvalue", returnvalue);
        }

        /// <summary>
        /// 搜索
        /// </summary>
        protected void Search_Click(object sender, EventArgs e)
        {
            string tt = txtAD.Text;
            if (tt.Length > 20) tt = tt.Substring(0, tt.Length - 1);

            // SearchAD only appends, so old results are cleared first.
            BhMover1.LeftItems.Clear();
            SearchAD(txtAD.Text);
        }

        private void SearchAD(string search)
        {
            // The key depends on the search text, so the directory branch reuses stored results
            // when the same search repeats in a session.
            string skey = "searc_" + search;
            string txt = "";
            string values = "";


            if (Helper.IsUseAd)
            {
                List<ADUserInfo> adUsers = Session[skey] as List<ADUserInfo>;
                if (adUsers == null)
                {
                    adUsers = ADHelper.SearchAdUsers(search); 
                    Session[skey] = adUsers;
                }
                foreach (ADUserInfo info in adUsers)
                {
                    txt = info.DisplayName + " " + info.Username + "（" + info.Department + "）";
                    values = info.Uid + "$" + info.Username + "$" + info.DisplayName + "$" + info.Department + "$" + info.Tel + "$" + info.Email+"$"+info.Staffcode;

                    BhMover1.LeftItems.Add(new ListItem(txt, values));
                }

            }
            else
            {

                DataSet adUsers = Session[skey] as System.Data.DataSet;

                if (search == "")
                {
                    adUsers = DBHelper.Instance.ExeDataSet(" select username,displayname,Department,tel,email,staffcode,uid" +
                      " from users_users order by displayname asc ");
                }
                else
                {
                    // Matching runs on username and display name joined, and single quotes are
                    // doubled to stay inside the literal.
                    adUsers = DBHelper.Instance.ExeDataSet(" select username,displayname,Department,tel,email,staffcode,uid " +
                      " from users_users where username+displayname like '%" + search.Replace("'", "''") + "%' order by displayname asc  ");
                }
                
           
                foreach (DataRow info in adUsers.Tables[0].Rows)
                {
                    txt = info["DisplayName"].ToString() + info["UserName"] + "（" + info["Department"] + "）";
                    values = info["Uid"] + "$" + info["UserName"] + "$" + info["DisplayName"] + "$" + info["Department"] + "$" + info["Tel"] + "$" + info["Email"] + "$" + info["StaffCode"];

                    BhMover1.LeftItems.Add(new ListItem(txt, values));
                }
            }
        }


    }
}
