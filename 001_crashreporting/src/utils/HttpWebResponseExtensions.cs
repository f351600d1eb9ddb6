/*
 * Reads a whole response body into a string. The text is decoded with the Encoding that matches
 * the character set the response itself reports.
 */
using System.IO;
using System.Net;
using System.Text;
using crashreporting.jetbrains.annotations;

namespace crashreporting.utils
{
  internal static class HttpWebResponseExtensions
  {
    [PublicAPI]
    public static string GetResponseContents(this HttpWebResponse response)
    {
      var responseEncoding = Encoding.GetEncoding(response.CharacterSet);
      using (var responseReader = new StreamReader(response.GetResponseStream(), responseEncoding))
        return responseReader.ReadToEnd();
    }
  }
}
