using System;
using Book.BLL;

public class DtHelper
{
    public static string Week(DateTime dt)
    {
        return BookHelper.Week(dt);
    }

    /// <summary>
    /// "yyyy-MM-dd HH:mm" of a date and time text, "" for none.
    /// </summary>
    public static string GetDayTime(string s)
    {
        return string.IsNullOrEmpty(s) ? "" : DateTime.Parse(s).ToString("yyyy-MM-dd HH:mm");
    }
}
