/*
 * Gives the user name typed in TextBox1 the administrators role with one parameterized batch. The
 * batch adds a users_users row only if the name is new, reads that row's uid, and adds the role
 * row only if it is missing, so repeated clicks add no duplicates.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace Book.Book
{
    public partial class InitAdminRole : System.Web.UI.Page
    {
        
        protected void Page_Load(object sender, EventArgs e)
        {

        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            var paras = new System.Data.SqlClient.SqlParameter[]{
                new System.Data.SqlClient.SqlParameter("@username",this.TextBox1.Text)};
            
            DBHelper.Instance.ExeNonquery(@"
if(not exists(select * from users_users where username=@username))
begin
 insert into users_users(username)values(@username)
end

declare @uid int 
select @uid=uid from users_users where username=@username

if(not exists(select * from users_usersinroles where  uid=@uid and rolename='administrators'))
begin
insert into users_usersinroles(uid,rolename)values(@uid,'administrators')
end
", paras);
            // The message shows whether or not any rows were added.
            Helper.Result(this, "设置成功");
        }
    }
}
