// An error report: the generated text plus what CrashReporter knew when it was created; serializable for the unsent-reports store.
using System;
using System.Collections.Generic;
using System.Text;

namespace crashreporting
{
    /// <summary>
    /// Marked serializable so the store's BinaryFormatter can write whole reports; the Exception
    /// backing field is excluded, so a report read back from the store has a null Exception but
    /// keeps ReportText and ErrorMessages.
    /// </summary>
    [Serializable]
    public class ErrorReport
    {
        /// <summary>
        /// Header text built once in the constructor and serialized with the report, so changing
        /// CrashReporter settings afterwards never alters an existing report.
        /// </summary>
        private readonly string m_context;

        public ErrorReport(string reportText, DateTime timestamp, Exception e, bool confirmed)
        {
            ReportText = reportText;
            Timestamp = timestamp;
            Exception = e;
            Confirmed = confirmed;
            // A fresh GUID per report; the unsent store uses it as the file name, so two reports
            // never share a file.
            ReportId = Guid.NewGuid().ToString();

            var messages = new List<string>();
            // Walks the InnerException chain outermost first: "outer" wrapping "root cause" yields
            // ["outer", "root cause"], so the last entry is the innermost cause; a null e gives an
            // empty array.
            for (var inner = e; inner != null; inner = inner.InnerException)
                messages.Add(inner.Message);
            ErrorMessages = messages.ToArray();

            var context = new StringBuilder();
            context.AppendLine("Report ID: " + ReportId);
            context.AppendLine("Time: " + timestamp.ToString("yyyy-MM-dd HH:mm:ss"));
            context.AppendLine("Application: " + CrashReporter.AppName + " " + CrashReporter.AppVersion);
            context.AppendLine("OS: " + CrashReporter.OSVersionString);
            context.AppendLine("UserID: " + CrashReporter.UserID);
            context.AppendLine("OwnerID: " + CrashReporter.OwnerID);
            context.AppendLine("ProjectID: " + CrashReporter.ProjectID);
            context.AppendLine("ProjectKey: " + CrashReporter.ProjectKey);
            context.AppendLine("nrmapFileName: " + CrashReporter.nrmapFileName);
            foreach (var pair in CrashReporter.ExtraData)
                context.AppendLine(pair.Key + ": " + pair.Value);
            m_context = context.ToString();
        }

        public string ReportText { get; private set; }

        /// <summary>
        /// The field: target puts NonSerialized on the compiler-generated backing field of the
        /// auto-property.
        /// </summary>
        [field: NonSerialized]
        public Exception Exception { get; private set; }

        public DateTime Timestamp { get; private set; }

        public bool Confirmed { get; set; }

        public string ReportId { get; private set; }

        public string[] ErrorMessages { get; private set; }

        public string Comment { get; set; }

        public string EmailAddress { get; set; }

        public string GetFullReportText()
        {
            // Comment and EmailAddress are read at call time, so values set after construction
            // appear; null ones concatenate as empty text, followed by a blank line and the report
            // text.
            return m_context + "Comment: " + Comment + Environment.NewLine + "E-mail: " + EmailAddress
                   + Environment.NewLine + Environment.NewLine + ReportText;
        }
    }
}
