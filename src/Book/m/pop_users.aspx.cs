/*
 * On first load, fills the department dropdown with department names ordered by id and then calls
 * BindUsers; changing the department calls BindUsers again.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;

namespace Book.m
{
    public partial class pop_users : System.Web.UI.Page
    {
        private string sql = "";
        protected void Page_Load(object sender, EventArgs e)
        {
            // Postbacks skip the rebinding, so the chosen department survives.
            if (!Page.IsPostBack)
            {
                DataSet ds = DBHelper.Instance.ExeDataSet(" select catname from users_dept order by id asc  ");

                ddl_dept.DataSource = ds;
                ddl_dept.DataTextField = "catname";
                // The name serves as both text and value, so the selected value is a department
                // name, not an id.
                ddl_dept.DataValueField = "catname";
                ddl_dept.DataBind();

                BindUsers();
            }
        }
        public void BindUsers()
        {

        }
        protected void ddl_dept_SelectedIndexChanged(object sender, EventArgs e)
        {
            BindUsers();
        }
    }
}
