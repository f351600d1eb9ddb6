using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading;
using System.Windows;
using crashreporting.jetbrains.annotations;
using crashreporting.logging;
using crashreporting.prompts;
using crashreporting.utils;

namespace crashreporting
{
    /// <summary>
    /// The information associated with an unhandled exception that will be sent as an error report.
    /// </summary>
    public class UnhandledExceptionEventArgs : EventArgs
    {
        #region Public Properties

        /// <summary>
        /// Gets the exception that triggered this unhandled exception event.
        /// </summary>
        [PublicAPI]
        public Exception Exception
        {
            get { return Report.Exception; }
        }

        /// <summary>
        /// Gets the report that is about to be sent to the crash reporting server, containing the error details. 
        /// </summary>
        [PublicAPI]
        public ErrorReport Report
        {
            get;
            private set;
        }

        #endregion


        #region IEventArgs<...> Members

        /// <summary>
        /// Creates an instance of the unhandled exception event procceedings.
        /// </summary>
        /// <param name="report">The error report to raise this event for.</param>
        public UnhandledExceptionEventArgs(ErrorReport report)
        {
            Report = report;
        }

        #endregion
    }

    /// <summary>
    /// Static entry point that holds all crash reporting state. Configuration setters marked as
    /// pre-initialization only throw once IsInitialized is true, while the remaining properties can
    /// be changed at any time.
    /// </summary>
    public static class CrashReporter
    {
        /// <summary>
        /// Upper bound on reports kept for retry. When more than this remain unsent after a resend
        /// pass, the oldest extra ones are deleted.
        /// </summary>
        private const int MAX_UNSENT_REPORT_FILES = 100;

        /// <summary>
        /// The default reporting policy that will be used for initialization.
        /// </summary>
        [PublicAPI]
        public const ReportingPolicy DEFAULT_REPORTING_POLICY = ReportingPolicy.Ask;

        /// <summary>
        /// Guards initialization and destination replacement. It is taken again inside
        /// InternalInitialize and the ReportDestination setter while already held, which works
        /// because Monitor locks are re-entrant on the same thread.
        /// </summary>
        private static readonly object LOCK = new object();

        /// <summary>
        /// The worker that actually sends reports.
        /// </summary>
        private static IErrorReportDestination m_destination;

        /// <summary>
        /// The delegate that asks the user whether or not crashes should be reported, and/or shows the reporting UI.
        /// </summary>
        private static IReportingPolicyPrompt m_reportingPolicyPrompt;

        /// <summary>
        /// The storage for unsent reports.
        /// </summary>
        private static IReportStore m_unsentReportsStore;

        /// <summary>
        /// The optional logger to output informational and/or errors to.
        /// </summary>
        [CanBeNull]
        private static ILogger m_logger;

        /// <summary>
        /// The event handler invoked when an exception is handled. 
        /// </summary>
        private static readonly ThreadSafeEvent<UnhandledExceptionEventArgs> m_unhandledExceptionEvent = new ThreadSafeEvent<UnhandledExceptionEventArgs>();

        /// <summary>
        /// Whether or not the OS is sending exceptions to a log automatically.
        /// </summary>
        private static bool m_osIsLoggingExceptionAutomatically;



        /// <summary>
        /// Did crash reporter get initialized
        /// </summary>
        [PublicAPI]
        public static bool IsInitialized { get; private set; }

        /// <summary>
        /// User's unique ID-- tracks unique user id for crashes
        /// </summary>
        [PublicAPI]
        public static string UserID { get; private set; }
        public static void SetUserID(string uid)
        {
            UserID = uid;
        }

        /// <summary>
        /// project owner
        /// </summary>
        [PublicAPI]
        public static string OwnerID { get; private set; }
        public static void SetOwnerID(string uid)
        {
            OwnerID = uid;
        }

        /// <summary>
        /// project id
        /// </summary>
        [PublicAPI]
        public static string ProjectID { get; private set; }
        public static void SetProjectID(string pid)
        {
            ProjectID = pid;
        }

        /// <summary>
        /// The name of the NR-MAP file.
        /// </summary>
        [PublicAPI]
        public static string nrmapFileName { get; private set; }
        public static void SetNrmapFileName(string _nrmapFileName)
        {
            nrmapFileName = _nrmapFileName;
        }



        /// <summary>
        /// The project key.
        /// </summary>
        [PublicAPI]
        public static string ProjectKey { get; private set; }
        public static void SetProjectKey(string pKey)
        {
            ProjectKey = pKey;
        }



        /// <summary>
        /// The name of the os and the runtime version for crash reports.
        /// </summary>
        [PublicAPI]
        public static string OSVersionString { get; private set; }

