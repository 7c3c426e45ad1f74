// Stand-in of the CAD host program (Revit 2017), which is not rebuilt here. It does the host's
// part and no more:
//   Host.exe MANIFEST.addin            creates each Application add-in of the manifest, calls
//                                      OnStartup, prints the ribbon it built and the Result,
//                                      then, as the host closes, OnShutdown.
//   Host.exe ASSEMBLY.dll FULLCLASSNAME creates that command (what a pressed button holds),
//                                      calls Execute, prints the Result and message.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

static class Host
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length == 1) return LoadManifest(args[0]);
        if (args.Length == 2) return RunCommand(args[0], args[1]);
        Console.Error.WriteLine("usage: Host.exe MANIFEST.addin | Host.exe ASSEMBLY.dll FULLCLASSNAME");
        return 2;
    }

    static int LoadManifest(string manifestPath)
    {
        var doc = new XmlDocument();
        doc.Load(manifestPath);
        string folder = Path.GetDirectoryName(Path.GetFullPath(manifestPath));
        var started = new List<(IExternalApplication, UIControlledApplication)>();
        foreach (XmlElement addIn in doc.SelectNodes("/RevitAddIns/AddIn"))
        {
            if (addIn.GetAttribute("Type") != "Application") continue;
            string assembly = addIn["Assembly"].InnerText.Trim();
            string className = addIn["FullClassName"].InnerText.Trim();
            if (!Path.IsPathRooted(assembly)) assembly = Path.Combine(folder, assembly.Replace('\\', Path.DirectorySeparatorChar));
            Console.WriteLine("Add-in: " + className + " from " + assembly);
            var app = (IExternalApplication)Assembly.LoadFrom(assembly).CreateInstance(className);
            // Each add-in gets its own UIControlledApplication here, so tabs created by one add-in
            // are not seen by the next one's CreateRibbonTab check. In Revit all add-ins share one
            // ribbon, and a tab name already taken makes CreateRibbonTab throw.
            var uiApp = new UIControlledApplication("2017");
            Result result = app.OnStartup(uiApp);
            PrintRibbon(uiApp);
            Console.WriteLine("OnStartup: " + result);
            started.Add((app, uiApp));
        }
        foreach (var (app, uiApp) in started)
            Console.WriteLine("OnShutdown: " + app.OnShutdown(uiApp));
        return 0;
    }

    static void PrintRibbon(UIControlledApplication uiApp)
    {
        foreach (string tab in uiApp.Tabs) Console.WriteLine("Tab: " + tab);
        foreach (RibbonPanel panel in uiApp.Panels)
        {
            Console.WriteLine("  Panel: " + panel.TabName + " / " + panel.Name);
            foreach (RibbonItem item in panel.Items) PrintItem(item, "    ");
        }
    }

    static void PrintItem(RibbonItem item, string indent)
    {
        string text = item.ItemText.Replace("\n", " ");
        if (item is PushButton push)
            Console.WriteLine(indent + "Button: " + text + " -> " + push.AssemblyName + " : " + push.ClassName);
        else if (item is PulldownButton pulldown)
        {
            Console.WriteLine(indent + "Pulldown: " + text);
            foreach (PushButton sub in pulldown.Items) PrintItem(sub, indent + "  ");
        }
    }

    static int RunCommand(string assemblyPath, string className)
    {
        var command = (IExternalCommand)Assembly.LoadFrom(Path.GetFullPath(assemblyPath)).CreateInstance(className);
        if (command == null)
        {
            Console.WriteLine("No class " + className + " in " + assemblyPath);
            return 1;
        }
        string message = "";
        Result result = command.Execute(new ExternalCommandData(), ref message, new ElementSet());
        Console.WriteLine("Execute: " + result + (string.IsNullOrEmpty(message) ? "" : " (" + message + ")"));
        return 0;
    }
}
