/*
 * Builds a department tree with user counts on first load. Departments and per-oudept user counts
 * come back in one two-query batch. Each department's name gets the summed count of every user
 * group whose oudept starts with its fullpath. The table is cached for ten minutes, then AddNodes
 * recursively hangs rows under the tree's first node by parentid.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.Mail;

namespace helpdesk.admin
{
    public partial class DingTalk_Dept : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!Page.IsPostBack)
            {
                // The cached table already carries the counts in deptname, so counting runs only
                // when the cache is empty or has expired.
                DataTable dt = Cache["pc_tree_dd"] as DataTable;
                if (dt == null)
                {
                    DataSet ds = DBHelper.Instance.ExeDataSet(" select deptname,deptid,parentid ,fullpath  from dd_dept order by deptname asc "
                      + " select COUNT(*) count,oudept from users_users group by oudept    ");

                    DataView dv_user_counts = ds.Tables[1].DefaultView;
                    int count = 0;

                    foreach (DataRow row in ds.Tables[0].Rows)
                    {
                        count = 0;
                        // Prefix match: with fullpath "Sales", groups "Sales" with 3 users and
                        // "Sales East" with 2 users give 5.
                        dv_user_counts.RowFilter = "oudept like '" + row["fullpath"].ToString().Replace("'", "''") + "%'";
                        foreach (DataRowView rv in dv_user_counts)
                        {
                            count += int.Parse(rv["count"].ToString());
                        }

                        // The count is written into the row itself, so the cached table and the
                        // tree both show "Name(5)".
                        row["deptname"] = row["deptname"] + "(" + count.ToString() + ")";
                    }
                    dt = ds.Tables[0];
                    // Absolute ten-minute expiry, so counts can lag user changes by up to that
                    // long.
                    Cache.Insert("pc_tree_dd", dt, null, DateTime.Now.AddMinutes(10), System.Web.Caching.Cache.NoSlidingExpiration);
                }
                // Building starts at parent id "1", under whatever node the tree already holds at
                // index 0.
                AddNodes(dt, tv1.Nodes[0], "1");
            }
        }

        private void AddNodes(DataTable dt, TreeNode node, string pcatcode)
        {
            DataRow[] rows = dt.Select("parentid='" + pcatcode + "'");
            foreach (DataRow row in rows)
            {
                TreeNode tn = new TreeNode();
                tn.Text = row["deptname"].ToString();
                tn.Value = row["deptid"].ToString();
                tn.Target = "_right";
                tn.NavigateUrl = "Dingtalk_Dept_Users.aspx?root=" + Server.UrlEncode(row["fullpath"].ToString());
                node.ChildNodes.Add(tn);

                // Depth-first, with each child's deptid as the next parent id, so parentid links
                // must not loop back.
                AddNodes(dt, tn, tn.Value);
            }
        }
    }
}
