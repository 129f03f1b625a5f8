using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

public class WapBase : System.Web.UI.Page
{
    public void Page_Init()
    {
        CopyRight.Check(this.Page);
    }
}
