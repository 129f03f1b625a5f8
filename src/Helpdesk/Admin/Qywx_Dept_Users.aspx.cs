/*
 * Shows rows from users_users in a paged ListView. The rows can be narrowed by a search key from
 * txt_key and by a department prefix from the "root" query string. The first GET binds once.
 * Search clicks and page changes rebind by rebuilding the query from the current inputs.
 */
using System;
using System.Linq;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using helpdesk;

namespace helpdesk.Admin
{
    public partial class Qywx_Dept_Users : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
               
                Bind();
            }          
        } 

        public void Bind() 
        {
            string strwhere = "select uid, username, displayname, email,tel, office, oudept from users_users where 1=1 ";
            if (txt_key.Text != "") {
                // The key is searched anywhere within the joined columns, and single quotes are
                // doubled for the SQL literal. A null oudept is treated as empty so the other
                // columns still match.
                strwhere += @" and    (username+displayname+isnull(oudept,'')+email+tel like '%"+txt_key.Text.Replace("'", "''")+"%')   ";
            }
            if (!string.IsNullOrEmpty(Request.QueryString["root"]))
            {
                // Trailing % makes root a department prefix, so child departments are included.
                strwhere += " and oudept like '" + Request.QueryString["root"].Replace("'", "''") + "%'";
                DataSet dsdept = DBHelper.Instance.ExeDataSet(strwhere);
                ListView1.DataSource = dsdept;
                ListView1.DataBind();
            }
            else
            {
                DataSet dsall = DBHelper.Instance.ExeDataSet(strwhere);
                ListView1.DataSource = dsall;
                ListView1.DataBind();
            }
        }

        protected void btn_search_Click(object sender, EventArgs e)
        {
            Bind();
        }


        protected void ListView1_PagePropertiesChanging(object sender, PagePropertiesChangingEventArgs e)
        {
            // The new start row and page size must reach the pager before Bind, or the rebound
            // list stays on the old page.
            DataPager1.SetPageProperties(e.StartRowIndex, e.MaximumRows, false);
            Bind();
        } 
    }
}
