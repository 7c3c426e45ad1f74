using System;
using System.Collections.Generic;
using System.IO;

namespace Revit.GARRILOR
{
public static class FileRoutines
{
    //WRITES A NEW UPDATE FILE HOLDING THE VERSIONS ASSUMED WHEN IT IS MISSING
    public static void CreateNewUpdateIni()
    {
        string VersionYear = "2017";
        string filepath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\RFTools Files\\Updates\\Updates" + VersionYear + ".ini";
        List<string> filelineslist = new List<string>();
        filelineslist.Add("[" + VersionYear + "ParameterXfmr]=1.0.0");
        filelineslist.Add("[" + VersionYear + "AddIns]=1.0.0");
        filelineslist.Add("[" + VersionYear + "Bridge]=1.0.0");
        filelineslist.Add("[" + VersionYear + "FormGraph]=1.0.0");
        filelineslist.Add("[" + VersionYear + "Ribbon]=1.0.0");
        File.WriteAllLines(filepath, filelineslist, System.Text.Encoding.Unicode);
    }

    //TRUE WHEN THE WEB VERSION IS NEWER, COMPARED PART BY PART AS NUMBERS (1.0.10 IS NEWER THAN 1.0.9); TEXT THAT IS NO VERSION COMPARES AS TEXT
    public static bool IsNewerVersion(string webversion, string localversion)
    {
        Version web, local;
        if (Version.TryParse(webversion, out web) && Version.TryParse(localversion, out local)) return web > local;
        return webversion.CompareTo(localversion) > 0;
    }
}
}
