/*
 * Builds a Revit ribbon tab at startup and checks for tool updates at shutdown. Revit calls
 * OnStartup, which either clears the per-user settings (when a marker says an installer created
 * them and that installer's add-in file is gone) or calls CreateGARRILORRibbon. That method reads
 * "[Key]=Value" lines from a settings INI to choose the tab name and which buttons and panels
 * appear, and points most buttons at a command library that an updated copy may replace.
 * OnShutdown takes one of two routes: CheckRibbonUpdates, which compares file times against a
 * network share and starts an updater executable, or a comparison of version strings from a local
 * and a downloaded INI that can start StartUpdater. The VersionYear field and the static folder
 * paths are shared by all of these and go into every file name and INI key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using System.IO;
using System.Windows.Media.Imaging;
using Autodesk.Revit.UI;
using Properties = Ribbon.Properties;

namespace Revit.GARRILOR
{
/// <summary>
/// The add-in entry class. Revit calls OnStartup once when it loads the add-in and OnShutdown when
/// it closes. Both return Succeeded unless OnStartup catches an exception, so one Revit session
/// runs at most one ribbon build and one update check.
/// </summary>
[Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
[Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
[Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)]
public class GARRILORRibbon : Autodesk.Revit.UI.IExternalApplication
{
    /// <summary>
    /// Goes into every file name, INI key and updater folder name, and is compared for exact
    /// equality with Revit's reported version number before the ribbon is built. It must therefore
    /// be a string in the same form Revit reports, or the ribbon is skipped with a message.
    /// </summary>
    string VersionYear = "2017"; //CHANGE FOR YEAR OF REVIT VERSION

    /// <summary>
    /// Win32 call that returns the handle of the window currently in the foreground. The handle can
    /// be zero when no window has focus.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("user32.dll")]
    static extern IntPtr GetForegroundWindow();

    /// <summary>
    /// Win32 call that copies up to count minus one characters of a window's title into the buffer,
    /// adds a terminator, and returns the number of characters copied. It returns zero when the
    /// title is empty or the call fails.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("user32.dll")]
    static extern Int32 GetWindowText(IntPtr hWnd,
     System.Text.StringBuilder text, int count);

    /// <summary>
    /// Gets the title of the foreground window through the two Win32 calls above. It returns null
    /// rather than an empty string when no title can be read.
    /// </summary>
    String GetActiveWindowTitle()
    {
        // Buffer size in characters. A title longer than 255 characters comes back cut to 255,
        // because one slot is kept for the terminator.
        const int nChar = 256;
        IntPtr handle = IntPtr.Zero;
        System.Text.StringBuilder text = new System.Text.StringBuilder(nChar);
        handle = GetForegroundWindow();

        // A zero return covers both an empty title and a failed call (for example a zero handle),
        // and both end in null.
        if (GetWindowText(handle, text, nChar) > 0)
        {
            return text.ToString();
        }
        return null;
    }

    /// <summary>
    /// Chooses between resetting the user's settings and building the ribbon. It never does both in
    /// one session. Any exception is shown in a message box and turned into Result.Failed.
    /// </summary>
    public Result OnStartup(UIControlledApplication application)
    {
        try
        {
            // Path of the add-in manifest under the all-users application data folder. If this
            // file exists, the reset below is skipped and the ribbon is built.
            string ADDINFilename = AppDataPath + "\\Autodesk\\ApplicationPlugins\\ZenvaRexToolsInstallManager" + VersionYear + ".bundle\\ZenvaRexToolsInstallManager" + VersionYear + ".addin";
            // Per-user settings INI in the Documents folder, the same file that
            // CreateGARRILORRibbon reads. ReadValueFromIni returns an empty string when the file
            // is missing, so a missing INI never equals "True" and leads to the ribbon build.
            string INIFileName = MyDocsPath + "\\RFTools Files\\RFSettings.ini";
            //Reset Ini only if the Install Manager was removed - allows people to keep Ini/Ribbon after running install manager
            if (File.Exists(ADDINFilename) == false && ReadValueFromIni("CreatedByInstallManager" + VersionYear, INIFileName) == "True")
            {
                // The reset path deletes the settings INI and the per-user add-in manifest for
                // this Revit year. Errors here are swallowed, so a file that cannot be deleted is
                // left in place. No ribbon is created in this session in either case.
                try
                {
                    File.Delete(INIFileName);
                    // Manifest under the roaming application data folder that Revit reads at
                    // startup. Once it is deleted, this add-in is not registered for the next
                    // session.
                    string UserAddinFilename = UserAppDataPath + "\\Autodesk\\Revit\\Addins\\" + VersionYear + "\\ZenvarexToolsForRevit" + VersionYear + ".addin";
                    File.Delete(UserAddinFilename);
                }
                catch (Exception)
                {
                }
            }
            else
            {
                // Reached when the install manager's manifest still exists, or when the settings
                // were not marked as created by it.
                CreateGARRILORRibbon(application);
            }
        }
        catch (Exception exception_rb)
        {
            // The whole exception text, stack trace included, is shown in a message box with the
            // caption "Ribbon".
            System.Windows.Forms.MessageBox.Show(exception_rb.ToString(), "Ribbon");
            // A failed startup result tells Revit the application did not start.
            return Autodesk.Revit.UI.Result.Failed;
        }
        // Also returned after the reset path, even though no ribbon was built.
        return Autodesk.Revit.UI.Result.Succeeded;
    }

    /// <summary>
    /// Runs the update check as Revit closes. It always reports success to Revit, even when the
    /// check finds nothing or a download fails.
    /// </summary>
    public Result OnShutdown(UIControlledApplication application)
    {
        // On a machine whose upper-cased domain name contains the fixed text, updates come from
        // file-time comparison against a network share; all other machines use the version-string
        // comparison below. The test is Contains, not equality, so any longer domain name that
        // includes that text also takes this branch.
        if (Environment.UserDomainName.ToUpper().Contains("GARNETRA2"))
        {
            CheckRibbonUpdates();
        }
        else
        {
            /////////RIBBON UPDATE COUNTER///////////////////////////////////////////////////////////////////////////////
            string userpath = null;
            // The user's Documents folder, which holds the local "Updates" INI and the downloaded
            // web INI.
            userpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);

            string localxfmrversion = null;
            string localaddinsversion = null;
            string localbridgeversion = null;
            string localformgraphversion = null;
            string localribbonversion = null;

            string webxfmrversion = null;
            string webaddinsversion = null;
            string webbridgeversion = null;
            string webformgraphversion = null;
            string webribbonversion = null;

            string foldpath = null;
            // The Updates folder path ends with a backslash, because file names are appended to it
            // directly.
            foldpath = userpath + "\\RFTools Files\\Updates\\";
            // CreateDirectory does nothing when the folder already exists. It makes sure the
            // download target and the updater executable have a folder to go into.
            System.IO.Directory.CreateDirectory(foldpath);

            string filepath = null;
            // The local INI stores the installed version of each component under keys formed as
            // VersionYear plus the component name.
            filepath = foldpath + "Updates" + VersionYear + ".ini";
            // Each of the five components is read under the same key scheme. A key that is absent
            // yields an empty string.
            if (System.IO.File.Exists(filepath) == true)
            {
                 localxfmrversion = ReadValueFromIni(VersionYear + "ParameterXfmr", filepath);
                 localaddinsversion = ReadValueFromIni(VersionYear + "AddIns", filepath);
                 localbridgeversion = ReadValueFromIni(VersionYear + "Bridge", filepath);
                 localformgraphversion = ReadValueFromIni(VersionYear + "FormGraph", filepath);
                 localribbonversion = ReadValueFromIni(VersionYear + "Ribbon", filepath);
            }
            else
            {
                // FileRoutines.CreateNewUpdateIni is expected to create the local version file,
                // and the values are then read from the same path. If the file still does not
                // exist afterwards, every local version is an empty string.
                FileRoutines.CreateNewUpdateIni();
                localxfmrversion = ReadValueFromIni(VersionYear + "ParameterXfmr", filepath);
                localaddinsversion = ReadValueFromIni(VersionYear + "AddIns", filepath);
                localbridgeversion = ReadValueFromIni(VersionYear + "Bridge", filepath);
                localformgraphversion = ReadValueFromIni(VersionYear + "FormGraph", filepath);
                localribbonversion = ReadValueFromIni(VersionYear + "Ribbon", filepath);
            }

            string updatepath = null;
            // The downloaded copy goes to a separate file so that the local INI keeps the
            // installed versions for comparison.
            updatepath = userpath + "\\RFTools Files\\Updates\\" + "WebUpdates" + VersionYear + ".ini";

            // Download failures are swallowed. If a copy from an earlier session is still on disk,
            // the File.Exists test below reads that older copy instead.
            try
            {
                System.Net.WebClient s = new System.Net.WebClient();
                s.Proxy = System.Net.WebRequest.DefaultWebProxy;
                // Uses the system proxy with the logged-on user's credentials, so the download can
                // pass through an authenticating proxy.
                s.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials;
                // DownloadFile writes the web version list to updatepath. It throws on network
                // errors, which the empty catch absorbs.
                s.DownloadFile("http://www.toolupdates.example/projects/files/WebUpdates" + VersionYear + ".ini", updatepath);
            }
            catch (Exception)
            {
            }
            // The web versions are read with the same keys as the local ones, so each pair below
            // compares one component.
            if (File.Exists(updatepath) == true)
            {
                webxfmrversion = ReadValueFromIni(VersionYear + "ParameterXfmr", updatepath);
                webaddinsversion = ReadValueFromIni(VersionYear + "AddIns", updatepath);
                webbridgeversion = ReadValueFromIni(VersionYear + "Bridge", updatepath);
                webformgraphversion = ReadValueFromIni(VersionYear + "FormGraph", updatepath);
                webribbonversion = ReadValueFromIni(VersionYear + "Ribbon", updatepath);
            }
            else
            {
                // When no downloaded file exists at all, the web versions are taken from these
                // fixed strings, and the comparison below still runs against the local values.
                webxfmrversion = "1.0.2.04";
                webaddinsversion = "1.0.2.04";
                webbridgeversion = "1.0.2.02";
                webformgraphversion = "1.0.2.00";
                webribbonversion = "1.0.2.01";
            }

            string[] updatesneeded;
            updatesneeded = null;
            // The array starts with one null slot, and each detected update resizes it to count +
            // 1 before filling index count. For example, two updates give sizes 1 and then 2, with
            // entries at 0 and 1. With no updates the count stays 0, and that count alone decides
            // whether the prompt appears.
            Array.Resize(ref updatesneeded, 1);
            Int32 updatesneededcount = 0;

            //COMPARE VALUES
            if (FileRoutines.IsNewerVersion(webxfmrversion, localxfmrversion))
            {
                // The same resize, assign, increment pattern repeats for each component, so the
                // list keeps the order in which the components are checked.
                Array.Resize(ref updatesneeded, updatesneededcount + 1);
                updatesneeded[updatesneededcount] = VersionYear + "ParameterXfmr.dll";
                updatesneededcount = updatesneededcount + 1;
            }
            if (FileRoutines.IsNewerVersion(webaddinsversion, localaddinsversion))
            {
                Array.Resize(ref updatesneeded, updatesneededcount + 1);
                updatesneeded[updatesneededcount] = VersionYear + "AddIns.dll";
                updatesneededcount = updatesneededcount + 1;
            }
            if (FileRoutines.IsNewerVersion(webbridgeversion, localbridgeversion))
            {
                Array.Resize(ref updatesneeded, updatesneededcount + 1);
                updatesneeded[updatesneededcount] = VersionYear + "Bridge.dll";
                updatesneededcount = updatesneededcount + 1;
            }
            if (FileRoutines.IsNewerVersion(webformgraphversion, localformgraphversion))
            {
                Array.Resize(ref updatesneeded, updatesneededcount + 1);
                updatesneeded[updatesneededcount] = VersionYear + "FormGraph.dll";
                updatesneededcount = updatesneededcount + 1;
            }
            Boolean MakeRibbonUpdate = false;
            // The ribbon library is the last component checked. Its result is also kept in
            // MakeRibbonUpdate.
            if (FileRoutines.IsNewerVersion(webribbonversion, localribbonversion))
            {
                Array.Resize(ref updatesneeded, updatesneededcount + 1);
                updatesneeded[updatesneededcount] = VersionYear + "Ribbon.dll";
                updatesneededcount = updatesneededcount + 1;
                MakeRibbonUpdate = true;
            }

            //SHOW MESSAGEBOX IF UPDATES NEEDED
            if (updatesneededcount != 0)
            {
                // The prompt is shown once, however many components are out of date.
                const string message =
"An updated version of Zenvarex Tools for Revit is available.  Would you like to update now?";

                const string caption = "RF Tools Update";
                // Yes is the default button, so pressing Enter accepts the update.
                var result = System.Windows.Forms.MessageBox.Show(message, caption,
                                             System.Windows.Forms.MessageBoxButtons.YesNo,
                                             System.Windows.Forms.MessageBoxIcon.Question,
                                             System.Windows.Forms.MessageBoxDefaultButton.Button1);

                // Answering No ends the check without any change, and the question is asked again
                // at the next shutdown if versions still differ.
                if (result == System.Windows.Forms.DialogResult.Yes)
                {
                    // Passes the Updates folder, so the updater executable is written next to the
                    // version files when that is possible.
                    StartUpdater(foldpath);
                }
            }
        }
        /////////RIBBON UPDATE COUNTER///////////////////////////////////////////////////////////////////////////////
        return Autodesk.Revit.UI.Result.Succeeded;
    }

    //WRITES THE UPDATER AND STARTS IT (SHUTDOWN CHECK AND GET UPDATES BUTTON)
    internal void StartUpdater(string foldpath)
    {
                    // Writes the embedded updater executable to disk and starts it. When writing
                    // under the given folder fails, or the folder is not on the C: drive, it
                    // writes to a temporary folder on C: instead. Any failure that escapes the
                    // inner fallbacks is shown to the user as a message box, not thrown.
                    try
                    {
                        // Default target is the given folder plus VersionYear and the updater file
                        // name. Because foldpath already ends with a backslash, no separator is
                        // added here.
                        string sCurrentExePath = foldpath + VersionYear + "DaltaZa.exe";
                        
                        //ATTEMPT TO FIX ADMIN RIGHTS REV 9-6-17
                        if (sCurrentExePath.Contains("C:"))
                        {
                            try
                            {
                                // The bytes come from the embedded resource _2017DaltaZa, whatever
                                // the value of VersionYear. WriteAllBytes replaces any existing
                                // file at the path.
                                File.WriteAllBytes(sCurrentExePath, Properties.Resources._2017DaltaZa);
                            }
                            catch (Exception)
                            {
                                // If writing under the Documents folder fails, the executable goes
                                // to the temporary folder on C: instead. A failure here is not
                                // caught locally and reaches the outer message box.
                                Directory.CreateDirectory("C:\\Temp\\");
                                sCurrentExePath = "C:\\Temp\\" + VersionYear + "DaltaZa.exe";
                                File.WriteAllBytes(sCurrentExePath, Properties.Resources._2017DaltaZa);
                            }
                        }
                        else
                        {
                            // Paths without "C:" (for example a redirected Documents folder on
                            // another drive or a network share) always use the temporary folder on
                            // C:.
                            Directory.CreateDirectory("C:\\Temp\\");
                            sCurrentExePath = "C:\\Temp\\" + VersionYear + "DaltaZa.exe";
                            File.WriteAllBytes(sCurrentExePath, Properties.Resources._2017DaltaZa);
                        }

                        // MakeAdmin is false here, so the block below always runs.
                        Boolean MakeAdmin = false;
                        ProcessStartInfo processInfo = new ProcessStartInfo();
                        // Shell execution lets Windows apply the executable's own elevation
                        // request when it is started.
                        processInfo.UseShellExecute = true;
                        processInfo.FileName = sCurrentExePath;

                        if (MakeAdmin == false)
                        {
                            try
                            {
                                // Starts the updater and returns at once, without waiting for it
                                // to finish.
                                Process.Start(processInfo);
                            }
                            catch (Exception)
                            {
                                // On a start failure, one retry is made with an empty verb. A
                                // second failure goes to the outer catch and appears in a message
                                // box.
                                processInfo.Verb = "";
                                Process.Start(processInfo);
                            }
                        }
                    }
                    catch (Exception exception_up)
                    {
                        // Only the exception message is shown here, not the full text as in
                        // OnStartup.
                        System.Windows.Forms.MessageBox.Show(exception_up.Message, "RF Tools Update");
                    }
    }

    /// <summary>
    /// Builds the whole tab. It reads the settings INI (or the network INI it points to), creates
    /// up to three panels, and adds each button only when its ShowButton flag allows it. Most
    /// commands are loaded from the Bridge library found by rcLoc. The Get Updates button instead
    /// runs from this assembly.
    /// </summary>
    private void CreateGARRILORRibbon(UIControlledApplication application)
    {
        //CONTEXTUAL HELP FOR TOOLS
        string helpfilepath = GetType().Assembly.Location.Replace(VersionYear + "Ribbon.dll", "Help/ZenvarexToolsForRevit" + VersionYear + "Help.htm");
        // One help object, built from an HTML path beside this assembly, is shared by every button
        // that gets contextual help. The path is made by replacing the assembly's file name, so it
        // is only correct when the file is named VersionYear plus "Ribbon.dll".
        ContextualHelp mytoolhelp = new ContextualHelp(ContextualHelpType.Url, helpfilepath);

        //SUPPORTED CURRENT REVIT VERSIONS
        if (application.ControlledApplication.VersionNumber != VersionYear)
        {
            // On a version mismatch only this message appears. No tab or panel is created.
            System.Windows.Forms.MessageBox.Show("This version of Revit appears to be unsupported by this application.  Please contact the supplier if you feel you have received this in error.", "RFTools Version Exception");
        }
        else
        {
            // The flag is false here, so the tab name comes from the settings INI and the
            // updated-library lookup below runs.
            bool GarnetraGarrilor = false;
            // Set to true here. It controls contextual help on most buttons and also whether the
            // Settings panel exists at all.
            bool bShowContextualHelp = true;

            //NETWORK LOCATION DETECTION
            string userpath = null;
            userpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            string myiniPath = null;
            myiniPath = userpath + "\\RFTools Files\\";

            try
            {
                // Errors are ignored. If the folder cannot be created and does not exist, the INI
                // reads below return empty strings and every default applies.
                Directory.CreateDirectory(myiniPath);
            }
            catch (Exception)
            {
                // user can't write to c:\, giving up
            }

            // When UseNetworkSettings is "true" in any letter case, every later key is read from
            // the file named by NetworkSettingsFilePath instead. The local file is then used only
            // for that redirect.
            myiniPath = myiniPath + "RFSettings.ini";
            // ReadValueFromIni never returns null, so ToLower here and in the flag reads below
            // does not fail on a missing key or file.
            if (ReadValueFromIni("UseNetworkSettings", myiniPath).ToLower() == "true")
            {
                // If the key is missing, myiniPath becomes an empty string and the reads below
                // fall back to their defaults.
                myiniPath = ReadValueFromIni("NetworkSettingsFilePath", myiniPath);
            }

            string tabname = ReadValueFromIni("ToolBarName", myiniPath);
            // A missing or empty ToolBarName gives the default tab name "RF Tools".
            if (string.IsNullOrEmpty(tabname)) { tabname = "RF Tools"; }

            //CUSTOMIZE TOOLBAR OF AVAILABLE BUTTONS
            bool bShowPRP;
            // Each button is hidden only when its key reads "false" in any letter case. A missing
            // key, an empty value or any other text shows the button. For example, "False" hides
            // it, while "no" or a missing line shows it.
            if (ReadValueFromIni("ShowButton_ParameterTransformer", myiniPath).ToLower() == "false") { bShowPRP = false; } else { bShowPRP = true; }
            bool bShow3DSections;
            if (ReadValueFromIni("ShowButton_3DSections", myiniPath).ToLower() == "false") { bShow3DSections = false; } else { bShow3DSections = true; }
            bool bShowParamScheduler;
            if (ReadValueFromIni("ShowButton_ParameterScheduler", myiniPath).ToLower() == "false") { bShowParamScheduler = false; } else { bShowParamScheduler = true; }
            bool bShowProjectSetup;
            if (ReadValueFromIni("ShowButton_ProjectSetup", myiniPath).ToLower() == "false") { bShowProjectSetup = false; } else { bShowProjectSetup = true; }
            bool bShowParamLink;
            if (ReadValueFromIni("ShowButton_ParameterLinker", myiniPath).ToLower() == "false") { bShowParamLink = false; } else { bShowParamLink = true; }
            bool bShowDraftXL;
            if (ReadValueFromIni("ShowButton_DraftXL", myiniPath).ToLower() == "false") { bShowDraftXL = false; } else { bShowDraftXL = true; }
            bool bShowOpenProjectFolder;
            if (ReadValueFromIni("ShowButton_ProjectFolder", myiniPath).ToLower() == "false") { bShowOpenProjectFolder = false; } else { bShowOpenProjectFolder = true; }
            bool bShowRayCast;
            if (ReadValueFromIni("ShowButton_RayCastTools", myiniPath).ToLower() == "false") { bShowRayCast = false; } else { bShowRayCast = true; }
            bool bShowZoomSelection;
            if (ReadValueFromIni("ShowButton_ZoomSelection", myiniPath).ToLower() == "false") { bShowZoomSelection = false; } else { bShowZoomSelection = true; }
            bool bShowOpenCAD;
            if (ReadValueFromIni("ShowButton_OpenCADLink", myiniPath).ToLower() == "false") { bShowOpenCAD = false; } else { bShowOpenCAD = true; }
            bool bShowCircuiting;
            if (ReadValueFromIni("ShowButton_Circuiting", myiniPath).ToLower() == "false") { bShowCircuiting = false; } else { bShowCircuiting = true; }
            bool bShowFreeMove;
            if (ReadValueFromIni("ShowButton_FreeMove", myiniPath).ToLower() == "false") { bShowFreeMove = false; } else { bShowFreeMove = true; }
            bool bShowSpacezone;
            if (ReadValueFromIni("ShowButton_SpaceAndZoneTools", myiniPath).ToLower() == "false") { bShowSpacezone = false; } else { bShowSpacezone = true; }
            bool bShowTagLightFixture;
            if (ReadValueFromIni("ShowButton_TagLightFixture", myiniPath).ToLower() == "false") { bShowTagLightFixture = false; } else { bShowTagLightFixture = true; }
            bool bShowElecFixtCkt;
            if (ReadValueFromIni("ShowButton_ElecFixtCktTagger", myiniPath).ToLower() == "false") { bShowElecFixtCkt = false; } else { bShowElecFixtCkt = true; }
            bool bShowUpdates;
            if (ReadValueFromIni("ShowButton_GetUpdates", myiniPath).ToLower() == "false") { bShowUpdates = false; } else { bShowUpdates = true; }
            bool bShowLicense;
            if (ReadValueFromIni("ShowButton_Licensing", myiniPath).ToLower() == "false") { bShowLicense = false; } else { bShowLicense = true; }


            //DLL CHANGE STATEMENTS
            string rcLoc = GetType().Assembly.Location;
            // By default the commands come from the Bridge library beside this assembly, found by
            // swapping the file name in this assembly's path.
            rcLoc = rcLoc.Replace(VersionYear + "Ribbon.dll", VersionYear + "Bridge.dll");

            string mytoolname = null;
            //if garnetra
            if (GarnetraGarrilor)
            {
                mytoolname = "GARNETRA";
            }
            else
            {
                // The tab and every panel below are created under this name, so an INI name that
                // clashes with an existing tab makes CreateRibbonTab throw, and OnStartup reports
                // the failure.
                mytoolname = tabname;

                //LIVE UPDATE CHECK PROPER UPDATES LIBRARY//
                userpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                string mylibrarypath = null;
                // The first choice is an updated Bridge library in the user's Updates folder. It
                // replaces the default path only if that file exists at startup.
                mylibrarypath = userpath + "\\RFTools Files\\Updates\\" + VersionYear + "UpdatedLibraries\\" + VersionYear + "Bridge.dll";
                if (File.Exists(mylibrarypath) == true)
                {
                    // From here on, every button that uses rcLoc loads its command class from the
                    // updated library.
                    rcLoc = mylibrarypath;
                }
                else
                {
                    // The second choice is the updated library in a fixed folder on C:. The
                    // default path is kept when neither updated copy exists.
                    if (File.Exists("C:\\RFTools\\" + VersionYear + "UpdatedLibraries\\" + VersionYear + "Bridge.dll") == true)
                    {
                        mylibrarypath = "C:\\RFTools\\" + VersionYear + "UpdatedLibraries\\" + VersionYear + "Bridge.dll";
                        rcLoc = mylibrarypath;
                    }
                }
                //LIVE UPDATE CHECK PROPER UPDATES LIBRARY//
            }

            //////////////RIBBON SHOW APPROPRIATE TOOLBARS FOR GARNETRA AND RANDOMS///////////////////////
            application.CreateRibbonTab(mytoolname);

            /////////////ZENVAREX SHOW FOR EVERYONE
            string PrpPnlTxt = "Shared Tools";
            // The panel is created only when at least one of its buttons is shown. Each block
            // below that adds to it is guarded by one of the ten flags in this test, so a button
            // flag added below also has to be added here, or AddItem runs on null.
            RibbonPanel mypannel = null;

            //PANEL SHOW ANY TOOLBAR USED//
            if (bShowRayCast | bShowZoomSelection | bShowOpenCAD | bShowOpenProjectFolder | bShowDraftXL | bShowParamLink | bShowProjectSetup | bShowParamScheduler | bShow3DSections | bShowPRP)
            {
                // CreateRibbonPanel needs the tab created just above to exist.
                mypannel = application.CreateRibbonPanel(mytoolname, PrpPnlTxt);
            }
            ////ADD PRP BUTTON///////////
            if (bShowPRP)
            {
                //ADD PRP BUTTON//
                PushButtonData parampushdata = new PushButtonData(
                        "ParameterTransformer", "Parameter\nTransformer", rcLoc, "Revit.GARRILOR.Updateparametermodifier");
                // Revit returns the item it created. The "as" cast gives a PushButton here,
                // because the data passed in was push-button data.
                PushButton parambutton = mypannel.AddItem(parampushdata) as PushButton;
                parambutton.ToolTip = @"Export and import data to/from Excel. Advanced filtering of elements based on parameter or property values.  Modify parameter data of multiple families and categories simultaneously.";
                parambutton.Image = LoadBitmap(Properties.Resources.ParameterTransformer16);
                parambutton.LargeImage = LoadBitmap(Properties.Resources.ParameterTransformer32);
                if (bShowContextualHelp) { parambutton.SetContextualHelp(mytoolhelp); }
            }
            /////////////END PRP BUTTON///////////////

            //7-1-17 3DVIEWS//
            if (bShow3DSections)
            {
                // A pulldown has no assembly or class of its own. Only the push buttons added into
                // it run commands.
                PulldownButtonData my3Dviews = new PulldownButtonData("3DViews", "3D Sections");
                my3Dviews.ToolTip = @"Create custom 3D section boxes for coordination";
                my3Dviews.Image = LoadBitmap(Properties.Resources.SectionBox16);
                my3Dviews.LargeImage = LoadBitmap(Properties.Resources.SectionBox32);
                if (bShowContextualHelp) { my3Dviews.SetContextualHelp(mytoolhelp); }
                // The pulldown must be on the panel before AddPushButton can fill it, which is why
                // the five buttons below follow this line.
                PulldownButton my3Dviews2 = mypannel.AddItem(my3Dviews) as PulldownButton;

                // Each pulldown entry names its own command class in the rcLoc library. The first
                // argument is an internal name, which has to be unique within the panel.
                PushButton draw = my3Dviews2.AddPushButton(new PushButtonData("3DBox",
                    "Draw Box", rcLoc, "Revit.GARRILOR.UpdateCreate3DViewsDrawBox"));
                draw.ToolTip = "Draw a rectangle to create a 3D Section Box of your selection";
                draw.LargeImage = LoadBitmap(Properties.Resources.SectionBox32);
                draw.Image = LoadBitmap(Properties.Resources.SectionBox16);
                if (bShowContextualHelp) { draw.SetContextualHelp(mytoolhelp); }

                PushButton selection = my3Dviews2.AddPushButton(new PushButtonData("SelectedItems",
                    "Selected Items", rcLoc, "Revit.GARRILOR.UpdateCreate3DViewsSelectedItems"));
                selection.ToolTip = "Create a 3D Section Box around your selected items";
                selection.LargeImage = LoadBitmap(Properties.Resources.SectionBox32);
                selection.Image = LoadBitmap(Properties.Resources.SectionBox16);
                if (bShowContextualHelp) { selection.SetContextualHelp(mytoolhelp); }

                PushButton levelonly = my3Dviews2.AddPushButton(new PushButtonData("3DLevelOnly",
                    "Current Level", rcLoc, "Revit.GARRILOR.UpdateCreate3DViewsLevelOnly"));
                levelonly.ToolTip = "Create a new 3D View for the current level";
                levelonly.LargeImage = LoadBitmap(Properties.Resources.FloorPlan3D32);
                levelonly.Image = LoadBitmap(Properties.Resources.FloorPlan3D16);
                if (bShowContextualHelp) { levelonly.SetContextualHelp(mytoolhelp); }

                PushButton leveltoceilingonly = my3Dviews2.AddPushButton(new PushButtonData("3DCeiling",
                    "Current Level Ceiling", rcLoc, "Revit.GARRILOR.UpdateCreate3DViewsCeiling"));
                leveltoceilingonly.ToolTip = "Create a new 3D View for the ceiling space of the current level (Use tool in 3D view or other non-plan view to create for all levels)";
                leveltoceilingonly.LargeImage = LoadBitmap(Properties.Resources.CeilingSlice32);
                leveltoceilingonly.Image = LoadBitmap(Properties.Resources.CeilingSlice16);
                if (bShowContextualHelp) { leveltoceilingonly.SetContextualHelp(mytoolhelp); }

                PushButton alllevels = my3Dviews2.AddPushButton(new PushButtonData("3DLevels",
                    "All Levels", rcLoc, "Revit.GARRILOR.UpdateCreate3DViews"));
                alllevels.ToolTip = "Create a new 3D View for each level in the project";
                alllevels.LargeImage = LoadBitmap(Properties.Resources.LevelSlice32);
                alllevels.Image = LoadBitmap(Properties.Resources.LevelSlice16);
                if (bShowContextualHelp) { alllevels.SetContextualHelp(mytoolhelp); }
            }
            //7-1-17 3DVIEWS//

            //PARAMETER SCHEDULER
            if (bShowParamScheduler)
            {
                // In this and the next three blocks, the icons, tooltip and help are set on the
                // button data before AddItem, while the block above set them on the created
                // button. Revit accepts either order.
                PushButtonData SchedpushData = new PushButtonData(
                        "ParamScheduler", "Parameter\nScheduler", rcLoc, "Revit.GARRILOR.UpdateFamilyParamScheduler");
                SchedpushData.Image = LoadBitmap(Properties.Resources.ParameterScheduler16);
                SchedpushData.LargeImage = LoadBitmap(Properties.Resources.ParameterScheduler32);
                SchedpushData.ToolTip = @"Import, export, and transfer Shared Parameters between projects, families, and Shared Parameter Files.";
                if (bShowContextualHelp) { SchedpushData.SetContextualHelp(mytoolhelp); }
                // The returned button is not used further. Every property was already set on the
                // data.
                PushButton mypushbutton = mypannel.AddItem(SchedpushData) as PushButton;
            }
            //PARAMETER SCHEDULER

            //PROJECT SETUP
            if (bShowProjectSetup)
            {
                PushButtonData PSpushData = new PushButtonData(
                        "ProjectSetup", "Project\nSetup", rcLoc, "Revit.GARRILOR.UpdateCreateViewsAndSheets");
                PSpushData.ToolTip = @"Automate project setup including sheets and views from templates or Excel list.";
                PSpushData.Image = LoadBitmap(Properties.Resources.ProjectSetup16);
                PSpushData.LargeImage = LoadBitmap(Properties.Resources.ProjectSetup32);
                if (bShowContextualHelp) { PSpushData.SetContextualHelp(mytoolhelp); }
                PushButton mypush2button = mypannel.AddItem(PSpushData) as PushButton;
            }
            //PROJECT SETUP

            //PARAMETER LINKER
            if (bShowParamLink)
            {
                PushButtonData PLpushData = new PushButtonData(
                        "ParameterLinker", "Parameter\nLinker", rcLoc, "Revit.GARRILOR.UpdatePLinker");
                PLpushData.ToolTip = @"Link parameter values and synchronize between elements including reading from those in linked models.  Link diagrams to floor plans, rooms to spaces, and more.";
                PLpushData.Image = LoadBitmap(Properties.Resources.Parameter_Linker16);
                PLpushData.LargeImage = LoadBitmap(Properties.Resources.Parameter_Linker32);
                if (bShowContextualHelp) { PLpushData.SetContextualHelp(mytoolhelp); }
                PushButton mypl2button = mypannel.AddItem(PLpushData) as PushButton;
            }
            //PARAMETER LINKER

            //DRAFTXL
            if (bShowDraftXL)
            {
                PushButtonData DraftXLpushData = new PushButtonData(
                        "DraftXL", "DraftXL", rcLoc, "Revit.GARRILOR.UpdateDXL");

                DraftXLpushData.ToolTip = @"Convert Excel File to Revit Drafting View or CAD File";
                DraftXLpushData.Image = LoadBitmap(Properties.Resources.DraftXL16);
                DraftXLpushData.LargeImage = LoadBitmap(Properties.Resources.DraftXL32);
                if (bShowContextualHelp) { DraftXLpushData.SetContextualHelp(mytoolhelp); }
                PushButton DraftXLbutton = mypannel.AddItem(DraftXLpushData) as PushButton;
            }
            //DRAFTXL

            //PROJECT FOLDER
            if (bShowOpenProjectFolder)
            {
                PushButtonData ofpushData = new PushButtonData(
                        "OpenProjectFolder", "Project\nFolder", rcLoc, "Revit.GARRILOR.UpdateOpenProjectFolder");
                ofpushData.ToolTip = @"Open Project Folder";
                ofpushData.Image = LoadBitmap(Properties.Resources.folder16);
                ofpushData.LargeImage = LoadBitmap(Properties.Resources.folder32);
                if (bShowContextualHelp) { ofpushData.SetContextualHelp(mytoolhelp); }
                PushButton ofmypushbutton = mypannel.AddItem(ofpushData) as PushButton;
            }
            //PROJECT FOLDER

            //RAYTRACE TOOLS
            if (bShowRayCast | bShowZoomSelection | bShowOpenCAD)
            {
                //STACK RAYTRACE TOOLS IN FLYOUT//
                PulldownButtonData RTpullData = new PulldownButtonData("RayCastTools", "Ray Cast Tools");
                // This pulldown has no command of its own. It only holds the ray cast buttons
                // added further down, when bShowRayCast is set.
                RTpullData.ToolTip = @"Cast vector rays to find closest geometry for moving or hosting.";
                RTpullData.Image = LoadBitmap(Properties.Resources.RaytraceCreator16);
                RTpullData.LargeImage = LoadBitmap(Properties.Resources.RaytraceCreator32);
                if (bShowContextualHelp) { RTpullData.SetContextualHelp(mytoolhelp); }

                // The zoom and open-CAD buttons are built even when they end up hidden. Only the
                // branch below decides which of the three items reach the panel.
                PushButtonData ZoomSelpushData = new PushButtonData(
                        "ZoomSelection", "Zoom Selection", rcLoc, "Revit.GARRILOR.UpdateShowSelection");
                ZoomSelpushData.ToolTip = @"Zoom to fit around current selected elements";
                ZoomSelpushData.Image = LoadBitmap(Properties.Resources.magnify16);
                ZoomSelpushData.LargeImage = LoadBitmap(Properties.Resources.magnify32);
                if (bShowContextualHelp) { ZoomSelpushData.SetContextualHelp(mytoolhelp); }

                PushButtonData OCADpushData = new PushButtonData(
                        "OpenCADLink", "Open CAD Link", rcLoc, "Revit.GARRILOR.UpdateOpenSelectedLink");
                OCADpushData.ToolTip = @"Open selected linked CAD file for editing.";
                OCADpushData.LargeImage = LoadBitmap(Properties.Resources.LinkCAD32);
                OCADpushData.Image = LoadBitmap(Properties.Resources.LinkCAD16);
                if (bShowContextualHelp) { OCADpushData.SetContextualHelp(mytoolhelp); }

                // Stays null unless bShowRayCast is true, and the pulldown is filled only under
                // that same flag, so the null case is never used.
                PulldownButton RTpull2button = null;
                // The seven branches cover every non-empty mix of the three flags. Stacks are used
                // for two or three items, because Revit's AddStackedItems takes only two or three,
                // and AddItem is used for a single item. In tests like "a & b & c == false", ==
                // binds before &, so they read as a and b and not c.
                if (bShowRayCast & bShowZoomSelection & bShowOpenCAD) //ALL
                {
                    // The stack returns its items in the order given, so index 0 is the pulldown
                    // that gets the ray cast entries.
                    IList<RibbonItem> RTpull2items = mypannel.AddStackedItems(RTpullData, ZoomSelpushData, OCADpushData);
                    RTpull2button = RTpull2items[0] as PulldownButton;
                    PushButton ZS2OCADbutton = RTpull2items[1] as PushButton;
                    PushButton CADlinkpush = RTpull2items[2] as PushButton;
                }
                else if (bShowRayCast & bShowZoomSelection & bShowOpenCAD == false) //TWO - RTCAST AND ZOOM
                {
                    IList<RibbonItem> RTpull2items = mypannel.AddStackedItems(RTpullData, ZoomSelpushData);
                    RTpull2button = RTpull2items[0] as PulldownButton;
                    PushButton ZS2OCADbutton = RTpull2items[1] as PushButton;
                }
                else if (bShowRayCast & bShowZoomSelection == false & bShowOpenCAD == false) //ONE - RTCAST
                {
                    // The pulldown alone goes in as a full-size item. The zoom and CAD buttons are
                    // left off the panel.
                    RTpull2button = mypannel.AddItem(RTpullData) as PulldownButton;
                }

                else if (bShowRayCast & bShowZoomSelection == false & bShowOpenCAD) //TWO - RTCAST AND OPEN CAD
                {
                    IList<RibbonItem> RTpull2items = mypannel.AddStackedItems(RTpullData, OCADpushData);
                    RTpull2button = RTpull2items[0] as PulldownButton;
                    PushButton CADlinkpush = RTpull2items[1] as PushButton;
                }


                else if (bShowRayCast == false & bShowZoomSelection & bShowOpenCAD) //TWO - ZOOM AND OPEN CAD
                {
                    // Without bShowRayCast no pulldown is created, and the button references from
                    // the stack are not needed later.
                    IList<RibbonItem> RTpull2items = mypannel.AddStackedItems(ZoomSelpushData, OCADpushData);
                    PushButton ZS2OCADbutton = RTpull2items[0] as PushButton;
                    PushButton CADlinkpush = RTpull2items[1] as PushButton;
                }
                else if (bShowRayCast == false & bShowZoomSelection & bShowOpenCAD == false) //ONE - ZOOM
                {
                    PushButton mypush2button = mypannel.AddItem(ZoomSelpushData) as PushButton;
                }
                else if (bShowRayCast == false & bShowZoomSelection == false & bShowOpenCAD) //ONE - OPENCAD
                {
                    PushButton ZS2OCADbutton = mypannel.AddItem(OCADpushData) as PushButton;
                }

                //ADD ITEMS TO PULLDOWN OPTIONS
                //BEGIN RAYTRACE DROPDOWN
                if (bShowRayCast) //PULLDOWN
                {
                    // Five entries are added in this order, each naming its own command class. The
                    // entry order sets the order of the list.
                    PushButton RTM1pushbutton = RTpull2button.AddPushButton(new PushButtonData(
                        "RayCastMoveDown", "Ray Cast Move - Down", rcLoc, "Revit.GARRILOR.UpdateRaytraceMoveDown"));
                    RTM1pushbutton.ToolTip = @"Move element down to nearest surface (e.g. Roof or Site Topography).  Note: Some constraints or family editor templates used may prevent elements from moving.";
                    RTM1pushbutton.LargeImage = LoadBitmap(Properties.Resources.RaytraceMoveDown32red);
                    RTM1pushbutton.Image = LoadBitmap(Properties.Resources.RaytraceMoveDown16red);
                    if (bShowContextualHelp) { RTM1pushbutton.SetContextualHelp(mytoolhelp); }

                    PushButton RTM2pushbutton = RTpull2button.AddPushButton(new PushButtonData(
                        "RayCasteMoveUp", "Ray Cast Move - Up", rcLoc, "Revit.GARRILOR.UpdateRaytraceMoveUp"));
                    RTM2pushbutton.ToolTip = @"Move element up to nearest surface (e.g. Ceiling or Floor).  Note: Some constraints or family editor templates used may prevent elements from moving.";
                    RTM2pushbutton.LargeImage = LoadBitmap(Properties.Resources.RaytraceMoveUp32red);
                    RTM2pushbutton.Image = LoadBitmap(Properties.Resources.RaytraceMoveUp16red);
                    if (bShowContextualHelp) { RTM2pushbutton.SetContextualHelp(mytoolhelp); }

                    PushButton RTM3pushbutton = RTpull2button.AddPushButton(new PushButtonData(
                        "RayCastMoveToClosestWall", "Ray Cast Move - Closest Wall", rcLoc, "Revit.GARRILOR.UpdateRaytraceMoveToClosestWall"));
                    RTM3pushbutton.ToolTip = @"Move element to nearest wall.";
                    RTM3pushbutton.LargeImage = LoadBitmap(Properties.Resources.RaytraceMoveLeftRight32);
                    RTM3pushbutton.Image = LoadBitmap(Properties.Resources.RaytraceMoveLeftRight16);
                    if (bShowContextualHelp) { RTM3pushbutton.SetContextualHelp(mytoolhelp); }

                    PushButton RTRayCastElementCreator = RTpull2button.AddPushButton(new PushButtonData(
                        "RayCastElementCreator", "Ray Cast Element Creator", rcLoc, "Revit.GARRILOR.UpdateRaytraceElementCreatorSub"));
                    RTRayCastElementCreator.ToolTip = @"Create elements in each selected space or all spaces.";
                    RTRayCastElementCreator.LargeImage = LoadBitmap(Properties.Resources.RaytraceCreator32);
                    RTRayCastElementCreator.Image = LoadBitmap(Properties.Resources.RaytraceCreator16);
                    if (bShowContextualHelp) { RTRayCastElementCreator.SetContextualHelp(mytoolhelp); }

                    PushButton RTRayCastElementCopyWindows = RTpull2button.AddPushButton(new PushButtonData(
                        "RayCastElementCopy", "Ray Cast Element Copy: Windows", rcLoc, "Revit.GARRILOR.UpdateRaytraceCopyWindows"));
                    RTRayCastElementCopyWindows.ToolTip = @"Energy Modeling Tool: Copy windows from linked model to walls in current model.";
                    RTRayCastElementCopyWindows.LargeImage = LoadBitmap(Properties.Resources.CopyWindows32);
                    RTRayCastElementCopyWindows.Image = LoadBitmap(Properties.Resources.CopyWindows16);
                    if (bShowContextualHelp) { RTRayCastElementCopyWindows.SetContextualHelp(mytoolhelp); }
                }

            }
            //RAYTRACE TOOLS

            ////END ZENVAREX SHOW EVERYONE

            ///////////MECH BUTTONS /////////////////////

            string MechTxt = "MEP Tools";
            // Stays null when all five MEP flags are false. Every block below that uses it is
            // guarded by some of those same flags.
            RibbonPanel mepPnl = null;

            //PANEL SHOW ANY TOOLBAR USED//
            if (bShowCircuiting | bShowFreeMove | bShowSpacezone | bShowTagLightFixture | bShowElecFixtCkt)
            {
                // Created after the shared panel, so it appears to the right of it on the tab.
                mepPnl = application.CreateRibbonPanel(mytoolname, MechTxt);
            }


            //CIRCUITING AND FREEMOVE
            if (bShowCircuiting | bShowFreeMove | bShowSpacezone)
            {
                // The Circuiting pulldown, the Free Move button and the space/zone button are
                // built first. The branch below picks which of them go on the panel.
                PulldownButtonData ckttools = new PulldownButtonData("Circuiting", "Circuiting");
                ckttools.ToolTip = @"Circuiting Tools";
                ckttools.Image = LoadBitmap(Properties.Resources.CktMove16);
                ckttools.LargeImage = LoadBitmap(Properties.Resources.CktMove32);
                if (bShowContextualHelp) { ckttools.SetContextualHelp(mytoolhelp); }

                PushButtonData ckt2mov = new PushButtonData("FreeMove", "Free Move", rcLoc, "Revit.GARRILOR.UpdateFreeMove");
                ckt2mov.ToolTip = @"Move elements freely without losing circuit information.  NOTE: Certain constraints set within the family editor may prevent some types of elements from being moved away from their host.";
                ckt2mov.Image = LoadBitmap(Properties.Resources.move16);
                ckt2mov.LargeImage = LoadBitmap(Properties.Resources.move32);
                if (bShowContextualHelp) { ckt2mov.SetContextualHelp(mytoolhelp); }

                PushButtonData myspacezone = new PushButtonData(
                        "SpaceAndZoneTools", "Space And Zone Tools", rcLoc, "Revit.GARRILOR.UpdateSpaceAndZoneTools");
                myspacezone.Image = LoadBitmap(Properties.Resources.RFLogo16);
                myspacezone.LargeImage = LoadBitmap(Properties.Resources.RFLogo32);
                myspacezone.ToolTip = @"Tools for creating and naming spaces and zones.";
                if (bShowContextualHelp) { myspacezone.SetContextualHelp(mytoolhelp); }

                //START STACK 3/////////////
                PulldownButton ckttools2 = null;
                // Same seven-way split as the ray cast group. The pulldown reference is set only
                // in branches where bShowCircuiting is true, and the later fill checks that same
                // flag.
                if (bShowCircuiting & bShowFreeMove & bShowSpacezone)
                {
                    // Index 0 of the returned list is the Circuiting pulldown, because it was
                    // passed first.
                    IList<RibbonItem> ckttools2items = mepPnl.AddStackedItems(ckttools, ckt2mov, myspacezone);
                    ckttools2 = ckttools2items[0] as PulldownButton;
                }

                else if (bShowCircuiting & bShowFreeMove & bShowSpacezone == false) // 2 OF 3
                {
                    IList<RibbonItem> ckttools2items = mepPnl.AddStackedItems(ckttools, ckt2mov);
                    ckttools2 = ckttools2items[0] as PulldownButton;
                }

                else if (bShowCircuiting & bShowFreeMove == false & bShowSpacezone == false) // 1 OF 3
                {
                    // With only circuiting shown, the pulldown goes in as one full-size item.
                    ckttools2 = mepPnl.AddItem(ckttools) as PulldownButton;
                }

                else if (bShowCircuiting & bShowFreeMove == false & bShowSpacezone) // 2 OF 3
                {
                    IList<RibbonItem> ckttools2items = mepPnl.AddStackedItems(ckttools, myspacezone);
                    ckttools2 = ckttools2items[0] as PulldownButton;
                }

                else if (bShowCircuiting == false & bShowFreeMove & bShowSpacezone) // 2 OF 3
                {
                    // Without circuiting the first stacked item is the Free Move push button, and
                    // no pulldown reference is kept.
                    IList<RibbonItem> ckttools2items = mepPnl.AddStackedItems(ckt2mov, myspacezone);
                    PushButton freemove = ckttools2items[0] as PushButton;
                }
                else if (bShowCircuiting == false & bShowFreeMove & bShowSpacezone == false) // 1 OF 3
                {
                    PushButton freemove = mepPnl.AddItem(ckt2mov) as PushButton;
                }
                else if (bShowCircuiting == false & bShowFreeMove == false & bShowSpacezone) // 1 OF 3
                {
                    PushButton myspacezonebutton = mepPnl.AddItem(myspacezone) as PushButton;
                }


                //ADD OPTIONS FOR STACK 3////
                if (bShowCircuiting)
                {
                    // Four circuiting commands are added to the pulldown, each with its own
                    // command class from the rcLoc library.
                    PushButton mydisconnectckt = ckttools2.AddPushButton(new PushButtonData(
                        "RemoveFromCkt", "Remove From Circuit", rcLoc, "Revit.GARRILOR.UpdateRemoveFromCkt"));
                    mydisconnectckt.ToolTip = @"Remove selected elements from circuits";
                    mydisconnectckt.Image = LoadBitmap(Properties.Resources.Disconnect16);
                    mydisconnectckt.LargeImage = LoadBitmap(Properties.Resources.Disconnect32);
                    if (bShowContextualHelp) { mydisconnectckt.SetContextualHelp(mytoolhelp); }

                    PushButton myMergeCkt = ckttools2.AddPushButton(new PushButtonData(
                        "MergeCkts", "Merge/Move Circuits", rcLoc, "Revit.GARRILOR.UpdateMergeCkts"));
                    myMergeCkt.ToolTip = @"Merge selected circuits or move all circuits to a new panel";
                    myMergeCkt.Image = LoadBitmap(Properties.Resources.CktMove16);
                    myMergeCkt.LargeImage = LoadBitmap(Properties.Resources.CktMove32);
                    if (bShowContextualHelp) { myMergeCkt.SetContextualHelp(mytoolhelp); }

                    PushButton myCktNameAndRating = ckttools2.AddPushButton(new PushButtonData(
                        "CktNameAndRating", "SPARE Rating/Rename", rcLoc, "Revit.GARRILOR.UpdateCktNameAndRating"));
                    myCktNameAndRating.ToolTip = @"Capitalize SPARE and SPACE names in schedules and set default breaker rating to 20A.";
                    myCktNameAndRating.Image = LoadBitmap(Properties.Resources.RFLogo16);
                    myCktNameAndRating.LargeImage = LoadBitmap(Properties.Resources.RFLogo32);
                    if (bShowContextualHelp) { myCktNameAndRating.SetContextualHelp(mytoolhelp); }

                    PushButton myCreateHomeRuns = ckttools2.AddPushButton(new PushButtonData(
                        "CreateHomeRuns", "Create Home Runs", rcLoc, "Revit.GARRILOR.UpdateHomeRunCreator"));
                    myCreateHomeRuns.ToolTip = @"Create a home run for each circuit in the view.";
                    myCreateHomeRuns.Image = LoadBitmap(Properties.Resources.HomeRunCreate16);
                    myCreateHomeRuns.LargeImage = LoadBitmap(Properties.Resources.HomeRunCreate32);
                    if (bShowContextualHelp) { myCreateHomeRuns.SetContextualHelp(mytoolhelp); }
                }


            }
            //END CIRCUITING AND FREEMOVE

            //7-2-17 TAG LIGHT FIXTURE AND ELECTRICAL FIXTURE CIRCUIT TAGGER//
            if (bShowTagLightFixture | bShowElecFixtCkt)
            {
                // Built even when only the circuit tagger is shown, and then left off the panel in
                // that case.
                PulldownButtonData TagLightDrop = new PulldownButtonData("LightTag", "Tag Light Fixture");
                TagLightDrop.ToolTip = @"Place tags on Light Fixture (Uses parameters 'Length', 'Width', and 'Radius').  NOTE: Proper placement depends on the tool finding parameters named Length, Width, and/or Radius.";
                TagLightDrop.Image = LoadBitmap(Properties.Resources.lightTypeSwitch_16);
                TagLightDrop.LargeImage = LoadBitmap(Properties.Resources.lightTypeSwitch_32);
                if (bShowContextualHelp) { TagLightDrop.SetContextualHelp(mytoolhelp); }
                PushButtonData myEFivpushData = new PushButtonData(
                        "ElecCktTag", "Elec Fixt Ckt Tagger", rcLoc, "Revit.GARRILOR.UpdateElecFixtureCktTagger");
                myEFivpushData.ToolTip = @"Place circuit tags with a specified offset on Electrical Fixtures (e.g. receptacles)";
                myEFivpushData.Image = LoadBitmap(Properties.Resources.ElecFixtTag16);
                myEFivpushData.LargeImage = LoadBitmap(Properties.Resources.ElecFixtTag32);
                if (bShowContextualHelp) { myEFivpushData.SetContextualHelp(mytoolhelp); }

                //START STACK 1//
                PulldownButton RTpull2button = null;
                // Two items at most, so the options are a two-item stack, the pulldown alone, or
                // the tagger alone. The case with both flags false cannot occur inside this block.
                if (bShowTagLightFixture && bShowElecFixtCkt) // BOTH
                {
                    IList<RibbonItem> RTpull2items = mepPnl.AddStackedItems(TagLightDrop, myEFivpushData);
                    RTpull2button = RTpull2items[0] as PulldownButton;
                }

                else if (bShowTagLightFixture && bShowElecFixtCkt == false) //TAG LIGHT
                {
                    // The pulldown alone is a full-size item, and it receives the two tag entries
                    // below.
                    RTpull2button = mepPnl.AddItem(TagLightDrop) as PulldownButton;
                }

                else if (bShowTagLightFixture == false && bShowElecFixtCkt) //ELEC FIXT CKT
                {
                    // With the pulldown absent, RTpull2button stays null, and the
                    // bShowTagLightFixture test below stops it from being used.
                    PushButton mypushbutton2 = mepPnl.AddItem(myEFivpushData) as PushButton;
                }
                //STACK 1
                //7-2-17 END TAG LIGHT FIXTURE AND ELECTRICAL FIXTURE CIRCUIT TAGGER

                //BEGIN LIGHT FIXTURE TOOLS SUBSET
                if (bShowTagLightFixture)
                {
                    // Only runs when the pulldown was placed, in the "both" or "tag light only"
                    // branch.
                    PushButtonData TagLightpushData = new PushButtonData(
                        "TagTypeCircuitSwitch", "Type and Circuit-Switch", rcLoc, "Revit.GARRILOR.UpdateMultiTagLightTypeSwitch");
                    TagLightpushData.ToolTip = @"Place Type and Circuit-Switch tags on Light Fixture.  NOTE: Proper placement depends on the tool finding parameters named Length, Width, and/or Radius.";
                    TagLightpushData.LargeImage = LoadBitmap(Properties.Resources.lightTypeSwitch_32);
                    TagLightpushData.Image = LoadBitmap(Properties.Resources.lightTypeSwitch_16);
                    if (bShowContextualHelp) { TagLightpushData.SetContextualHelp(mytoolhelp); }
                    // AddPushButton takes data that already carries its icons and help, so these
                    // two entries need no further setup.
                    PushButton TagLightbutton = RTpull2button.AddPushButton(TagLightpushData);

                    PushButtonData TagLightpush2Data = new PushButtonData(
                        "TagType", "Type", rcLoc, "Revit.GARRILOR.UpdateMultiTagLightType");
                    TagLightpush2Data.ToolTip = @"Place Type tag on Light Fixture.  NOTE: Proper placement depends on the tool finding parameters named Length, Width, and/or Radius.";
                    TagLightpush2Data.LargeImage = LoadBitmap(Properties.Resources.lightType_32);
                    TagLightpush2Data.Image = LoadBitmap(Properties.Resources.lightType_16);
                    if (bShowContextualHelp) { TagLightpush2Data.SetContextualHelp(mytoolhelp); }
                    PushButton TagLight2button = RTpull2button.AddPushButton(TagLightpush2Data);
                }
            }
            //END LIGHT FIXTURE TOOLS SUBSET

            //END MECH TOOLS

            /////////////SETTINGS & SUPPORT PANEL
            if (bShowContextualHelp)
            {
                // This panel always comes last on the tab. It holds Get Updates, Customize
                // Toolbar, which has no flag of its own, and Licensing.
                string MyOtherToolsPanelText = "Settings";
                // Exists whenever the contextual-help flag is true, even if both optional buttons
                // are hidden, because Customize Toolbar is added unconditionally.
                RibbonPanel myotherpanel = application.CreateRibbonPanel(mytoolname, MyOtherToolsPanelText);

                //UPDATESS
                if (bShowUpdates)
                {
                    // This command runs from this assembly rather than from rcLoc, so it keeps
                    // working even when an updated Bridge library is used.
                    ButtonData myupdatedata = new PushButtonData(
                            "Updates", "Get Updates", GetType().Assembly.Location, "Revit.GARRILOR.ManualUpdatesCheck");

                    PushButton myupdatebutton = myotherpanel.AddItem(myupdatedata) as PushButton;
                    myupdatebutton.ToolTip = @"Check for updates.";
                    myupdatebutton.LargeImage = LoadBitmap(Properties.Resources.RF_Download32);
                    myupdatebutton.Image = LoadBitmap(Properties.Resources.RF_Download16);
                    myupdatebutton.SetContextualHelp(mytoolhelp);
                }

                //CUSTOMIZE TOOLBAR
                ButtonData myconfigureButtonData = new PushButtonData(
                        "Customize", "Customize\nToolbar", rcLoc, "Revit.GARRILOR.ConfigureToolbar");
                // Customize Toolbar gets no contextual help and has no ShowButton key, which keeps
                // it available for showing hidden buttons again.
                PushButton myconfigure = myotherpanel.AddItem(myconfigureButtonData) as PushButton;
                myconfigure.ToolTip = @"Show/Hide Tools and Buttons.";
                myconfigure.LargeImage = LoadBitmap(Properties.Resources.Survey32);
                myconfigure.Image = LoadBitmap(Properties.Resources.Survey16);


                //LICENSE BUTTON///////
                if (bShowLicense)
                {
                    // The licensing command comes from the rcLoc library, so an updated Bridge
                    // library also supplies it.
                    ButtonData Licensinginfodata = new PushButtonData(
                            "License", "Licensing/\nActivation", rcLoc, "Revit.GARRILOR.UpdateLicenseInfo");

                    PushButton Licensinginfobutton = myotherpanel.AddItem(Licensinginfodata) as PushButton;
                    Licensinginfobutton.ToolTip = @"View or activate your license information.";
                    Licensinginfobutton.LargeImage = LoadBitmap(Properties.Resources.key32);
                    Licensinginfobutton.Image = LoadBitmap(Properties.Resources.key16);
                    Licensinginfobutton.SetContextualHelp(mytoolhelp);
                }
                //END LICENSE BUTTON//
            }
            ////END UPDATES AND SETTINGS PANEL
        }
    }

    /// <summary>
    /// GDI call that frees a bitmap handle. LoadBitmap uses it to release the handle it creates for
    /// each icon.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("gdi32.dll")]
    static extern bool DeleteObject(IntPtr hObject);

    /// <summary>
    /// Converts a System.Drawing bitmap, as the embedded resources supply it, into the WPF
    /// BitmapSource that ribbon images require. It is called twice per button, once for each icon
    /// size.
    /// </summary>
    private BitmapSource LoadBitmap(System.Drawing.Bitmap source)
    {
        // GetHbitmap creates a new GDI bitmap that the caller owns. Without the DeleteObject
        // below, every icon would leave one GDI handle behind for the life of the Revit process.
        IntPtr hbitmap = source.GetHbitmap();
        BitmapSource image = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                    hbitmap,
                    IntPtr.Zero,
                    System.Windows.Int32Rect.Empty,
                    BitmapSizeOptions.FromEmptyOptions());
        // The handle is freed only after the BitmapSource has been built from it. The returned
        // image is used after this point, so the conversion has to come first.
        DeleteObject(hbitmap);
        return image;
    }

    /// <summary>
    /// The shutdown update route for the one domain. It reads the network folder from a shared INI,
    /// refreshes the local updater executable when the network copy is newer, and starts that
    /// updater when the network Ribbon or Bridge library is newer than the installed one. When the
    /// shared INI cannot be reached, it only writes an embedded INI when a local marker file
    /// exists.
    /// </summary>
    public void CheckRibbonUpdates()
    {
        DateTime networkfiletime;
        networkfiletime = new DateTime();

        DateTime localfiletime;
        localfiletime = new DateTime();

        string assemblypath = null;
        string networkpath = null;

        string roamingFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        // The installed bundle folder under the roaming application data folder. Its Contents
        // subfolder holds the updater and both libraries.
        string foldpath2 = roamingFolderPath + "\\Autodesk\\Revit\\Addins\\" + VersionYear + "\\ZenvarexToolsForRevit" + VersionYear + ".bundle\\";

        string sCurrentExePath = null;
        // Local copy of the updater that is started when a library update is found.
        sCurrentExePath = foldpath2 + "Contents\\UpdateUI" + VersionYear + ".exe";

        string sNetworkExePath = null;
        // Starts empty, so that if the INI has no network-path line, File.Exists on this value is
        // false and no copy is made.
        sNetworkExePath = "";

        string mysettingspath = null;
        // The INI location depends on the exact upper-cased domain name: one domain gets its own
        // share, and all others use the default share.
        if (Environment.UserDomainName.ToUpper() == "GLUMACSH")
        {
            mysettingspath = "\\\\fileserver-sh.example\\Data\\CAD RESOURCE\\STANDARDS\\Revit\\Tools\\AddIns\\_Installer\\RFToolsShanghai.ini";
        }
        else
        {
            mysettingspath = "\\\\fileserver.example\\Revit\\Tools\\AddIns\\_Installer\\RFTools.ini";
        }

        // File.Exists also returns false when the share cannot be reached, which sends the method
        // to the else branch.
        if (File.Exists(mysettingspath))
        {
            //COPY NEW RFTOOLS CONFIG FILE FOR MEP PROJECTS REV 9-1-17//
            try
            {
                // Keeps a local copy of the shared INI, replacing any older one. Copy errors, such
                // as a missing local folder, are ignored.
                System.IO.File.Copy(mysettingspath, "C:\\Revit\\Common\\RFTools.ini", overwrite: true);
            }
            catch { }
            //COPY NEW RFTOOLS CONFIG FILE FOR MEP PROJECTS REV 9-1-17//

            System.IO.FileStream fs = new System.IO.FileStream(mysettingspath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
            // Opened read-only. Closing the reader at the end also closes this stream.
            System.IO.StreamReader sr = new System.IO.StreamReader(fs);
            string line = null;
            string checkstring = "";

            // The loop reads to the end without stopping at a match, so when the key appears on
            // more than one line, the last one wins.
            while ((line = sr.ReadLine()) != null)
            {
                // Matches the key text anywhere in the line, while the substring below counts from
                // the start of the line.
                int connstr = line.IndexOf("[" + VersionYear + "AddinsNetworkPath]=");
                if (connstr != -1)
                {
                    // The key "[" + VersionYear + "AddinsNetworkPath]=" is 1 + 4 + 17 + 2 = 24
                    // characters long with a four-character VersionYear, so Substring(24) takes
                    // the rest of the line as the network folder. That folder must end with a
                    // backslash, because file names are appended to it directly.
                    checkstring = line.Substring(24);
                    sNetworkExePath = checkstring + "UpdateUI" + VersionYear + ".exe";
                }
            }

            // The shared INI is released before any copying starts.
            sr.Close();

            // With both copies present they are compared by last write time. With only the network
            // copy present, it is copied in directly.
            if (File.Exists(sCurrentExePath) && File.Exists(sNetworkExePath))
            {
                localfiletime = File.GetLastWriteTime(sCurrentExePath);
                networkfiletime = File.GetLastWriteTime(sNetworkExePath);

                // DateTime.Compare returns -1, 0 or 1. Only -1 (the local file is older) copies.
                // An equal or newer local copy is kept.
                switch (DateTime.Compare(localfiletime, networkfiletime))
                {
                    case -1: //NEWER VERSION
                        // Replaces the local updater with the network copy, keeping the same file
                        // name.
                        System.IO.File.Copy(sNetworkExePath, sCurrentExePath, overwrite: true);
                        break;

                    case 1: //STAY CURRENT
                        break;

                    case 0: //STAY CURRENT
                        break;
                }
            }
            else
            {
                // Covers a missing local updater. If the network copy is also missing, nothing is
                // copied and the test below stops the library checks.
                if (File.Exists(sNetworkExePath))
                {
                    System.IO.File.Copy(sNetworkExePath, sCurrentExePath, overwrite: true);
                }
            }

            // The library checks only run when an updater is available locally to carry out the
            // update.
            if (File.Exists(sCurrentExePath))
            {
                //CHECK RIBBON UPDATES HERE
                assemblypath = foldpath2 + "Contents\\" + VersionYear + "Ribbon.dll";
                // The network folder read from the INI, plus the Ribbon library file name.
                networkpath = checkstring + VersionYear + "Ribbon.dll";

                // For a missing local file, GetLastWriteTime returns a fixed earliest time rather
                // than throwing, so any existing network copy compares as newer.
                localfiletime = File.GetLastWriteTime(assemblypath);
                // Without a network copy of the library there is nothing to compare, and the
                // Bridge check follows.
                if (File.Exists(networkpath))
                {
                    networkfiletime = File.GetLastWriteTime(networkpath);
                    // Only a strictly older local Ribbon library starts the updater.
                    switch (DateTime.Compare(localfiletime, networkfiletime))
                    {
                        case -1: //NEWER VERSION
                            Process updatecheck = new Process();
                            updatecheck.StartInfo.FileName = sCurrentExePath;
                            updatecheck.Start();
                            // Returns right after starting the updater, so the Bridge check is
                            // skipped and the updater is never started twice in one shutdown.
                            return;

                        case 1: //STAY CURRENT
                            break;

                        case 0: //STAY CURRENT
                            break;
                    }
                }

                //CHECK RIBBON BRIDGE UPDATES HERE
                assemblypath = foldpath2 + "Contents\\" + VersionYear + "Bridge.dll";
                // Same comparison as for the Ribbon library, applied to the Bridge library that
                // holds the command classes.
                networkpath = checkstring + VersionYear + "Bridge.dll";

                // A missing local Bridge library again counts as older than any existing network
                // copy.
                localfiletime = File.GetLastWriteTime(assemblypath);
                if (File.Exists(networkpath))
                {
                    networkfiletime = File.GetLastWriteTime(networkpath);
                    switch (DateTime.Compare(localfiletime, networkfiletime))
                    {
                        case -1: //NEWER VERSION
                            Process updatecheck2 = new Process();
                            updatecheck2.StartInfo.FileName = sCurrentExePath;
                            updatecheck2.Start();
                            // The updater is started without waiting for it, and the method then
                            // ends because nothing follows the switch.
                            break;

                        case 1: //STAY CURRENT
                            break;

                        case 0: //STAY CURRENT
                            break;
                    }
                }
            }
        }
        else
        {
            // Marker file that decides whether the embedded INI is written when the shared INI
            // cannot be found.
            string filepathsini = null;
            filepathsini = "C:\\Revit\\Common\\FilePaths.ini";
            if (System.IO.File.Exists(filepathsini))
            {
                try
                {
                    // Writes the embedded RFTools INI text to the path that was found to be
                    // missing. A failure, such as a share that cannot be reached, is ignored.
                    System.IO.File.WriteAllText(mysettingspath, Properties.Resources.RFTools);
                }
                catch { }
            }
        }
    }

    /// <summary>
    /// Returns the file name part of a path, but only when that file exists. Otherwise it returns
    /// an empty string. For example, "C:\a\b.txt" gives "b.txt" if the file exists, and "C:\a\"
    /// gives "" at once.
    /// </summary>
    public static string ExtractFilename(string filepath)
    {
        // Trim is used only for this test. A path ending in a backslash names a folder, so there
        // is no file name to return.
        if (filepath.Trim().EndsWith("\\")) return string.Empty;

        // Only backslashes count as separators here, so a path that uses forward slashes is
        // treated as a bare name.
        int lastBackSlash = filepath.LastIndexOf('\\');

        if (lastBackSlash == -1)
        {
            // A bare name is looked up in the process's current directory, and if it exists there
            // it is returned unchanged.
            var currentDir = Environment.CurrentDirectory;
            var dirSep = Path.DirectorySeparatorChar;

            // The separator character from Path is used to join the current directory and the bare
            // name.
            if (File.Exists(currentDir + dirSep.ToString() + filepath))
                return filepath;
            return string.Empty;
        }
        else
        {
            // The existence check uses the full path. The part after the last backslash is
            // returned only when the check succeeds.
            if (File.Exists(filepath))
                return filepath.Substring(lastBackSlash + 1);
            return string.Empty;
        }
    }

    //INI READ AND WRITE METHODS
    public static string ReadValueFromIni(string ParameterName, string INIPathToRead)
    {
        // Starts as an empty string, so a missing file or key gives "" and never null. Callers
        // rely on this when they call ToLower directly on the result.
        string result = null;
        result = "";

        // VB's Dir returns the matched file name, or an empty string when nothing matches, so the
        // file is read only when Dir finds it.
        if (!string.IsNullOrEmpty(Microsoft.VisualBasic.FileSystem.Dir(INIPathToRead, Microsoft.VisualBasic.FileAttribute.Normal)))
        {
            string[] filelines = null;
            List<string> filelineslist = new List<string>();

            // Reads the whole file at once. ReadAllLines recognises a byte order mark, so the
            // UTF-16 files that WriteorCreateValueAndIni writes are read correctly.
            filelines = System.IO.File.ReadAllLines(INIPathToRead);
            filelineslist.AddRange(filelines);
            Array.Clear(filelines, 0, filelines.Length);

            Int32 filelineslistmax;
            filelineslistmax = filelineslist.Count - 1;
            Int32 i;
            i = 0;

            // Stops at the first matching line, so with duplicate keys the earliest line wins.
            // CheckRibbonUpdates's own parser keeps the last one instead.
            for (i = 0; i <= filelineslistmax; i++)
            {
                // The key match is case-sensitive (binary compare), so "[toolbarname]=" does not
                // match a request for "ToolBarName".
                if (Microsoft.VisualBasic.Strings.InStr(filelineslist[i], "[" + ParameterName + "]=", Microsoft.VisualBasic.CompareMethod.Binary) > 0)
                {
                    // Mid is 1-based, so Len + 4 skips the bracket, the key, the closing bracket
                    // and "=". For example, "ToolBarName" has 11 characters, so the value starts
                    // at character 15 of "[ToolBarName]=RF Tools" and gives "RF Tools". The offset
                    // counts from the start of the line, so it lines up only when the line begins
                    // with the key.
                    result = Microsoft.VisualBasic.Strings.Mid(filelineslist[i], Microsoft.VisualBasic.Strings.Len(ParameterName) + 4);
                    break;
                }
            }
        }
        // The value is returned exactly as stored, including any trailing spaces.
        return result;
    }

    /// <summary>
    /// Sets one key in a "[Key]=Value" INI. It replaces the first matching line or adds a new line
    /// at the end, creating the file if needed, and always rewrites the whole file as UTF-16. It
    /// returns true whenever it finishes, and I/O errors are thrown to the caller.
    /// </summary>
    public static Boolean WriteorCreateValueAndIni(string IniFilePath, string ParameterName, string ValueToWrite)
    {
        string[] filelines = null;
        List<string> filelineslist = new List<string>();
        // On an existing file every line is kept and only the matched line changes. Comments and
        // unknown keys stay in place.
        if (File.Exists(IniFilePath))
        {
            filelines = System.IO.File.ReadAllLines(IniFilePath);
            filelineslist.AddRange(filelines);
            Array.Clear(filelines, 0, filelines.Length);

            Int32 i;
            Int32 myparameterline;
            myparameterline = -1;

            // Stops at the first match, so any later duplicates of the key keep their old values.
            for (i = 0; i <= filelineslist.Count - 1; i++)
            {
                // Unlike the reader, this match ignores case (text compare). A line such as
                // "[toolbarname]=" is overwritten by a write to "ToolBarName" but is not found
                // when ReadValueFromIni looks for "ToolBarName".
                if (Microsoft.VisualBasic.Strings.InStr(filelineslist[i], "[" + ParameterName + "]=", Microsoft.VisualBasic.CompareMethod.Text) > 0)
                {
                    myparameterline = i;
                    break;
                }
            }
            if (myparameterline == -1)
            {
                // Inserting at Count adds the new key as the last line.
                filelineslist.Insert(filelineslist.Count, "[" + ParameterName + "]=" + ValueToWrite);
            }
            else
            {
                // The whole line is replaced with the key written in the caller's casing.
                filelineslist[myparameterline] = "[" + ParameterName + "]=" + ValueToWrite;
            }
            //UNICODE SO FILE PATHS WITH NON LATIN CHARS ARE NOT CORRUPTED
            File.WriteAllLines(IniFilePath, filelineslist, System.Text.Encoding.Unicode);
            return true;
        }
        else
        {
            // A missing file is created holding only this one key.
            filelineslist.Add("[" + ParameterName + "]=" + ValueToWrite);

            //UNICODE SO FILE PATHS WITH NON LATIN CHARS ARE NOT CORRUPTED
            File.WriteAllLines(IniFilePath, filelineslist, System.Text.Encoding.Unicode);

            return true;
        }
    }

    //PATH PROPERTIES
    private static string UserAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
    /// <summary>
    /// Machine-wide application data folder, where OnStartup looks for the install manager's add-in
    /// file. Like the other two paths, it is read once when the class is first used.
    /// </summary>
    private static string AppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
    /// <summary>
    /// The user's Documents folder, which holds the "RFTools Files" settings INI used by OnStartup.
    /// </summary>
    private static string MyDocsPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
    //INI READ AND WRITE METHODS

}
}
