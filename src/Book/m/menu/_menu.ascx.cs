/*
 * Menu control whose IsHover returns the active-button class for the item whose index equals
 * CurrentIndex, and an empty string for every other item.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.m.menu
{
    public class _menuascx : System.Web.UI.UserControl
    {
        public int CurrentIndex;
        protected void Page_Load(object sender, EventArgs e)
        {
        }
        public string IsHover(int i)
        {
            if (i == CurrentIndex) return "ui-btn-active";
            return "";
        }
    }
}
