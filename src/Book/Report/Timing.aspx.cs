/*
 * Declares the shared Rpt report control as the page's only field.
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Book.Report
{
    public class Timing : System.Web.UI.Page
    {
        protected global::Book.UserControls.Rpt Rpt1;
    }
}
