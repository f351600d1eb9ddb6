using System.Net;
using System.Threading;
using crashreporting.jetbrains.annotations;

namespace crashreporting.utils
{
  /// <summary>
  /// Utils to lookup hosts DNS asynchronously with timeout
  /// </summary>
  internal static class DNS
  {
    /// <summary>
    /// Default wait of 15 seconds.
    /// </summary>
    private const int DEFAULT_TIMEOUT = 15*1000;

    /// <summary>
    /// Do the DNS lookup on the thread pool with specified timeout
    /// </summary>
    /// <param name="host"></param>
    /// <param name="timeout">In milliseconds</param>
    /// <returns></returns>
    [PublicAPI]
    public static IPAddress Lookup(string host, int timeout = DEFAULT_TIMEOUT)
    {
      // A new request object per call, so concurrent lookups share no state.
      var request = new DnsRequest(host);
      return request.Lookup(timeout);
    }

    private class DnsRequest
    {
      private readonly string m_host;
      private IPAddress m_address;
      private readonly ManualResetEventSlim m_waitHandle = new ManualResetEventSlim();
      private System.Exception m_exception;

      public DnsRequest(string host)
      {
        m_host = host;
      }

      public IPAddress Lookup(int timeout)
      {
        ThreadPool.QueueUserWorkItem(LookupOnThread);
        // The wait result is ignored: on timeout the worker keeps running, and null is returned
        // unless an address was already stored.
        m_waitHandle.Wait(timeout);
        if (m_exception != null)
          throw new System.InvalidOperationException("Exception while executing DNS lookup", m_exception);
        return m_address;
      }

      private void LookupOnThread(object notUsed)
      {
        try
        {
          var hostEntry = Dns.GetHostEntry(m_host);
          var addresses = hostEntry.AddressList;
          // Only the first address is used; an empty list leaves the result null.
          if (addresses.Length > 0)
            m_address = addresses[0];
        }
        catch (System.Net.Sockets.SocketException)
        {
          // skip - not an exception: 'No such a host is known'
        }
        catch (System.Exception exception)
        {
          // Any other failure is handed to the waiting caller, which rethrows it wrapped.
          m_exception = exception;
        }
        // Reached after every handled outcome, so the caller is released as soon as the lookup
        // ends.
        m_waitHandle.Set();
      }
    }
  }
}
