/*
 * Each call makes a new WebClient, sets the Content-Type header and returns the reply body as
 * UTF-8 text. A reply with an error status throws a WebException.
 */
using System;
using System.Net;
using System.Text;

/// <summary>
/// Text requests to web APIs; the reply body is returned as UTF-8 text.
/// </summary>
public class HttpUtility2
{
    public static string SendGetHttpRequest(string url)
    {
        // The one-argument GET sends the form content type, though a GET carries no body.
        return SendGetHttpRequest(url, "application/x-www-form-urlencoded");
    }

    public static string SendGetHttpRequest(string url, string contentType)
    {
        WebClient client = new WebClient();
        client.Encoding = Encoding.UTF8;
        client.Headers[HttpRequestHeader.ContentType] = contentType;
        return client.DownloadString(url);
    }

    public static string SendPostHttpRequest(string url, string body)
    {
        // The two-argument POST sends its body as JSON.
        return SendPostHttpRequest(url, "application/json", body);
    }

    public static string SendPostHttpRequest(string url, string contentType, string body)
    {
        WebClient client = new WebClient();
        client.Encoding = Encoding.UTF8;
        client.Headers[HttpRequestHeader.ContentType] = contentType;
        return client.UploadString(url, body);
    }
}