        /// <summary>
        /// The name of the current application for crash reports.
        /// The default is the name of the assembly that contains the application's EntryPoint. If 
        /// you want to customize this, please set this property.
        /// </summary>
        [PublicAPI]
        public static string AppName { get; set; }

        /// <summary>
        /// The version number of the current application for crash reports.
        /// The default is the version of the assembly that contains the application's EntryPoint. If 
        /// you want to customize this, please set this property.
        /// </summary>
        [PublicAPI]
        public static string AppVersion { get; set; }

        /// <summary>
        /// Gets the thread that initialized the crash reporter.
        /// </summary>
        [PublicAPI]
        public static Thread MainThread { get; private set; }

        /// <summary>
        /// Gets or sets the solution directory where the crashed application was built (used to properly render source file paths).
        /// </summary>
        /// <seealso cref="SetSolutionDirViaStackTrace"/>
        [PublicAPI, CanBeNull]
        public static string SolutionDir { get; set; }

        /// <summary>
        /// Tries to guesstimate the value of the project's solution directory by obtaining the project's source file path and
        /// remove the project's assembly namespace providing both are always equal.
        /// 
        /// Example: <c>CrashReporter.SetSolutionDirViaStackTrace()</c> will get the file path of the calling method's source file.
        /// </summary>
        /// <param name="stripDirectories">The amount of directories to remove.</param>
        /// <param name="skipStackFrames">The amount of source method's stack frames to remove.</param>
        [PublicAPI]
        public static void SetSolutionDirViaStackTrace(int stripDirectories = 1, int skipStackFrames = 0)
        {
            // Frame 0 is this method itself unless the caller skips frames. The name check below
            // then moves one frame up to reach the caller's source file.
            var stackFrame = new System.Diagnostics.StackFrame(skipStackFrames, true);

            // we are using some known path as the source, e.g. when using out own sugar methods.
            if (stackFrame.GetMethod().Name == "SetSolutionDirViaStackTrace")
            {
                stackFrame = new System.Diagnostics.StackFrame(1 + skipStackFrames, true);
            }

            string filename = stackFrame.GetFileName();
            if (string.IsNullOrEmpty(filename))
                return;

            bool is_windows_path = false;

            string dir = System.IO.Path.GetDirectoryName(filename);
            // An empty directory means the file name carried no separator this platform
            // recognises, so the foreign separator is swapped in and the name parsed again.
            if (dir == "")
            {
                // under Mono a Windows compiler my produce paths with '/' instead of '\'.
                char other = System.IO.Path.DirectorySeparatorChar == '\\' ? '/' : '\\';
                filename = filename.Replace(other, System.IO.Path.DirectorySeparatorChar);
                dir = System.IO.Path.GetDirectoryName(filename);

                if (dir == "")
                    return;
                // Remembers that separators were converted, so the result can be turned back into
                // the original separator style further down.
                is_windows_path = true;
            }

            // Each pass removes one trailing directory. A negative stripDirectories never reaches
            // zero, so the loop strips until the path becomes null or empty and the method then
            // returns without setting anything.
            while (!string.IsNullOrEmpty(dir) && stripDirectories != 0)
            {
                dir = System.IO.Path.GetDirectoryName(dir);
                stripDirectories--;
            }

            if (string.IsNullOrEmpty(dir))
                return;

            if (is_windows_path)
            {
                char other = System.IO.Path.DirectorySeparatorChar == '\\' ? '/' : '\\';
                // Restores the separator style used in the compiler-recorded paths, so SolutionDir
                // matches the source paths that appear in stack traces.
                dir = dir.Replace(System.IO.Path.DirectorySeparatorChar, other);
            }

            SolutionDir = dir;
        }

        /// <summary>
        /// Additional keys that will be included in reports.
        /// </summary>
        [PublicAPI]
        public static ConcurrentDictionary<string, string> ExtraData { get; private set; }



        /// <summary>
        /// The current application's handling policy.
        /// </summary>
        [PublicAPI]
        public static ReportingPolicy AppReportingPolicy { get; private set; }

        /// <summary>
        /// The delegate that generates a string exception report.
        /// 
        /// Only one report generator can be active at any point of time. If
        /// you want to customize error reports, you have to implement your own
        /// generator.
        /// </summary>
        /// <value>The report generator.</value>
        [PublicAPI]
        public static IReportGenerator ReportGenerator { get; set; }

