namespace Book.Wap
{
    public partial class newbook
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
