/*
 * Admin page whose button rebuilds the department list from user records. Page_Load does nothing,
 * so all the work happens in Button1_Click, which runs the rebuild and then clears two cache
 * entries.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml.Linq;
using Dotnet;

namespace Dotnet.Admin
{
    public partial class UserDeptReset : AdmBase
    {
        protected void Page_Load(object sender, EventArgs e)
        {



        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            // Empties users_dept, then refills it with one row for each distinct non-empty
            // Department value in users_users.
            DBHelper.Instance.ExeNonquery(@"
            truncate table users_dept
            insert into users_dept(catname)
            select distinct Department from users_users where  Department!='' 
            ");
            // Runs after the rebuild, so nothing cached under these keys outlives the new table
            // contents.
            Cache.Remove("deptstring");
            Cache.Remove("dept");
            Helper.Result(this, "操作成功");

        }
    }
}