        /// <summary>
        /// The targeted recipient for error reports.
        /// 
        /// Only one report destination can be active at any point of time. If
        /// you want to target multiple destinations, you have to create an appropriate
        /// destination that delegates to all the destinations you like to send
        /// error reports to.
        /// 
        /// Base class <see cref="AbstractErrorReportDestination"/> provides a simple
        /// destination abstraction to more easily implement your own reporting destinations.
        /// 
        /// <remarks>If an error occurs while checking the permissions of the error report
        /// destination, it will be invalidated (replaced by <c>null</c>), preventing further
        /// sending of error reports and resending unsent reports.</remarks>
        /// </summary>
        /// <value>The destination that currently receives crash reports.</value>
        /// <exception cref="ArgumentNullException">If the value set is <c>null</c>.</exception>
        [PublicAPI]
        public static IErrorReportDestination ReportDestination {
            get { return m_destination; }
            set {
                lock (LOCK)
                {
                    if (value == null)
                        throw new ArgumentNullException("value");

                    // A permission check that throws an exception with an empty message is treated
                    // as success, because only a non-empty message disables the destination.
                    string errorString = null;
                    try
                    {
                        value.CheckPermissions();
                    }
                    catch (Exception e)
                    {
                        errorString = e.Message;
                    }

                    if (!string.IsNullOrEmpty(errorString))
                    {
                        // An invalid destination is replaced by null rather than kept. Later
                        // reports then go straight to the unsent store, and no resend is
                        // attempted.
                        m_destination = null;
                        // The message box is shown while LOCK is held. Any other thread setting
                        // the destination or initializing waits until the user dismisses it.
                        ShowMessageBox("Crash reporter destination is invalid:\n\n" + errorString +
                                       "\n\nError reporting will be disabled.");
                        return;
                    }

                    m_destination = value;
                }
            }
        }

        /// <summary>
        /// The user interface for the reporting policy prompt.
        /// 
        /// Only one reporting policy prompt can be active at any point of time. If
        /// you want to customize reporting policy prompts, you have to implement your own
        /// prompt based on <see cref="IReportingPolicyPrompt"/>.
        /// 
        /// Defaults to <see cref="WpfReportingPolicyPrompt"/>.
        /// </summary>
        /// <value>The reporting policy prompt.</value>
        /// <exception cref="ArgumentNullException">If the value set is <c>null</c>.</exception>
        [PublicAPI]
        public static IReportingPolicyPrompt ReportingPolicyPrompt {
            get { return m_reportingPolicyPrompt; }
            set {
                if (value == null)
                    throw new ArgumentNullException("value");

                m_reportingPolicyPrompt = value;
            }
        }

        /// <summary>
        /// Provides access to the unsent crash reports' storage. Can only be set
        /// before the crashreporter is initialized.
        /// </summary>
        /// <value>The report store.</value>
        [PublicAPI]
        public static IReportStore UnsentReportsStore {
            get { return m_unsentReportsStore; }
            set {
                if (value == null)
                    throw new ArgumentNullException("value");
                if (IsInitialized)
                    throw new InvalidOperationException("CrashReporter has already been initialized.");
                m_unsentReportsStore = value;
            }
        }

        /// <summary>
        /// Provides access to the logger used by this infrastructre. Can only be set
        /// before the crashreporter is initialized.
        /// </summary>
        [PublicAPI,CanBeNull]
        public static ILogger Logger {
            get { return m_logger; }
            set {
                if (value == null)
                    throw new ArgumentNullException("value");
                if (IsInitialized)
                    throw new InvalidOperationException("CrashReporter has already been initialized.");
                m_logger = value;
            }
        }

        [PublicAPI]
        public static event System.EventHandler<UnhandledExceptionEventArgs> UnhandledException {
            add { m_unhandledExceptionEvent.AddHandler(value); }
            remove { m_unhandledExceptionEvent.RemoveHandler(value); }
        }

        

        /// <summary>
        /// IsInitialized starts false, which allows the store and logger to be configured before
        /// Initialize. Extra data keys are compared without regard to case, so keys that differ
        /// only in case overwrite each other.
        /// </summary>
        static CrashReporter()
        {
            IsInitialized = false;
            ExtraData = new ConcurrentDictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
        }

