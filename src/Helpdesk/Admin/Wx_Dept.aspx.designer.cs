namespace helpdesk.admin
{
    public partial class Wx_Dept
    {
        protected global::System.Web.UI.WebControls.TreeView tv1;
    }
}
