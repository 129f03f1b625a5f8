namespace Book.Wap
{
    public partial class Room
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.WebControls.Label lbl_roomname;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
