/*
 * Ribbon command that makes sure the Updates folder under MyDocuments\RFTools Files exists, hands
 * that path to a new GARRILORRibbon's StartUpdater, and reports Succeeded once StartUpdater
 * returns.
 */
using System;
using System.IO;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace Revit.GARRILOR
{
//GET UPDATES BUTTON: RUNS THE UPDATER AS THE SHUTDOWN CHECK DOES AFTER YES
[Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
[Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
public class ManualUpdatesCheck : IExternalCommand
{
    public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
    {
        string foldpath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\RFTools Files\\Updates\\";
        // CreateDirectory does nothing if the folder is already there, so pressing the button
        // again is harmless. The test expects the updater to land in this folder.
        Directory.CreateDirectory(foldpath);
        new GARRILORRibbon().StartUpdater(foldpath);
        return Result.Succeeded;
    }
}
}