        private static void InternalInitialize(CrashReporterInitializer initializer, IErrorReportDestination destination, ReportingPolicy appReportingPolicy, bool handleUnsentReportsNow)
        {
            lock(LOCK)
            {
                // Checked again under the lock because Initialize's own check and this one may be
                // reached by different callers. Only the first call configures anything.
                if (IsInitialized)
                    return;

                OSVersionString = initializer.GetOSDescription();
                MainThread = Thread.CurrentThread;

                // The placeholder "NULL" stands in for identifiers that were never set, so reports
                // never carry a null value. Setting them after initialization still replaces the
                // placeholder.
                if (UserID == null) { UserID = "NULL"; }
                if (OwnerID == null) { OwnerID = "NULL"; }
                if (ProjectID == null) { ProjectID = "NULL"; }
                if (ProjectKey == null) { ProjectKey = "NULL"; }

                if (AppName == null)
                    AppName = initializer.DefaultAppName;

                if (AppVersion == null)
                    AppVersion = initializer.DefaultAppVersion;

                // OS, (environment) info
                foreach (var pair in initializer.GetDefaultExtraData())
                {
                    // Values the application added before initialization take precedence over the
                    // defaults.
                    if (!ExtraData.ContainsKey(pair.Key))
                        ExtraData[pair.Key] = pair.Value;
                }
                // Default global locale
                if (!ExtraData.ContainsKey("Locale (Formats)"))
                    ExtraData["Locale (Formats)"] = Thread.CurrentThread.CurrentCulture.ToString();
                if (!ExtraData.ContainsKey("Locale (UI)"))
                    ExtraData["Locale (UI)"] = Thread.CurrentThread.CurrentUICulture.ToString();

                if (m_unsentReportsStore == null)
                    m_unsentReportsStore = initializer.CreateDefaultUnsentReportsStore();

                if (m_logger == null)
                    m_logger = initializer.CreateDefaultLogger();
                
                m_osIsLoggingExceptionAutomatically = initializer.OsIsLoggingExceptionAutomatically;

                if (m_reportingPolicyPrompt == null)
                    m_reportingPolicyPrompt = initializer.CreateDefaultReportingPrompt();

                AppReportingPolicy = appReportingPolicy;

                if (ReportGenerator == null)
                    ReportGenerator = initializer.CreateDefaultReportGenerator();

                // Assigned through the property so the permission check runs. A failing
                // destination ends up null here, and HandleUnsentReports then returns immediately.
                ReportDestination = destination;

                // With a debugger attached, handlers are skipped by default so the debugger can
                // break on the exception; the Windows initializer never overrides this.
                if (!System.Diagnostics.Debugger.IsAttached || initializer.RegisterHandlerEvenWhenDebuggerIsAttached)
                    initializer.RegisterUnhandledExceptionHandlers();

                // Set before the unsent reports are handled so the store and logger are locked
                // against changes while the retry thread uses them.
                IsInitialized = true;
                if (handleUnsentReportsNow)
                    HandleUnsentReports();
            }
        }

        #region Crash Reporter's own logging

        [PublicAPI]
        public static void LogDebug(string msg)
        {
            // Every log method swallows logger failures. A broken logger must not raise a second
            // exception while a crash is being reported.
            if (m_logger != null)
            {
                try
                {
                    m_logger.Debug(msg);
                }
                catch
                {
                    // No logging if we get an exception while logging.
                }
            }
        }

        [PublicAPI]
        public static void LogInfo(string msg)
        {
            if (m_logger != null)
            {
                try
                {
                    m_logger.Info(msg);
                }
                catch
                {
                    // No logging if we get an exception while logging.
                }
            }
        }

        [PublicAPI]
        public static void LogWarn(string msg)
        {
            if (m_logger != null)
            {
                try
                {
                    m_logger.Warn(msg);
                }
                catch
                {
                    // No logging if we get an exception while logging.
                }
            }
        }

        [PublicAPI]
        public static void LogError(string msg)
        {
            if (m_logger != null)
            {
                try
                {
                    m_logger.Error(msg);
                }
                catch
                {
                    // No logging if we get an exception while logging.
                }
            }
        }

        #endregion


        private static void ShowMessageBox(string msg)
        {
            MessageBox.Show(msg, "Crash Reporter", MessageBoxButton.OK);
        }

        ///<summary>
        /// Creates an error report in the name of this infrastructure.
        /// 
        /// If you use your own report object or catch data rendering you should
        /// create a report with this method, so that it gets properly
        /// recognized as CrashReporter.NET-Report.
        /// </summary>
        /// <param name="e">The exception the report is generated for.</param>
        /// <param name="confirmed">Whether or not this crash report should be marked confirmed.
        /// Confirmed crash reports will be sent at the next startup without confirmation. If you
        /// have configured the reporting policy as <see cref="ReportingPolicy.AlwaysSend"/>
        /// you might prefer to use a confirmed report to avoid transmission issues.</param>
        /// <returns>The generated report.</returns>
        [PublicAPI]
        public static ErrorReport CreateReport(Exception e, bool confirmed = false)
        {
            return new ErrorReport(GenerateReportMessage(e), DateTime.Now, e, confirmed);
        }

