namespace Dotnet.Admin
{
    public partial class Upload
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
    }
}
