/*
 * xUnit tests of RFInstallManager.OnStartup under the stub Revit API, each starting without the
 * per-user add-in folder or the settings folder. They check that a first start copies the bundle
 * files, writes a manifest whose Assembly path resolves to the copied 2017Ribbon.dll, and sets the
 * install flag. A flag already in the settings is changed in place among the other lines. An
 * existing per-user manifest makes the start write nothing at all.
 */
using System;
using System.IO;
using System.Xml;
using Autodesk.Revit.UI;
using Xunit;

// The tests share HOME (a temp folder in the test run): one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class InstallManagerTests
{
    // Under Mono: ApplicationData is $HOME/.config, Personal is $HOME.
    static readonly string AddinFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "Revit", "Addins", "2017");
    static readonly string Manifest = Path.Combine(AddinFolder, "ZenvarexToolsForRevit2017.addin");
    static readonly string Contents = Path.Combine(AddinFolder, "ZenvarexToolsForRevit2017.bundle", "Contents");
    static readonly string SettingsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "RFTools Files");
    static readonly string Settings = Path.Combine(SettingsFolder, "RFSettings.ini");

    /// <summary>
    /// xUnit builds a new instance for every test, so this wipe runs before each one. It deletes
    /// real folders under the HOME of the test process.
    /// </summary>
    public InstallManagerTests()
    {
        if (Directory.Exists(AddinFolder)) Directory.Delete(AddinFolder, true);
        if (Directory.Exists(SettingsFolder)) Directory.Delete(SettingsFolder, true);
    }

    static Result Start()
    {
        return new Revit.GARRILOR.RFInstallManager().OnStartup(new UIControlledApplication("2017"));
    }

    [Fact]
    public void FirstStartInstallsTheBundleAndSetsTheFlag()
    {
        Assert.Equal(Result.Succeeded, Start());

        // The five pictures are left out: under Mono, Image.Save hands its backslash path to
        // native code, out of MONO_IOMAP's reach, so they do not land in Help/Resources here.
        string[] files =
        {
            "2017AddIns.dll", "2017Bridge.dll", "2017FormGraph.dll", "2017ParameterXfmr.dll", "2017Ribbon.dll",
            "Help/ZenvarexToolsForRevit2017Help.htm", "Help/Resources/appstore-combined.min.css",
            "Help/Resources/ZenvarexToolsForRevitUserGuide.pdf", "Help/Resources/RFT.ico",
        };
        foreach (string f in files)
            Assert.True(new FileInfo(Path.Combine(Contents, f)).Length > 0, f);

        var doc = new XmlDocument();
        doc.Load(Manifest);
        var addIn = (XmlElement)doc.SelectSingleNode("/RevitAddIns/AddIn");
        Assert.Equal("Application", addIn.GetAttribute("Type"));
        Assert.Equal("Revit.GARRILOR.GARRILORRibbon", addIn["FullClassName"].InnerText);
        // The manifest holds a relative path with backslashes. Turning them into slashes and
        // resolving from the add-in folder must land exactly on the copied dll.
        string ribbon = Path.Combine(AddinFolder, addIn["Assembly"].InnerText.Replace('\\', '/'));
        Assert.Equal(Path.Combine(Contents, "2017Ribbon.dll"), Path.GetFullPath(ribbon));

        // When no settings existed, the file holds the flag line and nothing else.
        Assert.Equal(new[] { "[CreatedByInstallManager2017]=True" }, File.ReadAllLines(Settings));
    }

    [Fact]
    public void StartOverExistingSettingsKeepsTheirLinesAndSetsTheFlagInPlace()
    {
        Directory.CreateDirectory(SettingsFolder);
        File.WriteAllLines(Settings, new[] { "[ToolBarName]=Mine", "[CreatedByInstallManager2017]=False", "[ShowPRP]=True" });

        Assert.Equal(Result.Succeeded, Start());

        Assert.Equal(new[] { "[ToolBarName]=Mine", "[CreatedByInstallManager2017]=True", "[ShowPRP]=True" }, File.ReadAllLines(Settings));
    }

    [Fact]
    public void StartWithThePerUserManifestPresentWritesNothing()
    {
        Directory.CreateDirectory(AddinFolder);
        File.WriteAllText(Manifest, "<RevitAddIns />");

        Assert.Equal(Result.Succeeded, Start());

        // Only the manifest may be there, which shows no bundle folder was created.
        Assert.Equal(new[] { Manifest }, Directory.GetFileSystemEntries(AddinFolder));
        Assert.Equal("<RevitAddIns />", File.ReadAllText(Manifest));
        // The settings folder is still absent, so the flag was not written either.
        Assert.False(Directory.Exists(SettingsFolder));
    }
}
