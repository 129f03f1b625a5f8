/*
 * Serves a password change page reached with uid and code in the query string. Each submit is
 * counted per uid in the application Cache, then UsersHelper.GetPwd checks the code and sets the
 * new password. On success the stored code row is deleted and the user is sent to login.aspx.
 */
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
            string newPwd = pwd.Text;

            // The count is kept per user on the server for a day, the life of a code, so a new
            // session does not start it again.
            string triesKey = "c" + int.Parse(uid);
            // A missing or non-numeric uid makes int.Parse throw above. Each counted submit
            // re-inserts the entry with a fresh one-day expiry, so the window runs from the latest
            // counted attempt.
            if (Cache[triesKey] != null)
            {

                int tries = int.Parse(Cache[triesKey].ToString());
                
                // The first submit stores 0, and later ones add 1 before the code is checked. The
                // eighth submit reads 6 and is refused, so seven attempts get through, successful
                // ones included.
                if (tries > 5)
                {
                    Helper.Result(this,"你多次修改失败，系统暂停修改密码");
                    return;
                }
                tries++;
                Cache.Insert(triesKey, tries, null, DateTime.Now.AddDays(1), System.Web.Caching.Cache.NoSlidingExpiration);

            }
            else
            {
                Cache.Insert(triesKey, 0, null, DateTime.Now.AddDays(1), System.Web.Caching.Cache.NoSlidingExpiration);
            }
            
            
            

            if (UsersHelper.GetPwd(int.Parse(uid), code, newPwd))
            {
                // The code row is matched on its display column and on uid, both re-read from the
                // query string and parsed as ints.
                DBHelper.Instance.ExeNonquery("delete from users_getpwd where display=" + int.Parse(Request.QueryString["code"]).ToString()+" and uid="+int.Parse(Request.QueryString["uid"]).ToString());
                Helper.Result(this, "修改成功", "login.aspx");
                return;
            
            }


            Helper.Result(this, "修改失败，验证码已经过期");
        }
    }
}
