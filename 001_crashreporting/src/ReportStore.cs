using System.Collections.Generic;

namespace crashreporting
{
	/// <summary>
	/// This pairs a stored report with its Name in the store. Pass the same object back to
	/// SaveModifiedReport or DeleteReport, which take an IReportFile rather than a bare report.
	/// </summary>
	public interface IReportFile
	{
		ErrorReport Report { get; }

		string Name { get; }
	}

	/// <summary>
	/// This interface abstracts different ways of storing reports that have
	/// not been sent yet.
	/// </summary>
	public interface IReportStore
	{
		/// <summary>
		/// Returns true if there are any unsent reports available.
		/// </summary>
		bool HasReports { get; }

		/// <summary>
		/// Enumerates all stored reports.
		/// You need to call DeleteReport() to remove reports finally.
		/// </summary>
		/// <returns>List of stored reports.</returns>
		IEnumerable<IReportFile> EnumerateReports();

		/// <summary>
		/// Stores an error report.
		/// </summary>
		/// <param name="report">The report to store.</param>
		void StoreReport(ErrorReport report);

		/// <summary>
		/// Replaces the stored report with the new contents of the given ErrorReport.
		/// </summary>
		void SaveModifiedReport(IReportFile reportFile);

		/// <summary>
		/// Removes report from the store.
		/// </summary>
		/// <param name="report">Report to be deleted.</param>
		void DeleteReport(IReportFile report);

		/// <summary>
		/// Removes all existing reports from the store.
		/// </summary>
		void ClearStore();
	}
}
