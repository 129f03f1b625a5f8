/*
 * Admin page with a GridView and a SqlDataSource; its Page_Load is empty, so the code-behind does
 * no work.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using Book;

namespace Book.Admin
{
    public class Book_Client_Caller : AdmBase
    {
        protected GridView GridView1;
        protected SqlDataSource SqlDataSource1;
 
        protected void Page_Load(object sender, EventArgs e)
        {
          
        }


    }


}
