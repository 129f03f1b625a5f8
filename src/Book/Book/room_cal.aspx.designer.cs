namespace Book.Book
{
    public partial class room_cal
    {
        protected global::System.Web.UI.WebControls.Button btn_prev;

        protected global::System.Web.UI.WebControls.DropDownList ddl_room;

        protected global::System.Web.UI.WebControls.Button btn_next;
    }
}
