namespace Dotnet.Admin
{
    public partial class Upload2
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm cropForm;
    }
}
