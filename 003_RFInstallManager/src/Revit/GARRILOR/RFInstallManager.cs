/*
 * Revit loads this external application, and at startup it installs an add-in bundle for the
 * current user from resources embedded in this assembly. LoadRFTools first checks whether a
 * manifest already exists in the per-computer bundle folder or in the per-user addin folder, and
 * it stops if either is found. Otherwise it creates the per-user bundle folders and writes the
 * add-in DLLs, the help page and its assets, and then the manifest. Last, it uses FileRoutines to
 * record a flag in a settings file in the user's Documents folder.
 */
using System;
using System.IO;
using Autodesk.Revit.UI;
using Autodesk.Revit.Attributes;
using RFInstallManager.Properties;
using System.Windows.Forms;

namespace Revit.GARRILOR
{
   static class FileRoutines
    {
        public static void CreateOrUpdateIni()
        {
        }
        /// <summary>
        /// Each setting is one line of the form "[Name]=Value". For example, calling with parameter
        /// A and value "2" on a file holding "[X]=1" and "[A]=1" leaves "[X]=1" and "[A]=2". If the
        /// file is missing, it is created holding only that one line.
        /// </summary>
        public static void WriteorCreateValueAndIni(string IniFilePath, string ParameterName, string ValueToWrite)
        {

            //Need to replace with value if ini exits and value exists
            //Need to create value if ini exits and value Doesnt exist
            //Need to create value if ini does not exists
            System.Collections.Generic.List<string> ListOfLines = new System.Collections.Generic.List<string> { };
            string[] Lines;
            
            if (File.Exists(IniFilePath))
            {
                // should the file exist when this method is called, only add a new value, 
                // check if value already exists

                Lines = File.ReadAllLines(IniFilePath);
                ListOfLines.AddRange(Lines);
                Array.Clear(Lines, 0, Lines.Length);
                int i;
                int IndexOfParameterToFind;

              //Find parameter to replace      
              IndexOfParameterToFind = -1;
                // A line matches if "[Name]=" appears anywhere in it, not only at the start. Only
                // the first match is replaced, so any later duplicates stay as they are.
                for (i = 0; i <= ListOfLines.Count - 1; i++)
                {
                    if (ListOfLines[i].Contains("[" + ParameterName + "]="))
                    {
                        IndexOfParameterToFind = i;
                        break;
                    }
                }
                if (IndexOfParameterToFind == -1)
                {
                    // Inserting at index Count appends the new setting after all existing lines.
                    ListOfLines.Insert(ListOfLines.Count, "[" + ParameterName + "]=" + ValueToWrite);
                }
                else
                {
                    ListOfLines[IndexOfParameterToFind] = "[" + ParameterName + "]=" + ValueToWrite;
                }

                Lines = ListOfLines.ToArray();

                // The whole file is rewritten in UTF-16 (Encoding.Unicode), whatever encoding it
                // was read in.
                File.WriteAllLines(IniFilePath, Lines, System.Text.Encoding.Unicode);

            }
            else
            {
                ListOfLines.Add("[" + ParameterName + "]=" + ValueToWrite);
                Lines = ListOfLines.ToArray();

                File.WriteAllLines(IniFilePath, Lines, System.Text.Encoding.Unicode);

            }
         
        }
    }


    // Attributes for the Manager class
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    [Journaling(JournalingMode.NoCommandData)]

    public class RFInstallManager : IExternalApplication
    {



        /// <summary>
        /// This year is built into every folder and file name below, so the paths and the settings
        /// key all follow it.
        /// </summary>
        private const string VersionYear = "2017";


        /// <summary>
        /// These static fields are read once, when the type is first used, and the instance path
        /// fields below are built from them.
        /// </summary>
        private static string UserAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        private static string AppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        private static string MyDocsPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);


       /// <summary>
       /// Each of these paths ends in a backslash, so file and folder names are appended to it
       /// directly.
       /// </summary>
       private string PerUserAddinFolder = UserAppDataPath 
             + @"\Autodesk\Revit\Addins\"+ VersionYear +@"\";
        private string PerUserInstallFolder = UserAppDataPath
             + @"\Autodesk\Revit\Addins\" + VersionYear + @"\ZenvarexToolsForRevit" + VersionYear + @".bundle" + @"\";

        /// <summary>
        /// This is the Contents folder of a bundle installed for all users; a manifest found here
        /// also stops the per-user install.
        /// </summary>
        private string PerComputerInstallFolder = AppDataPath
             + @"\Autodesk\ApplicationPlugins\ZenvarexToolsForRevit" + VersionYear 
             +".bundle" + @"\Contents\";


