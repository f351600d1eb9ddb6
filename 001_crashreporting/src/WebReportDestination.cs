/*
 * Sends an error report's full text, together with an auth token, to a fixed URL as a multipart
 * POST. It succeeds only when the server answers with status 200 and a body that trims to "OK".
 * Any other outcome throws. The destination asks for a later retry after such errors.
 */
using System;
using System.Net;
using crashreporting.jetbrains.annotations;
using crashreporting.utils;

namespace crashreporting
{
  [PublicAPI]
  public class WebReportDestination : AbstractErrorReportDestination
  {
    /// <summary>
    /// One 10-second budget, in milliseconds, shared by the DNS lookup and the HTTP exchange.
    /// </summary>
    private const int TIMEOUT = 10*1000;
    private readonly string m_url;
    private readonly string m_authToken;

    public override bool RetryLaterInCaseOfError
    {
      get { return true; }
    }

    public WebReportDestination(string url, string authToken)
    {
      m_url = url;
      m_authToken = authToken;
    }

    public override void CheckPermissions()
    {
      // nothing to do
    }

    public override void SendReport(ErrorReport report)
    {
      HttpStatusCode? statusCode;
      var response = SimpleHttpRequest.RequestStringResponse(m_url, TIMEOUT, out statusCode, request =>
      {
        // fill POST request
        var postParams = new HttpPostRequestParams();
        postParams.AddString("token", m_authToken);
        postParams.AddString("message", report.GetFullReportText());
        request.SetupPostRequest(postParams);
      });
      // Null means the host did not resolve, the time budget ran out, or the request failed with
      // no HTTP response.
      if (response == null)
        throw new Exception("No response from crash report server. No internet connection?");
      if (statusCode != HttpStatusCode.OK)
        throw new Exception("Crash report server replied: " + response + " (" + statusCode + ")");

      response = response.Trim();
      if (response != "OK")
        throw new Exception("Crash report server return an error: " + response);
    }
  }
}
