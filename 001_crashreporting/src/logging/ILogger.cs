using System.Diagnostics;

namespace crashreporting.logging
{
	/// <summary>
	/// This interface is what the code here uses to write log entries. To use
	/// your own logging system, write a class that implements this interface.
	/// </summary>
	public interface ILogger
	{
		/// <summary>
		/// Writes an informational message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		void Info(string message);

		/// <summary>
		/// Writes a debug message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		void Debug(string message);

		/// <summary>
		/// Writes a warning message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		void Warn(string message);

		/// <summary>
		/// Writes an error message to the log.
		/// </summary>
		/// <param name="message">The message to write.</param>
		void Error(string message);
	}
}
