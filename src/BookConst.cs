using System;

/// <summary>
/// Role lists (';' separated).
/// </summary>
public class BookConst
{
    public static string Admin
    {
        get { return R.Administrators; }
    }

    public static string Audit
    {
        get { return R.Audit; }
    }
}
