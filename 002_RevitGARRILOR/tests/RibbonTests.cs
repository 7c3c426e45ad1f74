/*
 * xUnit tests of GARRILORRibbon and of the Get Updates command, run against the stub Revit API.
 * They work in the real home folders of the test process, so they create, overwrite and delete
 * files under MyDocuments and ApplicationData. The startup test plants the install-manager flag
 * and a per-user manifest, then checks that both are removed and no tab is built. The shutdown
 * test serves the web version list from a local HTTP listener, reached through the default proxy.
 * The Get Updates test runs the command in a separate Host process with its own HOME, and the last
 * two tests pin the ini read and write rules.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Windows.Forms;
using Autodesk.Revit.UI;
using Revit.GARRILOR;
using Xunit;

// The ribbon reads MyDocuments ($HOME) and ApplicationData ($HOME/.config): the tests share one home.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RibbonTests
{
public class RibbonTests
{
    /// <summary>
    /// Read once when the class loads, so every in-process test uses the HOME of the test process.
    /// GetUpdatesWritesTheUpdater passes a different HOME only to its child process.
    /// </summary>
    static readonly string Home = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
    static readonly string Updates = Path.Combine(Home, "RFTools Files", "Updates");

    static string TempDir()
    {
        // The "N" format gives 32 hex digits with no dashes, so each call yields a fresh folder
        // and tests do not see one another's files.
        string dir = Path.Combine(Home, "ribbontests-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        return dir;
    }

    // Job 1: with no install manager manifest and the flag set, the start removes the settings and the user's manifest.
    [Fact]
    public void StartWithInstallManagerRemovedDeletesSettingsAndUserManifest()
    {
        string settings = Path.Combine(Home, "RFTools Files", "RFSettings.ini");
        string addinDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "Revit", "Addins", "2017");
        string userAddin = Path.Combine(addinDir, "ZenvarexToolsForRevit2017.addin");
        Directory.CreateDirectory(Path.GetDirectoryName(settings));
        Directory.CreateDirectory(addinDir);
        // Writing through the ribbon's own writer gives the line
        // "[CreatedByInstallManager2017]=True". RFInstallManager writes the same form, as
        // InstallManagerTests checks.
        GARRILORRibbon.WriteorCreateValueAndIni(settings, "CreatedByInstallManager2017", "True");
        File.WriteAllText(userAddin, "<RevitAddIns />");

        var app = new UIControlledApplication("2017");
        Assert.Equal(Result.Succeeded, new GARRILORRibbon().OnStartup(app));
        Assert.False(File.Exists(settings));
        Assert.False(File.Exists(userAddin));
        // The stub application records every tab it creates, so an empty list shows the start
        // built no ribbon.
        Assert.Empty(app.Tabs);
    }

    // Job 3: the local ini is created at 1.0.0 and the web (a 127.0.0.1 proxy) answers the same versions: nothing is asked.
    [Fact]
    public void ShutdownWithEqualLocalAndWebVersionsAsksNothing()
    {
        // Removing the Updates folder means no Updates2017.ini exists beforehand, so the 1.0.0
        // values read back at the end can only come from a newly created file.
        if (Directory.Exists(Updates)) Directory.Delete(Updates, true);
        // Port 0 lets the operating system pick a free port, which is read back from LocalEndpoint
        // when the proxy is set.
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        string requested = null;
        var server = new System.Threading.Thread(() =>
        {
            // Serves exactly one connection. It keeps the request line (sent through a proxy, it
            // carries the full URL, which the final Contains check searches), skips headers up to
            // the blank line, and answers with a fixed body.
            using (TcpClient client = listener.AcceptTcpClient())
            using (NetworkStream stream = client.GetStream())
            {
                var reader = new StreamReader(stream, Encoding.ASCII);
                requested = reader.ReadLine();
                while (!string.IsNullOrEmpty(reader.ReadLine())) { }
                string body = "[2017ParameterXfmr]=1.0.0\r\n[2017AddIns]=1.0.0\r\n[2017Bridge]=1.0.0\r\n[2017FormGraph]=1.0.0\r\n[2017Ribbon]=1.0.0\r\n";
                // body.Length counts chars, which equals the byte count here because the body is
                // pure ASCII.
                byte[] reply = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n" + body);
                stream.Write(reply, 0, reply.Length);
            }
        });
        server.Start();
        IWebProxy before = WebRequest.DefaultWebProxy;
        // DefaultWebProxy is process-wide, so requests that use it reach the local listener
        // whatever host they name. The finally block restores the old proxy.
        WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", ((IPEndPoint)listener.LocalEndpoint).Port);
        bool asked = false;
        // Should the question come up after all, answer it so the run goes on.
        var watchdog = new System.Threading.Timer(_ =>
        {
            try { foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) { asked = true; f.Invoke((MethodInvoker)f.Close); } } catch (Exception) { }
        }, null, 3000, 1000);
        Result result;
        // The finally block runs even if OnShutdown throws, so the timer, the proxy and the
        // listener are always cleaned up.
        try { result = new GARRILORRibbon().OnShutdown(new UIControlledApplication("2017")); }
        finally { watchdog.Dispose(); WebRequest.DefaultWebProxy = before; listener.Stop(); }

        Assert.Equal(Result.Succeeded, result);
        Assert.False(asked);
        Assert.Contains("WebUpdates2017.ini", requested);
        string ini = Path.Combine(Updates, "Updates2017.ini");
        // Keys are stored with the year prefix, so each of the five names is read back as "2017"
        // plus the name.
        foreach (string key in new[] { "ParameterXfmr", "AddIns", "Bridge", "FormGraph", "Ribbon" })
            Assert.Equal("1.0.0", GARRILORRibbon.ReadValueFromIni("2017" + key, ini));
    }

    // Job 5, from the host program: Get Updates writes the embedded updater into MyDocuments\RFTools Files\Updates.
    // The home's path holds "C:" as the documents folder on the system drive does.
    [Fact]
    public void GetUpdatesWritesTheUpdater()
    {
        string home = Path.Combine(TempDir(), "C:", "home");
        Directory.CreateDirectory(home);
        string bin = AppDomain.CurrentDomain.BaseDirectory;
        // Climbs five levels from the test's bin folder to the Host build output, so the test
        // depends on that folder layout and on Host having been built.
        string hostExe = Path.GetFullPath(Path.Combine(bin, "../../../../../stubs/Host/bin/Debug/net48/Host.exe"));
        // The quotes keep paths with spaces as single arguments. With two arguments, Host runs a
        // command instead of loading a manifest.
        var info = new ProcessStartInfo("mono", "\"" + hostExe + "\" \"" + Path.Combine(bin, "2017Ribbon.dll") + "\" Revit.GARRILOR.ManualUpdatesCheck");
        info.UseShellExecute = false;
        info.RedirectStandardOutput = true;
        info.EnvironmentVariables["HOME"] = home;
        // MONO_IOMAP=all has Mono map backslashes and letter case in paths, which matters because
        // the command builds its folder path with backslashes.
        info.EnvironmentVariables["MONO_IOMAP"] = "all";
        string output;
        using (Process host = Process.Start(info))
        {
            // The first line is the Execute line as long as the command itself prints nothing. The
            // 60 s wait keeps a hung host from stalling the run.
            output = host.StandardOutput.ReadLine();
            Assert.True(host.WaitForExit(60000));
        }
        Assert.Equal("Execute: Succeeded", output);
        string updater = Path.Combine(home, "RFTools Files", "Updates", "2017DaltaZa.exe");
        string built = Path.Combine(bin, "../../../../../001_DaltaZa/src/bin/Debug/net48/2017DaltaZa.exe");
        // A byte-for-byte match with the updater project's own build output shows the embedded
        // copy is written unchanged.
        Assert.Equal(File.ReadAllBytes(built), File.ReadAllBytes(updater));
    }

    [Fact]
    public void ReadValueFromIniTakesTheFirstKeyLineElseEmpty()
    {
        string ini = Path.Combine(TempDir(), "read.ini");
        // A missing file gives "" rather than an exception.
        Assert.Equal("", GARRILORRibbon.ReadValueFromIni("ToolBarName", ini));
        // "First" wins over the later duplicate. Asking for "Bridge" next to "[2017Bridge]" shows
        // the whole bracketed name must match, not just its end.
        File.WriteAllLines(ini, new[] { "[2017Bridge]=9", "[ToolBarName]=First", "[ToolBarName]=Second", "[toolbarname]=lower" });
        Assert.Equal("First", GARRILORRibbon.ReadValueFromIni("ToolBarName", ini));
        Assert.Equal("", GARRILORRibbon.ReadValueFromIni("Bridge", ini));
        Assert.Equal("", GARRILORRibbon.ReadValueFromIni("ShowButton_DraftXL", ini));
    }

    [Fact]
    public void WriteorCreateValueAndIniReplacesInPlaceAppendsAndCreates()
    {
        string ini = Path.Combine(TempDir(), "write.ini");
        // Returns true when it creates the file, and the new file holds just the one line.
        Assert.True(GARRILORRibbon.WriteorCreateValueAndIni(ini, "ToolBarName", "Tab"));
        Assert.Equal(new[] { "[ToolBarName]=Tab" }, File.ReadAllLines(ini));
        GARRILORRibbon.WriteorCreateValueAndIni(ini, "ShowButton_DraftXL", "False");
        GARRILORRibbon.WriteorCreateValueAndIni(ini, "ToolBarName", "Other");
        // The replaced key keeps its first position, and the new key is appended after it.
        Assert.Equal(new[] { "[ToolBarName]=Other", "[ShowButton_DraftXL]=False" }, File.ReadAllLines(ini));
        Assert.Equal("Other", GARRILORRibbon.ReadValueFromIni("ToolBarName", ini));
    }
}
}
