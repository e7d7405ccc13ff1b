/*
 * Holds per-request HTTP options: a proxy and the flag for whether to use it, headers matched
 * without regard to case, a timeout in milliseconds and a label.
 */
using System.Collections.Specialized;
using System.Net;

internal sealed class EmptyMarker
{
    public EmptyMarker() { }
}

internal sealed class HttpRequestSettings
{
    public bool UseProxy;

    public IWebProxy Proxy;

    public NameValueCollection Headers;

    public int TimeoutMs;

    public string Label;

    public HttpRequestSettings()
    {
        Headers = new NameValueCollection(new System.Collections.CaseInsensitiveHashCodeProvider(), new System.Collections.CaseInsensitiveComparer());
        // The default timeout is 120000 ms, two minutes, until a caller overwrites it.
        TimeoutMs = 120000;
    }
}
