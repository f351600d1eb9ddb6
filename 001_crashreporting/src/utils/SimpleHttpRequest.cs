/*
 * Performs an HTTP request under one timeout budget that covers both the DNS lookup and the
 * request itself. It returns null when the host does not resolve in time or too little time
 * remains. The string variants read the body and dispose of the response.
 */
using System;
using System.Net;
using crashreporting.jetbrains.annotations;

namespace crashreporting.utils
{
  /// <summary>
  /// Simple HTTP request implementation, which correctly process timeout before DNS lookup.
  /// </summary>
  public static class SimpleHttpRequest
  {
    [PublicAPI]
    public static HttpWebResponse RequestResponse(string url, int timeout, Action<HttpWebRequest> setupRequestFunc = null)
    {
      var request = (HttpWebRequest)WebRequest.Create(url);
      var startedAt = DateTime.UtcNow;
      if (DNS.Lookup(request.RequestUri.DnsSafeHost, timeout) == null)
        return null;
      // The lookup time is subtracted from the budget. For example, 10000 ms with a 1200 ms lookup
      // leaves 8800 ms for the request.
      timeout -= (int) (DateTime.UtcNow - startedAt).TotalMilliseconds;
      if (timeout < 5)
        return null;
      request.Timeout = timeout;

      if (setupRequestFunc != null)
        setupRequestFunc(request);

      try
      {
        return (HttpWebResponse) request.GetResponse();
      }
      catch (WebException ex)
      {
        // Error statuses such as 404 or 500 still return their response, so callers can read the
        // status and body. The result is null when no response arrived at all.
        return (HttpWebResponse) ex.Response;
      }
    }

    [PublicAPI]
    public static string RequestStringResponse(string url, int timeout, Action<HttpWebRequest> setupRequestFunc = null)
    {
      using (var response = RequestResponse(url, timeout, setupRequestFunc))
        return response == null ? null : response.GetResponseContents();
    }

    [PublicAPI]
    public static string RequestStringResponse(string url, int timeout, out HttpStatusCode? statusCode, Action<HttpWebRequest> setupRequestFunc = null)
    {
      using (var response = RequestResponse(url, timeout, setupRequestFunc))
      {
        if (response == null)
        {
          // Null status tells the caller that no HTTP response was received.
          statusCode = null;
          return null;
        }
        statusCode = response.StatusCode;
        return response.GetResponseContents();
      }
    }
  }
}
