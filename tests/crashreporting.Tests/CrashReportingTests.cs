// Tests of the crash-report jobs that run without WPF: reports, web and disk destinations, the unsent store and its resend pass.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using crashreporting;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// All tests share static CrashReporter settings and one isolated store, which is why the assembly
/// attribute above turns off parallel runs.
/// </summary>
public class CrashReportingTests
{
    private static ErrorReport CaughtReport()
    {
        // Reset each time because the generator is static and another test may have swapped it.
        CrashReporter.ReportGenerator = new DefaultReportGenerator();
        // Thrown for real so the stack trace holds this method's name, which the first test looks
        // for.
        try { throw new InvalidOperationException("outer", new ArgumentException("root cause")); }
        catch (Exception e) { return CrashReporter.CreateReport(e); }
    }

    /// <summary>
    /// Installed as CrashReporter.UnsentReportsStore so reports that fail to send land in this
    /// emptied store.
    /// </summary>
    private static IsolatedStorageReportStore EmptyStore()
    {
        var store = new IsolatedStorageReportStore();
        store.ClearStore();
        CrashReporter.UnsentReportsStore = store;
        return store;
    }

    private static string TempDir() => Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());

    private static string Serve(string answer, Action<string> send)
    {
        // Port 0 lets the OS choose a free port; the probe is stopped so HttpListener can bind
        // that same port.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        var port = ((IPEndPoint) probe.LocalEndpoint).Port;
        probe.Stop();
        using (var listener = new HttpListener())
        {
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            var server = Task.Run(() =>
            {
                // Serves exactly one request and returns its content type, a newline, then the
                // body.
                var context = listener.GetContext();
                var request = context.Request.ContentType + "\n" + new StreamReader(context.Request.InputStream).ReadToEnd();
                var bytes = Encoding.UTF8.GetBytes(answer);
                context.Response.ContentType = "text/plain; charset=utf-8";
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
                return request;
            });
            send("http://127.0.0.1:" + port + "/report.php");
            // Result blocks until the server task has answered the single request made by send.
            return server.Result;
        }
    }

    private static bool ResendPass(IEnumerable<IReportFile> reports, IErrorReportDestination destination)
    {
        // The resend pass is a private nested type, reached by reflection: built from a list of
        // report files, ResentReports returns whether sending succeeded.
        var type = typeof(CrashReporter).GetNestedType("UnsentReportsHandlerThread", BindingFlags.NonPublic);
        var pass = Activator.CreateInstance(type, BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { reports.ToList() }, null);
        return (bool) type.GetMethod("ResentReports", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(pass, new object[] { destination });
    }

    [Fact]
    public void CaughtExceptionReportCarriesTheIdsThatWereSet()
    {
        CrashReporter.SetUserID("user-7");
        CrashReporter.SetOwnerID("owner-3");
        CrashReporter.SetProjectID("project-5");
        CrashReporter.SetProjectKey("key-9");
        CrashReporter.SetNrmapFileName("App_1.nrmap");
        CrashReporter.ExtraData["Build"] = "nightly";
        var report = CaughtReport();
        report.Comment = "while saving";
        report.EmailAddress = "user@mail.example";
        var text = report.GetFullReportText();
        foreach (var part in new[] { "user-7", "owner-3", "project-5", "key-9", "App_1.nrmap", "Build: nightly", "while saving",
                                     "user@mail.example", "InvalidOperationException: outer", "root cause", nameof(CaughtReport) })
            Assert.Contains(part, text);
        // The innermost exception's message comes last.
        Assert.Equal("root cause", report.ErrorMessages.Last());
    }

    [Fact]
    public void WebDestinationPostsTokenAndMessageAsFormData()
    {
        var report = CaughtReport();
        // The stub answers with OK followed by a newline.
        var request = Serve("OK\n", url => new WebReportDestination(url, "secret-token").SendReport(report));
        Assert.StartsWith("multipart/form-data; boundary=", request);
        Assert.Contains("name=\"token\"\r\n\r\nsecret-token\r\n", request);
        Assert.Contains("name=\"message\"\r\n\r\n" + report.GetFullReportText() + "\r\n", request);
    }

    [Fact]
    public void ReportTheServerRefusesIsKeptForRetry()
    {
        var store = EmptyStore();
        // The server's answer is an error line, so the report is expected to stay in the store,
        // confirmed, even though false was passed.
        Serve("ERROR: unknown token", url =>
        {
            CrashReporter.ReportDestination = new WebReportDestination(url, "wrong-token");
            try { throw new TimeoutException("server gone"); }
            catch (Exception e) { CrashReporter.ReportException(e, "failed", false); }
        });
        var kept = Assert.Single(store.EnumerateReports()).Report;
        Assert.True(kept.Confirmed);
        Assert.Contains("server gone", kept.GetFullReportText());
        store.ClearStore();
    }

    [Fact]
    public void DiskDestinationWritesEachReportToAFileOfItsOwn()
    {
        var dir = TempDir();
        var report = CaughtReport();
        var disk = new DiskReportDestination(dir);
        disk.SendReport(report);
        disk.SendReport(report);
        // File names have one-second resolution, so the second send of the same report is expected
        // to get a _1 suffix instead of overwriting.
        var name = Path.Combine(dir, report.Timestamp.ToString("'report_'yyyy-MM-dd_HH-mm-ss"));
        Assert.Equal(report.GetFullReportText(), File.ReadAllText(name + ".txt"));
        Assert.Equal(report.GetFullReportText(), File.ReadAllText(name + "_1.txt"));
        Directory.Delete(dir, true);
    }

    [Fact]
    public void StoredReportIsReadBackConfirmedAndResent()
    {
        var store = EmptyStore();
        var report = CaughtReport();
        report.Comment = "second try";
        store.StoreReport(report);
        // Read through a new instance to show the files outlive the object that wrote them.
        var file = Assert.Single(new IsolatedStorageReportStore().EnumerateReports());
        file.Report.Confirmed = true;
        store.SaveModifiedReport(file);
        var dir = TempDir();
        // A pass that succeeds is expected to write the report to disk and then empty the store.
        Assert.True(ResendPass(store.EnumerateReports(), new DiskReportDestination(dir)));
        Assert.Equal(report.GetFullReportText(), File.ReadAllText(Assert.Single(Directory.GetFiles(dir))));
        Assert.False(store.HasReports);
        Directory.Delete(dir, true);
    }

    [Fact]
    public void FailedResendPassKeepsOnlyTheNewestHundredReports()
    {
        var store = EmptyStore();
        var start = new DateTime(2020, 1, 1);
        // 102 reports, minutes 0 to 101, stored newest first so the order they were written does
        // not match their age.
        for (var i = 101; i >= 0; i--)
            store.StoreReport(new ErrorReport("report " + i, start.AddMinutes(i), new Exception("e"), true));
        // GetTempFileName creates a file, so using its path as a folder makes every send fail.
        var unwritable = new DiskReportDestination(Path.GetTempFileName());
        Assert.False(ResendPass(store.EnumerateReports(), unwritable));
        var left = store.EnumerateReports().Select(f => f.Report.Timestamp).ToList();
        Assert.Equal(100, left.Count);
        // 102 minus the two oldest (minutes 0 and 1) leaves 100, the oldest at minute 2.
        Assert.Equal(start.AddMinutes(2), left.Min());
        store.ClearStore();
    }
}
