namespace Book.Book
{
    public partial class CurrentMeeting
    {
        protected global::Book.UserControls.area area1;

        protected global::System.Web.UI.WebControls.GridView gv_room;
    }
}
