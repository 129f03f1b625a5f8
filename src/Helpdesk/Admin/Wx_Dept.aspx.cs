/*
 * Builds a department tree with user counts for the qywx_dept table. It does this the same way as
 * the DingTalk page, but the root id comes from the database. Page_Load looks up the department
 * whose parentid is 0 and uses its id as the root node's value. If that lookup fails, the root id
 * becomes "1". On first load it reads the department table from cache, or rebuilds it. Each
 * department name is suffixed with the summed count of users whose oudept starts with its
 * fullpath. AddNodes then hangs departments recursively under the root. The department table is
 * cached for ten minutes under its own key.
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
    public partial class Wx_Dept : System.Web.UI.Page
    {
        /// <summary>
        /// The root node is created in code rather than markup and added on the first request; on
        /// postback the TreeView restores it from view state.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            string rootid = "";
            try
            {
                // ToString on a missing result throws too, so an absent root row also reaches the
                // catch.
                rootid = DBHelper.Instance.ExeScalar("select deptid from qywx_dept where parentid=0").ToString();
            }
            catch
            {
                rootid = "1";
            }

            // Built on every request, though only the first request adds it to the tree.
            TreeNode root = new TreeNode();
            root.Text = "Root";
            root.Value = rootid;
            root.NavigateUrl = "Qywx_Dept_Users.aspx";
            root.Target = "_right";
            if (!Page.IsPostBack)
            {
                tv1.Nodes.Add(root);
            }



            if (!Page.IsPostBack)
            {
                DataTable dt = Cache["pc_tree_qywx"] as DataTable;
                if (dt == null)
                {
                    // select * still needs deptname, deptid, parentid and fullpath, which the
                    // later code reads by name.
                    DataSet ds = DBHelper.Instance.ExeDataSet(" select * from qywx_dept " + " select COUNT(*) count,oudept from users_users group by oudept    ");

                    DataView dv_user_counts = ds.Tables[1].DefaultView;
                    int count = 0;

                    foreach (DataRow row in ds.Tables[0].Rows)
                    {
                        count = 0;
                        // Prefix match, so a parent's count includes every group whose oudept
                        // begins with its fullpath.
                        dv_user_counts.RowFilter = "oudept like '" + row["fullpath"].ToString().Replace("'", "''") + "%'";
                        foreach (DataRowView rv in dv_user_counts)
                        {
                            count += int.Parse(rv["count"].ToString());
                        }

                        // The count is baked into the cached rows, so reuse from cache skips this
                        // loop entirely.
                        row["deptname"] = row["deptname"] + "(" + count.ToString() + ")";
                    }
                    dt = ds.Tables[0];
                    Cache.Insert("pc_tree_qywx", dt, null, DateTime.Now.AddMinutes(10), System.Web.Caching.Cache.NoSlidingExpiration);
                }

                
                // Only the root's children and their descendants become nodes; the root row itself
                // appears just as "Root", without a count.
                AddNodes(dt, tv1.Nodes[0], rootid);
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
                tn.NavigateUrl = "Qywx_Dept_Users.aspx?root=" + Server.UrlEncode(row["fullpath"].ToString());
                node.ChildNodes.Add(tn);

                // Depth-first recursion on deptid; parentid links must form a tree or this never
                // ends.
                AddNodes(dt, tn, tn.Value);
            }
        }
    }
}
