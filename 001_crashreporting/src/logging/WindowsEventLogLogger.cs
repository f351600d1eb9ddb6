using System;
using System.Diagnostics;
using System.Security;
using crashreporting.jetbrains.annotations;

namespace crashreporting.logging
{
	/// <summary>
	/// Writes log entries to the Windows event log. Use of this class requires
	/// elevated privileges.
	/// </summary>
	public class WindowsEventLogLogger : ILogger
	{
		private readonly EventLog m_eventLog;
		private readonly bool m_logDebug;

		[PublicAPI]
		public static bool IsSupported
		{
			get
			{
				try
				{
					// The name is only a probe and the result is ignored. SourceExists searches
					// every log, and it throws SecurityException when the caller lacks the rights
					// to read some of them.
					EventLog.SourceExists("some_non_existing_name");
					return true;
				}
				catch(SecurityException)
				{
					return false;
				}
			}
		}

		public WindowsEventLogLogger(string appName, string log = "Application", bool logDebug = true)
		{
			// Null, empty and whitespace-only names are rejected before the event log is touched.
			if(String.IsNullOrWhiteSpace(appName)) throw new ArgumentException("No app name specified.", "appName");
			try
			{
				// Registering a source needs administrator rights. Without them, the
				// SecurityException is turned into NotSupportedException.
				if(!EventLog.SourceExists(appName))
				{
					EventLog.CreateEventSource(appName, log);
				}
			}
			catch(SecurityException)
			{
				throw new NotSupportedException("This program is not running under administrator rights. The Windows event log is not available.");
			}

			m_eventLog = new EventLog(log);
			m_eventLog.Source = appName;
			m_logDebug = logDebug;
		}

		/// <summary>
		/// Writes an error message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		public void Error(string message)
		{
			// Each message goes to the console before the event log.
			Console.WriteLine(message);
			m_eventLog.WriteEntry(message, EventLogEntryType.Error);
		}

		/// <summary>
		/// Writes a debug message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		public void Debug(string message)
		{
			// The event log has no debug level, so debug entries are written as Information. When
			// logDebug is false they are dropped, and nothing goes to the console either.
			if(m_logDebug)
			{
				Console.WriteLine(message);
				m_eventLog.WriteEntry(message, EventLogEntryType.Information);
			}
		}

		/// <summary>
		/// Writes an informational message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		public void Info(string message)
		{
			Console.WriteLine(message);
			m_eventLog.WriteEntry(message, EventLogEntryType.Information);
		}

		/// <summary>
		/// Writes a warning message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		public void Warn(string message)
		{
			Console.WriteLine(message);
			m_eventLog.WriteEntry(message, EventLogEntryType.Warning);
		}
	}
}
