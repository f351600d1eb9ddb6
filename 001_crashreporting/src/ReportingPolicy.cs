using crashreporting.jetbrains.annotations;

namespace crashreporting
{
	/// <summary>
	/// Determines how the error reporting code is supposed to handle reports.
	/// </summary>
	public enum ReportingPolicy
	{
		/// <summary>
		/// Automatically send all error reports immediately.
		/// </summary>
		AlwaysSend = 0,
		SendAutomatically = AlwaysSend,

		/// <summary>
		/// Automatically discard and ignore all error reports.
		/// </summary>
		NeverSend = 1,

		/// <summary>
		/// Ask the user what the program should do.
		/// </summary>
		Ask = 2
	}

	/// <summary>
	/// Callback signature for "send report?" prompts.
	/// </summary>
	/// <param name="send">true if the report should be sent, otherwise false</param>
	public delegate void PromptResultDelegate(bool send);

	/// <summary>
	/// CanShowPrompt tells a caller whether a prompt can be shown for this kind of error.
	/// ShowPrompt passes the user's choice to onResult instead of returning it.
	/// </summary>
	public interface IReportingPolicyPrompt
	{
		[PublicAPI]
		bool CanShowPrompt(bool isUncaughtException);

		[PublicAPI]
		void ShowPrompt(ErrorReport report, string errorDesc, bool onRestart, PromptResultDelegate onResult);
	}

	/// <summary>
	/// This turns an exception into the text of a report.
	/// </summary>
	public interface IReportGenerator
	{
		string GenerateReport(System.Exception e);
	}
}

namespace crashreporting.utils
{
	/// <summary>
	/// The values are explicit, so members can be reordered without changing their numbers.
	/// </summary>
	public enum OSType
	{
		Other = 0,
		WinXP = 1,
		WinVista = 2,
		Win7 = 3,
		Win8 = 4,
		WinServ2003 = 5,
		WinServ2003R2 = 6,
		WinHomeServer = 7,
		WinServ2008 = 8,
		WinServ2008R2 = 9,
		WinServ2012 = 10
	}
}
