namespace helpdesk.admin
{
    public partial class DingTalk_Dept
    {
        protected global::System.Web.UI.WebControls.TreeView tv1;
    }
}