        ///<summary>
        /// Public API access to send a crash report for a manually caught exception.
        /// This exception will be sent using <see cref="ReportingPolicy"/>.
        ///</summary>
        /// <param name="excpt">The exception to send</param>
        /// <param name="errorDesc">A localized description of the error that turned into this exception.</param>
        /// <param name="alwaysShowDialog">Whether or not to always show a message box with <c>errorDesc</c> in case the reporting policy is <c>NeverSend</c> or <c>AlwaysSend</c>.</param>
        [PublicAPI]
        public static void ReportException(Exception excpt, string errorDesc = null, bool alwaysShowDialog = true)
        {
            if (errorDesc == null)
                errorDesc = AppName + " has encountered an error";

            // report, don't evacuate!
            ReportExceptionImpl(excpt, errorDesc, false);

            if (alwaysShowDialog)
            {
                switch (AppReportingPolicy)
                {
                    case ReportingPolicy.AlwaysSend:
                        ShowMessageBox(errorDesc + "\n\n(An error report was sent automatically.)");
                        break;

                    case ReportingPolicy.NeverSend:
                        ShowMessageBox(errorDesc);
                        break;
                }
            }
        }

        private static void ReportExceptionImpl(Exception excpt, string errorDesc, bool isUnhandledException)
        {
            // A report is created already confirmed under AlwaysSend, so it is resent at the next
            // start without asking if sending fails now.
            ErrorReport report = CreateReport(excpt, AppReportingPolicy == ReportingPolicy.AlwaysSend);
            // Skips local logging when the OS already records the exception, to avoid writing it
            // twice.
            if (!m_osIsLoggingExceptionAutomatically)
                LogError(report.ReportText);

            if (AppReportingPolicy == ReportingPolicy.NeverSend)
            {
                // don't send, just forward
                RaiseUnhandledExceptionEvent(report);
                return;
            }

            // Without a valid destination, nothing can be sent now. The report is stored, and it
            // is only resent after a later start that has a working destination.
            if (m_destination == null)
            {
                StoreReportForRetry(report);
                RaiseUnhandledExceptionEvent(report);
                return;
            }

            if (AppReportingPolicy == ReportingPolicy.Ask)
            {
                // When no prompt can be shown, the report is stored unconfirmed. The user is then
                // asked about it at the next start instead.
                if (!m_reportingPolicyPrompt.CanShowPrompt(isUnhandledException))
                {
                    StoreReportForRetry(report);
                    RaiseUnhandledExceptionEvent(report);

                    // If we're in an unhandled exception, there isn't much we can do so we show a basic dialog instead
                    ShowSimpleCrashedDialog();
                    return;
                }

                // Under Ask, the event is raised before the prompt and independent of the user's
                // answer. Under AlwaysSend it is raised after the send attempt.
                RaiseUnhandledExceptionEvent(report);

                m_reportingPolicyPrompt.ShowPrompt(report, errorDesc, false, delegate(bool send)
                {
                    if (send)
                        SendReport(report);
                });
            }
            else
            {
                SendReport(report);
                RaiseUnhandledExceptionEvent(report);
            }
        }

        private static void RaiseUnhandledExceptionEvent(ErrorReport report)
        {
            m_unhandledExceptionEvent.RaiseEvent(null, new UnhandledExceptionEventArgs(report));
        }

        private static void ShowSimpleCrashedDialog()
        {
            MessageBox.Show(AppName + " has stopped working. The program will now close.", "Error",
                            MessageBoxButton.OK, MessageBoxImage.Hand);
        }

        /// <summary>
        /// Generate a report message from an exception, avoiding any escaping exceptions the IReportGenerator might throw.
        /// </summary>
        /// <param name="unhandledException">The exception to generate a report text for.</param>
        /// <returns>A string representing the exception.</returns>
        private static string GenerateReportMessage(Exception unhandledException)
        {
            try
            {
                return ReportGenerator.GenerateReport(unhandledException);
            }
            catch (Exception sendErrorException)
            {
                // Falls back to the exception's own ToString, prefixed by the formatter's failure,
                // so a report always has some text.
                return "[Exception formatter throw exception:\n" + sendErrorException + "\n]\n\n" + unhandledException;
            }
        }

        /// <summary>
        /// Attempts to send a report to the target destination and marks it as confirmed.
        /// </summary>
        /// <param name="report">The report to send.</param>
        private static void SendReport(ErrorReport report)
        {
            // Marked confirmed before sending. If sending fails, the stored copy is resent at the
            // next start without asking again.
            report.Confirmed = true;
            try
            {
                // Any failure of the destination is caught so that sending a report can never
                // raise a new exception from the crash path.
                m_destination.SendReport(report);
            }
            catch
            {
                // If we cannot send a report, we'll send it at the next restart by moving it to the unsent reports store.
                StoreReportForRetry(report);
            }
        }

        /// <summary>
        /// Stores a report in the unsent reports store for retry on next startup of this application.
        /// </summary>
        /// <param name="report">The report to save to the retry location.</param>
        private static void StoreReportForRetry(ErrorReport report)
        {
            m_unsentReportsStore.StoreReport(report);
        }

