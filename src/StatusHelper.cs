/// <summary>
/// Turns a booking process code into an HTML status icon: 1 is green (normal), 2 or 4 red
/// (cancelled), 3 or 5 yellow (updated). Any other code, including null, gives an empty string.
/// </summary>
public class StatusHelper
{

    public static string GetStatus(string status)
    {
        string r = "";
        if (status == "1")
        {
            r = "<img src='../images/green.jpg' title='正常' border=0px>";

        }
        if ((status == "2")||(status=="4"))
        {
            r = "<img src='../images/red.jpg' title='已经取消' border=0px>";
        }

        if ((status == "3")||(status=="5"))
        {
            r = "<img src='../images/yellow.jpg' title='已经更新' border=0px>";

        }

        return r;
    }



}
