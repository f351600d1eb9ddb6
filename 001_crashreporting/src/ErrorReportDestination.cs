using System;
using System.IO;
using System.Text;
using crashreporting.jetbrains.annotations;

namespace crashreporting
{
    public abstract class AbstractErrorReportDestination : IErrorReportDestination
    {
        #region IErrorReportDestination Members

        public abstract void CheckPermissions();

        public abstract void SendReport(ErrorReport report);

        public abstract bool RetryLaterInCaseOfError { get; }


        public virtual TimeSpan RetryLaterTimeout
        {
            // Default wait between resend passes, used when a destination reports that retrying
            // later is worthwhile.
            get { return TimeSpan.FromSeconds(30); }
        }
        #endregion
    }

    /// <summary>
    /// Reporting destination that writes crash logs into a directory as different files.
    /// 
    /// This crash log target never checks permissions.
    /// </summary>
    [PublicAPI]
    public class DiskReportDestination : AbstractErrorReportDestination
    {
        [PublicAPI]
        public string StorageDir { get; private set; }

        public override bool RetryLaterInCaseOfError
        {
            get { return true; }
        }

        /// <summary>
        /// Writes error report information into separate files in the application's current directory.
        /// </summary>
        public DiskReportDestination() : this(Directory.GetCurrentDirectory()) { }

        ///<summary>
        /// Initializes the disk destination with a custom directory.
        /// </summary>
        public DiskReportDestination(string dirName)
        {
            StorageDir = dirName;
        }



        #region IErrorReportDestination Members

        /// <summary>
        /// Always succeeds, so this destination is never replaced by null. Write failures only
        /// surface when sending.
        /// </summary>
        public override void CheckPermissions()
        {
        }

        public override void SendReport(ErrorReport report)
        {
            Directory.CreateDirectory(StorageDir);

            // Names have one-second resolution. Several reports within the same second get numeric
            // suffixes, for example report_..._1.txt and then report_..._2.txt.
            string fileName = string.Format("report_{0:yyyy-MM-dd_HH-mm-ss}.txt", report.Timestamp);
            fileName = Path.Combine(StorageDir, fileName);

            int duplicateId = 1;
            // Checking for an existing file and then writing to it are separate steps, so two
            // concurrent writers can still choose the same name.
            while (File.Exists(fileName))
            {
                fileName = string.Format("report_{0:yyyy-MM-dd_HH-mm-ss}_{1}.txt", report.Timestamp, duplicateId);
                fileName = Path.Combine(StorageDir, fileName);
                duplicateId++;
            }

            WriteFile(fileName, report);
        }

        /// <summary>
        /// Writes the an error report to a specific file.
        /// </summary>
        /// <param name="fileName">The file to write to. This path is always to a non-existent file.</param>
        /// <param name="report">The report to write to the file.</param>
        protected virtual void WriteFile(string fileName, ErrorReport report)
        {
            File.WriteAllText(fileName, report.GetFullReportText(), Encoding.UTF8);
        }
        #endregion
    }
}