        /// <summary>
        /// Checks the unsent reports store for earlier reports that could not been sent.
        /// 
        /// Tries to send them using <see cref="m_destination"/> on another thread.
        /// </summary>
        private static void HandleUnsentReports()
        {
            // Unsent reports are kept, not discarded, when there is no destination, so they can
            // still be sent after a later start.
            if (m_destination == null)
                return;

            // If we have any reports that are unconfirmed, then we collect them and show a confirmed-all prompt.
            var unconfirmedReports = new List<IReportFile>();

            List<IReportFile> unsentReportsFiles;
            try
            {
                if (!m_unsentReportsStore.HasReports)
                {
                    LogDebug("No unsent crash reports found. Have a nice day.");
                    return;
                }

                // If reporting policy is off, unsent crash reports are discarded.
                if (AppReportingPolicy == ReportingPolicy.NeverSend)
                {
                    m_unsentReportsStore.ClearStore();
                    return;
                }

                // The enumeration is copied into a list so the store is read only once. The same
                // list is then handed to the sender thread.
                unsentReportsFiles = new List<IReportFile>(m_unsentReportsStore.EnumerateReports());
                foreach(var reportFile in unsentReportsFiles)
                {
                    if (!reportFile.Report.Confirmed)
                        unconfirmedReports.Add(reportFile);
                }
            }
            catch (System.IO.IOException loadErrorIsoStore)
            {
                LogError("Error (" + loadErrorIsoStore.GetType().Name + ") while loading unsent reports: " + loadErrorIsoStore.Message);
                return;
            }
            catch (UnauthorizedAccessException loadErrorDenied)
            {
                LogError("Error (" + loadErrorDenied.GetType().Name + ") while loading unsent reports: " + loadErrorDenied.Message);
                return;
            }

            // Reached only after a successful load, so unsentReportsFiles is assigned here. Both
            // catch blocks above return early.
            LogInfo("Found " + unsentReportsFiles.Count + " unsent crash reports (" + unconfirmedReports.Count + " unconfirmed)");

            // See if there are any unconfirmed reports
            if (unconfirmedReports.Count > 0 && AppReportingPolicy == ReportingPolicy.Ask)
            {
                // We use the first report to sample some information, but outline there are more to send
                string errorDesc = AppName + " encountered an error when it ran the last time.";
                // Only the first unconfirmed report is shown, but the answer applies to all of
                // them. Declining deletes only the unconfirmed ones, so confirmed reports stay in
                // the store.
                m_reportingPolicyPrompt.ShowPrompt(unconfirmedReports[0].Report, errorDesc, true, 
                    send =>
                        {
                            if (!send)
                            {
                                // Empty the cache out if we chose to not send anything
                                foreach (IReportFile report in unconfirmedReports)
                                {
                                    LogInfo("Deleting unsent (unconfirmed) report file: " + report.Name);
                                    DeleteReport(report);
                                }
                            }
                            else
                            {
                                UnsentReportsHandlerThread.Run(unsentReportsFiles);
                            }
                        }
                );
            }
            else
            {
                // Kick off a thread to send reports
                UnsentReportsHandlerThread.Run(unsentReportsFiles);
            }
        }

        /// <summary>
        /// Resends stored reports on a separate thread so a slow or unreachable destination does
        /// not delay application startup.
        /// </summary>
        private class UnsentReportsHandlerThread
        {
            private readonly Thread m_thread;
            private readonly List<IReportFile> m_unsentReports;

            private UnsentReportsHandlerThread(List<IReportFile> unsentReports)
            {
                m_thread = new Thread(RunOnThread);
                m_thread.Name = "Crash Reporter Sender Thread";

                m_unsentReports = unsentReports;

                // Sort the reports based on timestamp, older first
                m_unsentReports.Sort( (a, b) => a.Report.Timestamp.CompareTo(b.Report.Timestamp) );
            }

            public static void Run(List<IReportFile> unsentReports)
            {
                new UnsentReportsHandlerThread(unsentReports).m_thread.Start();
            }

            private void RunOnThread()
            {
                // Mark all pending reports as confirmed
                foreach (var reportFile in m_unsentReports)
                {
                    // Confirmation is saved back to the store before sending. Reports still
                    // failing are then resent at later starts without another prompt.
                    if (!reportFile.Report.Confirmed)
                    {
                        reportFile.Report.Confirmed = true;
                        m_unsentReportsStore.SaveModifiedReport(reportFile);
                    }
                }

                while (true)
                {
                    // The destination is read again on each pass, so a destination assigned later
                    // is used in the next retry.
                    IErrorReportDestination destination = ReportDestination;

                    if (ResentReports(destination) || destination == null || !destination.RetryLaterInCaseOfError)
                        break;

                    // Application.Current is null when no WPF application exists. In that case
                    // only one pass is made and no retry follows.
                    if (Application.Current == null)
                    {
                        // The application doesn't exist anymore, stop retrying.
                        LogInfo("The Application Has Closed.  Stop Trying!");
                        return;
                    }

                    // Sleep for a given amount of time
                    Thread.Sleep(destination.RetryLaterTimeout);
                    LogInfo("Attempting to resend unsent crash reports");
                }
            }

