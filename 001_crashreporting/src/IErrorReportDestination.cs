namespace crashreporting
{
	/// <summary>
	/// This module is the API where programmers can send error reports.
	/// </summary>
	public interface IErrorReportDestination
	{
		/// <summary>
		/// If true, try to send the error report again later when sending fails.
		/// </summary>
		bool RetryLaterInCaseOfError { get; }

		/// <summary>
		/// Defines how long to wait before trying to send a failed error report
		/// again.
		/// </summary>
		System.TimeSpan RetryLaterTimeout { get; }

		/// <summary>
		/// This function checks that the application has the permissions it
		/// needs to send reports.
		/// </summary>
		/// <exception cref="System.Exception">Thrown when there is some problem
		/// with the application's permissions.</exception>
		void CheckPermissions();

		/// <summary>
		/// Sends an error report.
		/// </summary>
		/// <param name="report">The report to send.</param>
		/// <exception cref="System.Exception">Thrown when sending fails for
		/// some reason.</exception>
		void SendReport(ErrorReport report);
	}
}
