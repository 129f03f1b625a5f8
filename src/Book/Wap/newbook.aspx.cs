/*
 * Page class for newbook, whose load handler does no work.
 */
using System;

using System.Web.UI;
using Book.BLL;
 
namespace Book.Wap
{
    public partial class newbook : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