            /// <summary>
            /// Attempts to resend a series of unsent report files.
            /// </summary>
            /// <returns><c>true</c> on success, <c>false</c> on transient errors.</returns>
            private bool ResentReports(IErrorReportDestination destination)
            {
                var reportsLeft = new List<IReportFile>();

                LogInfo("Sending remaining " + m_unsentReports.Count + " crash report(s)");

                if (destination != null)
                {
                    foreach (var reportFile in m_unsentReports)
                    {
                        if (!ResendReport(destination, reportFile))
                        {
                            reportsLeft.Add(reportFile);
                        }
                        else
                        {
                            LogInfo("Successfully sent crash report: " + reportFile.Name);
                        }
                    }
                }
                else
                {
                    reportsLeft = new List<IReportFile>(m_unsentReports);
                }

                if (reportsLeft.Count == 0)
                {
                    LogInfo("Successfully sent all remaining crash reports.");
                }
                else
                {
                    LogWarn("Could not resend all remaining unsent crash reports. " + reportsLeft.Count + " unsent reports remaining.");
                }

                // The count of extra reports beyond the limit. For example, 130 left with a limit
                // of 100 gives 30, so the 30 oldest files are deleted and the newest 100 are kept
                // for the next pass.
                int excess = reportsLeft.Count - MAX_UNSENT_REPORT_FILES;
                m_unsentReports.Clear();

                // Continue where we couldn't send reports.
                foreach (var reportFile in reportsLeft)
                {
                    if (excess > 0)
                    {
                        LogInfo("Removing unsent crash report (too many): " + reportFile.Name);
                        DeleteReport(reportFile);
                        excess--;
                    }
                    else
                    {
                        m_unsentReports.Add(reportFile);
                    }
                }

                // A pass counts as done only when nothing is left. Trimmed files still count as
                // left, which keeps the retry loop going.
                return reportsLeft.Count == 0;
            }

            /// <summary>
            /// Tries to send an unsent report file and deletes them if successful.
            /// </summary>
            /// <param name="destination">The destination to transmit the report to.</param>
            /// <param name="reportFile">The report to send.</param>
            /// <returns><c>true</c> on successful transmission, <c>false</c> on transient errors.</returns>
            private static bool ResendReport(IErrorReportDestination destination, IReportFile reportFile)
            {
                try
                {
                    destination.SendReport(reportFile.Report);
                    // The file is deleted only after a successful send. A failure in either step
                    // leaves the report to be retried.
                    m_unsentReportsStore.DeleteReport(reportFile);
                    return true;
                }
                catch (Exception e)
                {
                    LogError("Could not resend report: " + e.Message);
                }
                return false;
            }
        }

        private static void DeleteReport(IReportFile reportFile)
        {
            try
            {
                m_unsentReportsStore.DeleteReport(reportFile);
            }
            catch (Exception exception)
            {
                LogError("Could not delete report '" + reportFile.Name + "': " + exception.Message);
            }
        }

        /// <summary>
        /// Crash Reporter is initialized with the given destination and reporting policy. 
        /// 
        /// Upon returning from this method all unhandled exceptions will be reported
        /// using the given destination, or the user will be asked whether or not sending the report is
        /// okay, depending on the reporting policy. After an unhandled exception has been
        /// reported, the application exits.
        /// 
        /// The destination can be changed later using the <see cref="ReportDestination"/> property.
        /// </summary>
        /// <param name="destination">The destination to report unhandled exceptions to.</param>
        /// <param name="appReportingPolicy">The application's crash report policy.</param>
        /// <remarks>This method is safe to call multiple times. If Crash Reporter
        /// is already initialized, this method is a no-op.</remarks>
        [PublicAPI]
        public static void Initialize(IErrorReportDestination destination, ReportingPolicy appReportingPolicy = ReportingPolicy.Ask)
        {
            Console.WriteLine("CrashReporter Initialized!");
            lock(LOCK)
            {
                if (IsInitialized)
                    return;

                // The same lock is held here, so the IsInitialized check and the whole
                // initialization run as a single step.
                InternalInitialize(new WindowsCrashReporterInitializer(), destination, appReportingPolicy, true);
            }
        }

        private abstract class CrashReporterInitializer
        {
            #region GUI-specific abstract methods 

            [NotNull]
            public abstract string GetOSDescription();


            public abstract bool OsIsLoggingExceptionAutomatically { get; }
            public abstract bool RegisterHandlerEvenWhenDebuggerIsAttached { get; }

