/*
 * Export page that picks a title and a fixed query from the types query-string value. On button
 * click it writes that query's first table to an .xlsx file under ../temp and redirects the
 * browser to the file.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.Report
{
    public partial class Export_Data : System.Web.UI.Page
    {
        private string sql = "";
        private string title = "";
        private string types = "";

        protected void Page_Load(object sender, EventArgs e)
        {
            types = Request.QueryString["types"];


            // A missing or unrecognised types value leaves title and sql empty. The booklist query
            // covers bookings that started in the last 180 days, excluding process 2 and 4.
            switch (types)
            {
                case "booklist":
                    title = "导出过去半年会议数据";

                    sql = @"  select ID,  CONVERT(varchar(100), begintime, 23) as 开始日期, CONVERT(varchar(100), endtime, 23) as 结束日期,       contactname 联系人,contactdept 联系部门, contacttel 联系电话, numbers 人数, intro 会议主题, roomname 会议室, others1 IT资源,others2 行政资源, pcname 笔记本, projectorname 投影仪  from book_booklist where process<>2 and process<>4  and  begintime>='"+System.DateTime.Now.AddDays(-180)+"'   ";
                    break;

                case "users":
                    title = "导出系统用户列表";


                    sql = @"
 
         select UID, UserName 登录名, displayName as 显示名, StaffCode as 员工号, Tel as 电话, fax 传真, email 邮件,Title as 职务, Department 部门, sex as 性别, Company as 公司组织 from  users_users  order by UserName asc 
";
                    break;


                case "dept":

                    title = "导出系统部门列表";


                    sql = @"
 
         select  id, catname as 部门名称 from users_dept 
";

                    break;
            }

            this.lbl_title.Text = title;
            hf_sql.Value = sql;
        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            // Page_Load runs before this handler on every postback, so sql has already been
            // rebuilt from types. The GUID file name keeps concurrent exports apart.
            string filename = Guid.NewGuid().ToString();


            //生成excel文件，保存在网站temp目录下，然后转到目标文件path1
            ExcelHelper.TableToExcel(DBHelper.Instance.ExeDataSet(sql).Tables[0], "../temp/" + filename + ".xlsx");


            Response.Redirect("../temp/" + filename + ".xlsx");
        }
    }
}
