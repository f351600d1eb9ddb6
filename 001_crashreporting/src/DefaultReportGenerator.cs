// Turns an exception into report text: the exception chain with stack traces, source paths relative to CrashReporter.SolutionDir.
using System;

namespace crashreporting
{
    public class DefaultReportGenerator : IReportGenerator
    {
        public string GenerateReport(Exception e)
        {
            string text = e.ToString();
            return string.IsNullOrEmpty(CrashReporter.SolutionDir) ? text : text.Replace(CrashReporter.SolutionDir, "");
        }
    }
}
