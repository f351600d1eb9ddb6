// A report read from IsolatedStorageReportStore, with its file name in the store.
namespace crashreporting
{
    internal class IsolatedStorageReportFile : IReportFile
    {
        public IsolatedStorageReportFile(string name, ErrorReport report)
        {
            Name = name;
            Report = report;
        }

        public ErrorReport Report { get; private set; }

        public string Name { get; private set; }
    }
}
