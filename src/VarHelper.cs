/*
 * Holds the app-relative paths of the XML settings files under ~/app_data, as static fields any
 * code may reassign.
 */
using System.Web;

public class VarHelper
{
    public VarHelper()
    {
    }
    public static string Other1Xmlpath = "~/app_data/other1.xml";
    public static string Other2Xmlpath = "~/app_data/other2.xml";
    public static string Adpath = "~/app_data/ad.xml";
    public static string Emailpath = "~/app_data/email.xml";
}
