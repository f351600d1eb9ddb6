/*
 * Keeps a handler delegate whose changes happen under a lock. RaiseEvent copies the delegate under
 * the lock but invokes it outside, so a handler can subscribe or unsubscribe while the event is
 * being raised without deadlocking. Such changes affect only the next raise.
 */
using System;
using crashreporting.jetbrains.annotations;

namespace crashreporting.utils
{
  /// <summary>
  /// Single-cast event which allows clients to safely subscribe and unsubscribe during raising
  /// </summary>
  /// <typeparam name="T"></typeparam>
  internal class ThreadSafeEvent<T> where T: EventArgs
  {
    private readonly object m_lock = new object();
    private EventHandler<T> m_theEvent;

    [PublicAPI]
    public void AddHandler(EventHandler<T> handler)
    {
      lock (m_lock)
        m_theEvent += handler;
    }

    [PublicAPI]
    public void RemoveHandler(EventHandler<T> handler)
    {
      lock (m_lock)
        m_theEvent -= handler;
    }

    [PublicAPI]
    public void RaiseEvent(object sender, T eventArgs)
    {
      EventHandler<T> theEvent;
      lock (m_lock)
      {
        if (m_theEvent == null)
          return;
        theEvent = m_theEvent;
      }
      // Delegates are immutable, so the snapshot stays the same even if handlers change
      // concurrently.
      theEvent(sender, eventArgs);
    }
  }
}
