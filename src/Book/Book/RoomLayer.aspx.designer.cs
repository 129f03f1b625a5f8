namespace Book.Book
{
    public partial class RoomLayer
    {
        protected global::System.Web.UI.WebControls.Repeater roomlist;
        protected global::Book.UserControls.area area1;
        protected global::System.Web.UI.WebControls.PlaceHolder pnl_hd;
    }
}
