using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Worklog {
    public class chagepwd : System.Web.UI.Page {
        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected TextBox pwd;
        protected Button btn_submit;
        protected RequiredFieldValidator RequiredFieldValidator3;

        protected void Page_Load(object sender, EventArgs e) {

       

        }
        protected void btn_submit_Click(object sender, EventArgs e) {

            string uid = Request.QueryString["uid"];
            string code = Request.QueryString["code"];
            string pwd2 = pwd.Text;

            if (Session["c"] != null)
            {

                int ccc = int.Parse(Session["c"].ToString());
                
                if (ccc > 5)
                {
                    Helper.Result(this,"你多次修改失败，系统暂停修改密码");
                    return;
                }
                ccc++;
                Session["c"] = ccc;

            }
            else
            {
                Session["c"]=0;
            }
            
            
            

            if (UsersHelper.GetPwd(int.Parse(uid), code, pwd2))
            {
                DBHelper.Instance.ExeNonquery("delete from users_getpwd where display=" + int.Parse(Request.QueryString["code"]).ToString()+" and uid="+int.Parse(Request.QueryString["uid"]).ToString());
                Helper.Result(this, "修改成功", "login.aspx");
                return;
            
            }


            Helper.Result(this, "修改失败，验证码已经过期");
        }
    }
}