        /// <summary>
        /// Exceptions thrown by the existence checks in LoadRFTools reach this handler, which shows
        /// them and reports Failed to Revit. Exceptions inside its install block are caught there,
        /// so startup still returns Succeeded.
        /// </summary>
        public Result OnStartup(UIControlledApplication application)
        {
            try
            {

                LoadRFTools(application);

                return Result.Succeeded;
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString(), "Error In RF Tools Loader");
                return Result.Failed;
            }
        }
       
        
        /// <summary>
        /// Nothing is held open at shutdown, so there is nothing to release.
        /// </summary>
        public Result OnShutdown(UIControlledApplication application)
        {
            return Result.Succeeded;
        }

       
     

        /// <summary>
        /// Both checks must be false for the install to run. The manifest is written last, so a
        /// start that finds it skips all the work below.
        /// </summary>
        private void LoadRFTools(UIControlledApplication application)
        {
            //This subroutines Writes the needed dll and config files to the appropriate places of the
            //addins folder so we can access them:)

            if (File.Exists(PerComputerInstallFolder + "ZenvarexToolsForRevit" + VersionYear + ".addin")
                || File.Exists(PerUserAddinFolder + "ZenvarexToolsForRevit" + VersionYear + ".addin"))
                return;

            try
            {               
           
            string InstallDirectory = PerUserInstallFolder;
            // CreateDirectory also creates any missing parent folders and does nothing if the
            // folder exists. The second call therefore also creates Contents and Contents\Help.
            Directory.CreateDirectory(InstallDirectory);
            Directory.CreateDirectory(InstallDirectory + @"Contents\Help\Resources");
            

            // WriteAllBytes replaces any existing file, so a retried install overwrites partial
            // files left by an earlier one.
            File.WriteAllBytes(InstallDirectory+@"Contents\"+VersionYear+"AddIns.dll", Resources._2017AddIns);
            File.WriteAllBytes(InstallDirectory + @"Contents\" + VersionYear + "Bridge.dll", Resources._2017Bridge);
            File.WriteAllBytes(InstallDirectory + @"Contents\" + VersionYear + "FormGraph.dll", Resources._2017FormGraph);
            File.WriteAllBytes(InstallDirectory + @"Contents\" + VersionYear + "ParameterXfmr.dll", Resources._2017ParameterXfmr);
            File.WriteAllBytes(InstallDirectory + @"Contents\" + VersionYear + "Ribbon.dll", Resources._2017Ribbon);

            File.WriteAllText(InstallDirectory + @"Contents\Help\ZenvarexToolsForRevit" + VersionYear + "Help.htm", Resources.ZenvarexToolsForRevit2017Help);
            File.WriteAllText(InstallDirectory + @"Contents\Help\Resources\" + @"appstore-combined.min.css", Resources.appstore_combined_min);
            // Embedded images come back as image objects, so each is saved to disk and then
            // disposed by the using block.
            using (var picture = Resources.mqdefault_1_) picture.Save(InstallDirectory + @"Contents\Help\Resources\" + @"mqdefault(1).jpg");

            File.WriteAllBytes(InstallDirectory + @"Contents\Help\Resources\" + @"ZenvarexToolsForRevitUserGuide.pdf", Resources.ZenvarexToolsForRevitUserGuide);

            using (var picture = Resources.mqdefault_2_) picture.Save(InstallDirectory + @"Contents\Help\Resources\" + @"mqdefault(2).jpg");
            using (var picture = Resources.mqdefault) picture.Save(InstallDirectory + @"Contents\Help\Resources\" + @"mqdefault.jpg");
            using (var picture = Resources.resized_5a683c65_cade_40b7_b128_a94a48d22d7d_) picture.Save(InstallDirectory + @"Contents\Help\Resources\" + @"resized_5a683c65-cade-40b7-b128-a94a48d22d7d_.png");
            File.WriteAllBytes(InstallDirectory+ @"Contents\Help\Resources\" + @"RFT.ico", Resources.RFTico);
            using (var picture = Resources.ZenvaRexLogo_256) picture.Save(InstallDirectory + @"Contents\Help\Resources\" + @"ZenvaRexLogo 256.png");

            // The manifest goes straight into the version's addin folder, not inside the bundle;
            // this is the file the check at the top of this method looks for. It is written after
            // the bundle's files, so an install that fails on the way is tried again at the next start.
            File.WriteAllBytes(PerUserAddinFolder+"ZenvarexToolsForRevit"+VersionYear+".addin", Resources.ZenvarexToolsForRevit2017);
                // The Documents folder is looked up again here, and settings are kept in a
                // "RFTools Files" subfolder of it.
                string MyDocsFolder = null;
                MyDocsFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);

                string RFToolsDirectory = null;
                RFToolsDirectory = MyDocsFolder + @"\RFTools Files\";
                Directory.CreateDirectory(RFToolsDirectory);

                // This records "[CreatedByInstallManager2017]=True", updating the line if the key
                // is already there.
                FileRoutines.WriteorCreateValueAndIni(RFToolsDirectory + @"RFSettings.ini", "CreatedByInstallManager" + VersionYear, "True");
            }
            catch (Exception ex)
            {
                // Only the message is shown. Files written before the failure remain, and since no
                // manifest was written, the next start tries the install again.
                MessageBox.Show(ex.Message);
            }

        }




    }

}