            public abstract IEnumerable<KeyValuePair<string, string>> GetDefaultExtraData();


            [NotNull]
            public abstract IReportStore CreateDefaultUnsentReportsStore();

            [CanBeNull]
            public abstract ILogger CreateDefaultLogger();

            [NotNull]
            public abstract IReportingPolicyPrompt CreateDefaultReportingPrompt();
            #endregion

            /// <summary>
            /// The default application name derived from the application assembly's name.
            /// </summary>
            [PublicAPI, CanBeNull]
            public string DefaultAppName { get; protected set; }

            /// <summary>
            /// The default application version derived from the application assembly's version.
            /// </summary>
            [PublicAPI, CanBeNull]
            public string DefaultAppVersion { get; protected set; }

            /// <summary>
            /// Base architecture for a "platform agnostic" report initializer.
            /// </summary>
            /// <param name="mainAssembly">An explicit main assembly or <c>null</c> for the entry assembly or no default.</param>
            protected CrashReporterInitializer(System.Reflection.Assembly mainAssembly = null)
            {
                // This is run before AppName etc is provisioned
                System.Reflection.Assembly effectiveMainAssembly = mainAssembly ?? System.Reflection.Assembly.GetEntryAssembly();
                if (effectiveMainAssembly != null)
                {
                    System.Reflection.AssemblyName assemblyName = effectiveMainAssembly.GetName();
                    DefaultAppName = assemblyName.Name;
                    // AssemblyName.Version can be null for an assembly without version
                    // information, in which case this throws.
                    DefaultAppVersion = assemblyName.Version.ToString();
                }
            }

            [NotNull]
            public virtual IReportGenerator CreateDefaultReportGenerator()
            {
                return new DefaultReportGenerator();
            }

            public virtual void RegisterUnhandledExceptionHandlers()
            {
                // This way we'll catch and report all otherwise uncaught exceptions
                AppDomain.CurrentDomain.UnhandledException += (s, e) =>
                                                                  {
                                                                      var excpt = e.ExceptionObject as Exception;
                                                                      if (excpt != null)
                                                                      {
                                                                          // Called on the crashing thread with
                                                                          // isUnhandledException set, so the prompt can refuse
                                                                          // and fall back to the simple dialog.
                                                                          ReportExceptionImpl(excpt, AppName + " has stopped working.", true);

                                                                          // Exit application as it's invalid state now
                                                                          Environment.Exit(1);
                                                                      }
                                                                  };
            }
        }

        private class WindowsCrashReporterInitializer : CrashReporterInitializer
        {
            public override bool OsIsLoggingExceptionAutomatically
            {
                get { return false; }
            }

            public override bool RegisterHandlerEvenWhenDebuggerIsAttached
            {
                get { return false; }
            }

            public override string GetOSDescription()
            {
                return OSInfo.VersionString;
            }

            public override IReportStore CreateDefaultUnsentReportsStore()
            {
                return new IsolatedStorageReportStore();
            }

            public override IEnumerable<KeyValuePair<string, string>> GetDefaultExtraData()
            {
                yield return new KeyValuePair<string, string>("Installed .NET Frameworks", GetInstalledFrameworkVersions());
            }

            private static string GetInstalledFrameworkVersions()
            {
                // The key is read from the registry view of the running process. A missing key
                // yields "[unknown]" rather than an error.
                Microsoft.Win32.RegistryKey installed_versions = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP");
                if (installed_versions == null)
                    return "[unknown]";

                string[] version_names = installed_versions.GetSubKeyNames();
                for (var i = 0; i < version_names.Length; ++i)
                {
                    Microsoft.Win32.RegistryKey sp_key = installed_versions.OpenSubKey(version_names[i]);
                    if (sp_key != null)
                    {
                        string sp = sp_key.GetValue("SP", "").ToString();
                        if (!string.IsNullOrWhiteSpace(sp))
                        {
                            // Appends the service pack level when one is recorded. For example,
                            // "v3.5" with SP value 1 becomes "v3.5SP1".
                            version_names[i] = String.Concat(version_names[i], "SP", sp);
                        }
                    }
                }
                string versions = String.Join(", ", version_names);
                return versions;
            }

            public override ILogger CreateDefaultLogger()
            {
                if (!WindowsEventLogLogger.IsSupported)
                    return null;

                // The application name serves as the event log source. Without a usable name, no
                // logger is created and logging is silently skipped.
                string applicationName = AppName ?? DefaultAppName;
                if (string.IsNullOrWhiteSpace(applicationName))
                    return null;


                return new WindowsEventLogLogger(applicationName, "Application", false);
            }

            public override IReportingPolicyPrompt CreateDefaultReportingPrompt()
            {
                return new WpfReportingPolicyPrompt.Factory();
            }
        }
    }
}
