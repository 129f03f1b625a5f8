using System;

/// <summary>
/// HttpUtility2 with the body before the content type.
/// </summary>
public class DdHttpUtility
{
    public static string SendGetHttpRequest(string url, string contentType)
    {
        return HttpUtility2.SendGetHttpRequest(url, contentType);
    }

    public static string SendPostHttpRequest(string url, string body, string contentType)
    {
        return HttpUtility2.SendPostHttpRequest(url, contentType, body);
    }
}
