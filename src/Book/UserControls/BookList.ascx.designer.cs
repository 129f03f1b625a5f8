namespace Book.UserControls
{
    public partial class BookList
    {
        protected global::System.Web.UI.WebControls.CheckBox cb_autohide;
        protected global::System.Web.UI.WebControls.ListView lv_lists;
        protected global::System.Web.UI.WebControls.DataPager DataPager1;
    }
}
