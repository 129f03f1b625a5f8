/*
 * Page with no code-behind logic; its markup declares a grid and a data source.
 */
using System;
using System.Web.UI;

namespace Book.Book
{
    public partial class Pad : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
