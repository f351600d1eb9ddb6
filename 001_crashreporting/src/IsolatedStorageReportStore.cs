// Keeps unsent error reports as files in the user's isolated storage of the running application.
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using System.Runtime.Serialization.Formatters.Binary;

namespace crashreporting
{
    /// <summary>
    /// Every member opens the isolated store and disposes it before returning, so nothing is held
    /// between calls.
    /// </summary>
    public class IsolatedStorageReportStore : IReportStore
    {
        private const string DIR = "UnsentCrashReports";

        private static IsolatedStorageFile OpenStore()
        {
            var store = IsolatedStorageFile.GetUserStoreForDomain();
            // Runs on every open so the listing and the writes below always find the folder.
            store.CreateDirectory(DIR);
            return store;
        }

        private static string[] FileNames(IsolatedStorageFile store)
        {
            // GetFileNames returns bare names without the folder, which is why callers combine
            // them with DIR again.
            return store.GetFileNames(Path.Combine(DIR, "*.report"));
        }

        public bool HasReports
        {
            get { using (var store = OpenStore()) return FileNames(store).Length > 0; }
        }

        public IEnumerable<IReportFile> EnumerateReports()
        {
            // The list is filled eagerly because the store is disposed when the using block ends;
            // a lazy iterator would run after that.
            var files = new List<IReportFile>();
            using (var store = OpenStore())
                foreach (var fileName in FileNames(store))
                {
                    var name = Path.Combine(DIR, fileName);
                    using (var stream = new IsolatedStorageFileStream(name, FileMode.Open, FileAccess.Read, store))
                        files.Add(new IsolatedStorageReportFile(name, (ErrorReport) new BinaryFormatter().Deserialize(stream)));
                }
            return files;
        }

        public void StoreReport(ErrorReport report)
        {
            // The name comes from ReportId, so storing the same report twice overwrites its one
            // file.
            Write(Path.Combine(DIR, report.ReportId + ".report"), report);
        }

        public void SaveModifiedReport(IReportFile reportFile)
        {
            // Name already holds the folder path; FileMode.Create truncates the old file, so edits
            // such as Confirmed replace its content entirely.
            Write(reportFile.Name, reportFile.Report);
        }

        private static void Write(string name, ErrorReport report)
        {
            using (var store = OpenStore())
            using (var stream = new IsolatedStorageFileStream(name, FileMode.Create, FileAccess.Write, store))
                new BinaryFormatter().Serialize(stream, report);
        }

        public void DeleteReport(IReportFile report)
        {
            using (var store = OpenStore())
                store.DeleteFile(report.Name);
        }

        public void ClearStore()
        {
            // Deletes only files matching the report pattern; the folder itself stays.
            using (var store = OpenStore())
                foreach (var fileName in FileNames(store))
                    store.DeleteFile(Path.Combine(DIR, fileName));
        }
    }
}
