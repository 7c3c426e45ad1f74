Imports System.Windows
Imports System.Windows.Input
Imports System
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Windows.Media.Media3D
Imports Microsoft.Win32
Imports System.Threading
Imports System.IO
Imports System.Windows.Media.Imaging


''' <summary>
''' Runs an updater window that, on a background worker, compares the library versions recorded in a
''' local INI file with those in a freshly downloaded INI file. It downloads each outdated library
''' into a temp folder under My Documents and copies it into the per-user or machine-wide bundle
''' folder. The worker and the downloader event handlers write shared fields such as progress
''' counts, messages and flags, then queue UpdateUI on the dispatcher, which pushes those fields
''' into the controls and closes the window on either of two final messages. When write access
''' fails, the worker jumps back and rebuilds the download list for an alternate method that places
''' libraries in an UpdatedLibraries folder instead. Command-line switches select quiet mode, which
''' suppresses message boxes and closes the window at the end, and forced mode, which treats every
''' library as outdated.
''' </summary>
Public Class MainWindow
    ''' <summary>
    ''' Replaced by a new instance before each download phase; because it is WithEvents, the
    ''' handlers below follow each reassignment, and the cancel button stops whichever instance is
    ''' current.
    ''' </summary>
    Private WithEvents MyFileDownload As WebFileDownloader
    ''' <summary>
    ''' Started from the constructor and again from the force-update button; RunWorkerAsync throws
    ''' InvalidOperationException if a previous run is still busy.
    ''' </summary>
    Public WithEvents BackgroundWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Prefixed to every INI key, library file name and download name, so "2017" &amp; "Bridge.dll"
    ''' becomes "2017Bridge.dll"; changing it retargets all folders and files at once.
    ''' </summary>
    Private Const VersionYear As String = "2017"
    Private UserAppDataPath, AppDataPath As String 'Full path to APP data
    Private PerUserAddinFolder As String 'Location of Bundle
    Private PerUserInstallFolder As String 'Bundle contents for a per-user install (in roaming app data)
    Private PerComputerInstallFolder As String 'Bundle contents for a machine wide install (in common app data)
    ''' <summary>
    ''' Progress bar value and maximum, written by the worker and the downloader handlers and read
    ''' only by UpdateUI on the UI thread.
    ''' </summary>
    Private ProgMax, ProgCurrent As Integer
    ''' <summary>
    ''' Texts for the two labels; LabelMessage also acts as a signal, since UpdateUI closes the
    ''' window when it equals one of two final strings.
    ''' </summary>
    Private LabelMessage, ProgressMessage As String
    ''' <summary>
    ''' CancelDisable greys the cancel button, UpdateCancelled is set by the stop event and ends the
    ''' download loop, ShowForceUpdate enables the force button only after an up-to-date result, and
    ''' PerformForceUpdate makes every library count as outdated.
    ''' </summary>
    Private CancelDisable, UpdateCancelled, ShowForceUpdate, PerformForceUpdate As Boolean
    'Version Info
    Private CurrentVersion_ParameterXfmr As String
    ''' <summary>
    ''' Installed versions read from the local INI, or "1.0.0" when that file is missing; each is
    ''' compared with its web counterpart below.
    ''' </summary>
    Private CurrentVersion_AddIns As String
    Private CurrentVersion_Bridge As String
    Private CurrentVersion_FormGraph As String
    Private CurrentVersion_Ribbon As String
    ''' <summary>
    ''' Versions read from the downloaded INI; after a successful copy each is written back into the
    ''' local INI as the installed version.
    ''' </summary>
    Private WebVersion_ParameterXfmr As String
    Private WebVersion_AddIns As String
    Private WebVersion_Bridge As String
    Private WebVersion_FormGraph As String
    Private WebVersion_Ribbon As String
    ''' <summary>
    ''' Set by the "quiet" switch or before an elevated relaunch; it suppresses message boxes and
    ''' makes the worker close the window when it ends.
    ''' </summary>
    Private QuietInstall As Boolean

    Public Sub New()
        UserAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) 'Roaming app data
        AppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) 'Common app data folder
        ' The per-user .addin manifest is looked for here to decide between the per-user and
        ' machine-wide bundle folders.
        PerUserAddinFolder = UserAppDataPath & "\Autodesk\Revit\Addins\" & VersionYear & "\"
        PerUserInstallFolder = UserAppDataPath & "\Autodesk\Revit\Addins\" & VersionYear & "\ZenvarexToolsForRevit" & VersionYear & ".bundle\Contents\"
        PerComputerInstallFolder = AppDataPath & "\Autodesk\ApplicationPlugins\ZenvarexToolsForRevit" & VersionYear & ".bundle\Contents\"

        ' This call is required by the designer.
        InitializeComponent()

        ' Rotate the 3D Text 360 degrees on the Y axis in 10 seconds
        RotateStory()

        ' Switches are matched case-insensitively by substring, so "-quiet", "/Quiet" or
        ' "quietmode" all count; the elevated relaunch below passes " -force".
        Dim aCommands As String() = Environment.GetCommandLineArgs()
        QuietInstall = False
        PerformForceUpdate = False
        For Each aCommand As String In aCommands
            If aCommand.ToLower.Contains("quiet") Then
                'Hide form and don't show any more messages
                QuietInstall = True
                Me.Hide()
            End If
            If aCommand.ToLower.Contains("force") Then
                'Force update all files, even if versions SEEM up to date
                PerformForceUpdate = True
            End If
        Next


        '*** Initialize the worker
        BackgroundWorker = New System.ComponentModel.BackgroundWorker
        ' The worker starts before the constructor returns, so DoWork runs alongside window
        ' display and touches controls only through Dispatcher.BeginInvoke.
        BackgroundWorker.RunWorkerAsync()

    End Sub

    'Rotate the 3D models
    Private Sub RotateStory()
        ' Create an rotation about the Y axis.
        Dim myAxisAngleRotation3d As AxisAngleRotation3D = myAngleRotation

        ' Get Each visual in the group of visuals and we will start animating them
        Dim visuals As Visual3DCollection = MainViewport3D.Children
        ' Only children whose exact runtime type is ModelVisual3D are animated, because comparing
        ' GetType with Is rejects subclasses; every such child gets its own transform wrapping the
        ' same shared rotation object.
        For Each visual As Object In visuals
            ' Make sure it's of the type we need.

            If visual.[GetType]() Is GetType(ModelVisual3D) Then
                ' DirectCast is safe here because the exact type was just checked.
                Dim myModelVisual3D As ModelVisual3D = DirectCast(visual, ModelVisual3D)

                ' Set the axis we will rotate about.
                myAxisAngleRotation3d.Axis = New Vector3D(0, 1, 0)

                ' Each matched visual gets a separate RotateTransform3D, but all of them reference
                ' the same AxisAngleRotation3D, so animating its Angle turns every visual
                ' together.
                Dim myRotateTransform3D As New RotateTransform3D()
                myRotateTransform3D.Rotation = myAxisAngleRotation3d
                myModelVisual3D.Transform = myRotateTransform3D

                Dim myDoubleAnimation As New DoubleAnimation()
                ' Set animation to go from 360 degrees to 0 degrees
                myDoubleAnimation.From = myAxisAngleRotation3d.Angle + 360
                myDoubleAnimation.To = myAxisAngleRotation3d.Angle
                myDoubleAnimation.AutoReverse = False

                ' Run animation forever
                myDoubleAnimation.RepeatBehavior = RepeatBehavior.Forever

                ' Make animation 10 seconds long
                myDoubleAnimation.Duration = New Duration((TimeSpan.FromSeconds(10)))

                ' Start the animation 
                Dim myStoryboard As New Storyboard()
                ' The storyboard locates its target by name rather than by reference, so the
                ' rotation must be registered under "myAngleRotation" in the namescope of the
                ' element passed to Begin.
                myStoryboard.Children.Add(myDoubleAnimation)

                ' Name animation
                Storyboard.SetTargetName(myDoubleAnimation, "myAngleRotation")

                ' Set property of an object to animate
                Storyboard.SetTargetProperty(myDoubleAnimation, New PropertyPath(AxisAngleRotation3D.AngleProperty))
                ' Begin(Me) resolves the target name in the window's namescope; each matched
                ' visual starts another storyboard on the same Angle property.
                myStoryboard.Begin(Me)
            End If
        Next

    End Sub

    'File download size has been found
    Private Sub _Downloader_FileDownloadSizeObtained(ByVal iFileSize As Long) Handles MyFileDownload.FileDownloadSizeObtained
        ' Receives the total size and resets progress; Convert.ToInt32 throws OverflowException
        ' for sizes above Int32.MaxValue.
        ProgMax = Convert.ToInt32(iFileSize)
        ProgCurrent = 0
        ' The handlers only set fields and queue UpdateUI, so they do not depend on which thread
        ' raises the downloader's events.
        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
    End Sub

    'File download is complete
    Private Sub _Downloader_FileDownloadComplete() Handles MyFileDownload.FileDownloadComplete
        ' Cancel is disabled until the download loop re-enables it before the next file.
        ProgCurrent = 0
        LabelMessage = "File Download Complete"
        ProgressMessage = ""
        CancelDisable = True
        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
    End Sub

    'There was an error downloading a file
    Private Sub _Downloader_FileDownloadFailed(ByVal ex As System.Exception) Handles MyFileDownload.FileDownloadFailed
        ' Only reports the failure; the worker continues, and a missing version list then falls
        ' back to default versions.
        If Not QuietInstall Then MsgBox("An error has occured during download: " & ex.Message)
    End Sub

    'Download progress has changed
    Private Sub _Downloader_AmountDownloadedChanged(ByVal iNewProgress As Long) Handles MyFileDownload.AmountDownloadedChanged
        ' The total comes from ProgMax as set by the size event, so both halves of the message use
        ' the same formatting.
        ProgressMessage = WebFileDownloader.FormatFileSize(iNewProgress) & " of " & WebFileDownloader.FormatFileSize(ProgMax) & " downloaded"
        ProgCurrent = Convert.ToInt32(iNewProgress)
        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))

    End Sub

    'Download was cancelled
    Private Sub _Downloader_FileDownloadStopped() Handles MyFileDownload.FileDownloadStopped
        ' The download loop checks this flag before each file and after the loop, so a stop ends
        ' the run before any file is copied.
        UpdateCancelled = True
        CancelDisable = True
        LabelMessage = "Update Cancelled"
        ProgCurrent = 0
        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
    End Sub

    ''' <summary>
    ''' Performs the whole update on the worker thread: read versions, build the list of outdated
    ''' libraries, probe write access, download, then copy and record each version; GoTo jumps
    ''' restart or retry parts of this sequence.
    ''' </summary>
    Private Sub BackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker.DoWork
        'Do our update here
        UpdateCancelled = False
        ShowForceUpdate = False
        ProgCurrent = 0
        ProgMax = 100
        ProgressMessage = "Waiting..."
        Dim DocPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        'Create the temp folder for all these downloads
        Dim TempFolder As String = DocPath & "\RFTools Files\Updates\"
        ' My.Computer.FileSystem.CreateDirectory creates any missing parent folders and does
        ' nothing if the folder already exists.
        My.Computer.FileSystem.CreateDirectory(TempFolder)
        ' Keys in this file are the year prefixed to a library name, such as "2017Bridge".
        Dim CurrentUpdateFile As String = TempFolder & "Updates" & VersionYear & ".ini"

        'Read Current versions if they exist
        If System.IO.File.Exists(CurrentUpdateFile) Then
            CurrentVersion_ParameterXfmr = FileRoutines.GetValueFromUpdateIni(VersionYear & "ParameterXfmr", CurrentUpdateFile)
            CurrentVersion_AddIns = FileRoutines.GetValueFromUpdateIni(VersionYear & "AddIns", CurrentUpdateFile)
            CurrentVersion_Bridge = FileRoutines.GetValueFromUpdateIni(VersionYear & "Bridge", CurrentUpdateFile)
            CurrentVersion_FormGraph = FileRoutines.GetValueFromUpdateIni(VersionYear & "FormGraph", CurrentUpdateFile)
            CurrentVersion_Ribbon = FileRoutines.GetValueFromUpdateIni(VersionYear & "Ribbon", CurrentUpdateFile)
        Else
            'Doesn't exist
            FileRoutines.CreateNewUpdateIni()
            ' With no local record, every library is treated as version "1.0.0", so any higher web
            ' version causes it to be downloaded.
            CurrentVersion_ParameterXfmr = "1.0.0"
            CurrentVersion_AddIns = "1.0.0"
            CurrentVersion_Bridge = "1.0.0"
            CurrentVersion_FormGraph = "1.0.0"
            CurrentVersion_Ribbon = "1.0.0"
        End If

        'Download the latest list of updates
        Dim WebUpdateFile As String = TempFolder & "WebUpdates" & VersionYear & ".ini"
        ' The version list is fetched without progress reporting; a failure is shown but not
        ' fatal, and the existence check below decides which versions are used.
        Try
            MyFileDownload = New WebFileDownloader
            MyFileDownload.DownloadFile("https://www.tools-author.example/files/WebUpdates" & VersionYear & ".ini", WebUpdateFile)
        Catch ex As Exception
            If Not QuietInstall Then MsgBox("Error retrieving updates: " & ex.Message, , "Unable To Connect To Web Updates")
        End Try
        'Read Web resource versions if they exist
        If System.IO.File.Exists(WebUpdateFile) Then
            ' Same keys as the local file, so each library is compared key to key.
            WebVersion_ParameterXfmr = FileRoutines.GetValueFromUpdateIni(VersionYear & "ParameterXfmr", WebUpdateFile)
            WebVersion_AddIns = FileRoutines.GetValueFromUpdateIni(VersionYear & "AddIns", WebUpdateFile)
            WebVersion_Bridge = FileRoutines.GetValueFromUpdateIni(VersionYear & "Bridge", WebUpdateFile)
            WebVersion_FormGraph = FileRoutines.GetValueFromUpdateIni(VersionYear & "FormGraph", WebUpdateFile)
            WebVersion_Ribbon = FileRoutines.GetValueFromUpdateIni(VersionYear & "Ribbon", WebUpdateFile)
        Else
            'Doesn't exist
            WebVersion_ParameterXfmr = "1.0.0"
            WebVersion_AddIns = "1.0.0"
            WebVersion_Bridge = "1.0.0"
            WebVersion_FormGraph = "1.0.0"
            WebVersion_Ribbon = "1.0.0"
        End If

        'Now start updating the files
        Dim aFilesToDownload As String()
        ' Counts the entries actually added; it, rather than the array length, decides whether
        ' anything needs updating.
        Dim NumFilesToDownload As Integer

        ' Once set, it stays set for the rest of the run, because every jump back to NewAttempt
        ' keeps it.
        Dim UseAlternateMethod As Boolean = False

' Re-entry point after switching to the alternate method; the list and count are rebuilt from
' scratch each time.
NewAttempt:
        'Downloading and Copying Files
        ReDim Preserve aFilesToDownload(0)
        NumFilesToDownload = 0
        ' A library is added when its web version is newer, when an update is forced, or when the
        ' alternate method is active, which re-adds libraries already current.
        If FileRoutines.IsNewerVersion(WebVersion_ParameterXfmr, CurrentVersion_ParameterXfmr) Or PerformForceUpdate Or UseAlternateMethod Then
            ' Each add resizes the array to hold exactly NumFilesToDownload + 1 items; for
            ' example, three hits give bounds 0 to 2 and Length 3, so Length matches the count
            ' whenever anything was added.
            ReDim Preserve aFilesToDownload(NumFilesToDownload)
            aFilesToDownload(NumFilesToDownload) = VersionYear & "ParameterXfmr.dll"
            NumFilesToDownload += 1
        End If
        If FileRoutines.IsNewerVersion(WebVersion_AddIns, CurrentVersion_AddIns) Or PerformForceUpdate Or UseAlternateMethod Then
            ReDim Preserve aFilesToDownload(NumFilesToDownload)
            aFilesToDownload(NumFilesToDownload) = VersionYear & "AddIns.dll"
            NumFilesToDownload += 1
        End If
        If FileRoutines.IsNewerVersion(WebVersion_Bridge, CurrentVersion_Bridge) Or PerformForceUpdate Or UseAlternateMethod Then
            ReDim Preserve aFilesToDownload(NumFilesToDownload)
            aFilesToDownload(NumFilesToDownload) = VersionYear & "Bridge.dll"
            NumFilesToDownload += 1
        End If
        If FileRoutines.IsNewerVersion(WebVersion_FormGraph, CurrentVersion_FormGraph) Or PerformForceUpdate Or UseAlternateMethod Then
            ReDim Preserve aFilesToDownload(NumFilesToDownload)
            aFilesToDownload(NumFilesToDownload) = VersionYear & "FormGraph.dll"
            NumFilesToDownload += 1
        End If
        ' The ribbon library is added only when newer or forced, not for the alternate method,
        ' because the copy stage never redirects it to the UpdatedLibraries folder.
        If FileRoutines.IsNewerVersion(WebVersion_Ribbon, CurrentVersion_Ribbon) Or PerformForceUpdate Then
            ReDim Preserve aFilesToDownload(NumFilesToDownload)
            aFilesToDownload(NumFilesToDownload) = VersionYear & "Ribbon.dll"
            NumFilesToDownload += 1
        End If

        ' Set after any reported copy failure or missing install folder; it also silences a
        ' repeated ribbon message, and at the end it selects the "Completed With Errors" status.
        Dim SuppressRibbonErrors As Boolean = False

        'Check for updates
        If NumFilesToDownload = 0 Then
            'No updates - update UI and exit
            LabelMessage = "All Files Are Up To Date"
            ' Shows the five installed versions in the fixed order ParameterXfmr, AddIns, Bridge,
            ' FormGraph, Ribbon.
            ProgressMessage = "File versions: " & CurrentVersion_ParameterXfmr & ", " & CurrentVersion_AddIns & ", " & CurrentVersion_Bridge & ", " & CurrentVersion_FormGraph & ", " & CurrentVersion_Ribbon
            CancelDisable = True
            ShowForceUpdate = True
            Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
            ' Skips the final status so UpdateUI does not close the window, leaving the
            ' force-update button available unless the run is quiet.
            GoTo ExitOut
        Else

            'Assume one version of Revit for now
            Try


                Dim CurrentInstallFolder As String
                ' A per-user manifest selects the roaming bundle folder; otherwise the
                ' machine-wide folder under common app data is used.
                If File.Exists(PerUserAddinFolder & "ZenvarexToolsForRevit" & VersionYear & ".addin") Then
                    CurrentInstallFolder = PerUserInstallFolder
                Else
                    CurrentInstallFolder = PerComputerInstallFolder
                End If
                'Make sure user has write access to the files; if no access, try alternate method

                If Not UseAlternateMethod Then
                    'Try to open the files just to check for access.  If the user already (successfully) ran the alternate method, break out of this loop.
                    If File.Exists(TempFolder & VersionYear & "UpdatedLibraries\" & VersionYear & "Bridge.dll") Or File.Exists("C:\RFTools\" & VersionYear & "UpdatedLibraries\" & VersionYear & "Bridge.dll") Then
                        UseAlternateMethod = True
                        GoTo NewAttempt
                    End If

                    ' Each probe opens the temp copy with an exclusive read-write lock and closes
                    ' it at once; only UnauthorizedAccessException switches methods, and any other
                    ' error is ignored.
                    Try
                        Dim fnum As Short
                        fnum = FreeFile()
                        FileOpen(fnum, TempFolder & VersionYear & "ParameterXfmr.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                        FileClose(fnum)
                    Catch ex As Exception
                        If TypeOf ex Is UnauthorizedAccessException Then
                            UseAlternateMethod = True
                            GoTo NewAttempt
                        End If
                    End Try
                    Try
                        Dim fnum As Short
                        fnum = FreeFile()
                        FileOpen(fnum, TempFolder & VersionYear & "AddIns.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                        FileClose(fnum)
                    Catch ex As Exception
                        If TypeOf ex Is UnauthorizedAccessException Then
                            UseAlternateMethod = True
                            GoTo NewAttempt
                        End If
                    End Try
                    Try
                        Dim fnum As Short
                        fnum = FreeFile()
                        FileOpen(fnum, TempFolder & VersionYear & "Bridge.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                        FileClose(fnum)
                    Catch ex As Exception
                        If TypeOf ex Is UnauthorizedAccessException Then
                            UseAlternateMethod = True
                            GoTo NewAttempt
                        End If
                    End Try
                    ' The ribbon library is not probed, matching its exclusion from the alternate
                    ' method.
                    Try
                        Dim fnum As Short
                        fnum = FreeFile()
                        FileOpen(fnum, TempFolder & VersionYear & "FormGraph.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                        FileClose(fnum)
                    Catch ex As Exception
                        If TypeOf ex Is UnauthorizedAccessException Then
                            UseAlternateMethod = True
                            GoTo NewAttempt
                        End If
                    End Try
                End If

                Dim FileNumber As Integer
                ' A fresh downloader is created, so the events and the cancel button attach to the
                ' instance used for the library files.
                MyFileDownload = New WebFileDownloader
                'Get each updated file
                FileNumber = 1
                For Each aFile As String In aFilesToDownload
                    ' A stop during a file sets UpdateCancelled through FileDownloadStopped, and
                    ' the next iteration leaves the loop.
                    If UpdateCancelled Then Exit For
                    CancelDisable = False
                    LabelMessage = "Downloading file " & FileNumber & " of " & aFilesToDownload.Length
                    Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
                    ' Each library is saved under its own name in the temp folder, where the copy
                    ' stage reads it.
                    MyFileDownload.DownloadFileWithProgress("https://www.tools-author.example/files/" & aFile, TempFolder & aFile)
                    FileNumber += 1
                Next
                ' Returns without a final status or quiet close, so the window stays open showing
                ' "Update Cancelled".
                If UpdateCancelled Then Exit Sub

                'Copy files
                'Create needed folders
                Try
                    ' Errors are ignored here; a missing destination is reported later by the
                    ' existence check.
                    My.Computer.FileSystem.CreateDirectory(CurrentInstallFolder)
                    If UseAlternateMethod Then My.Computer.FileSystem.CreateDirectory(TempFolder & VersionYear & "UpdatedLibraries\")
                Catch ex As Exception
                End Try

                FileNumber = 1
                For Each aFile As String In aFilesToDownload
' Retry point for the same file after waiting out a sharing violation; FileNumber is not advanced.
RetryFileAccess:
                    LabelMessage = "Updating File " & FileNumber & " of " & aFilesToDownload.Length
                    Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))

                    Dim FileDestination As String = CurrentInstallFolder & aFile
                    ' Example: in alternate mode "2017Bridge.dll" goes to
                    ' TempFolder\2017UpdatedLibraries\2017Bridge.dll; a library already present
                    ' there keeps going there even in normal mode, and the ribbon always goes to
                    ' the install folder.
                    If (UseAlternateMethod Or File.Exists(TempFolder & VersionYear & "UpdatedLibraries\" & aFile)) AndAlso Not aFile.Contains(VersionYear & "Ribbon") Then FileDestination = TempFolder & VersionYear & "UpdatedLibraries\" & aFile
                    ' In normal mode the destination must already exist as evidence of an install;
                    ' alternate mode skips this check because its folder was created above.
                    If System.IO.File.Exists(FileDestination) Or UseAlternateMethod Then
                        Dim SecondAttempt As Boolean = False
                        Try
                            Dim fnum As Short
                            fnum = FreeFile()
                            ' The same exclusive-lock probe, now on the destination, so a file
                            ' held open elsewhere is detected before copying.
                            FileOpen(fnum, FileDestination, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                            FileClose(fnum)
                        Catch ex As Exception
                            'Catch the first attempt to work with the file.  Try to use the alternate file save method if we can.
                            If TypeOf ex Is UnauthorizedAccessException Then
                                ' Access denied on the ribbon, or while already in alternate mode,
                                ' falls through to the copy attempt, which reports the error.
                                If (Not UseAlternateMethod) And Not (aFile.Contains(VersionYear & "Ribbon")) Then
                                    'This will retry the downloading process, this time using the DOC folder
                                    UseAlternateMethod = True
                                    GoTo NewAttempt
                                End If
                            ElseIf TypeOf ex Is IOException AndAlso (ex.HResult And &HFFFF) = 32 Then
                                'Sharing violation: the file is in use
                                SecondAttempt = True
                            End If
                        End Try
                        ' Polls every three seconds, refreshing the label each time, until the
                        ' destination can be locked.
                        If SecondAttempt Then
                            'File is in use - wait for Revit to be closed, then try again.
                            LabelMessage = "Waiting for user to close Revit before continuing..."
                            Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
                            Thread.Sleep(3000)

                            GoTo RetryFileAccess
                        End If
                        Try
                            'Copy the file
                            File.Copy(TempFolder & aFile, FileDestination, True)
                            ' The version is recorded only after the copy succeeds, so a failed
                            ' copy keeps the old version and the library is offered again next
                            ' run.
                            If aFile.Contains(VersionYear & "ParameterXfmr") Then
                                FileRoutines.WriteValueToIni(CurrentUpdateFile, VersionYear & "ParameterXfmr", WebVersion_ParameterXfmr)
                            ElseIf aFile.Contains(VersionYear & "AddIns") Then
                                FileRoutines.WriteValueToIni(CurrentUpdateFile, VersionYear & "AddIns", WebVersion_AddIns)
                            ElseIf aFile.Contains(VersionYear & "Bridge") Then
                                FileRoutines.WriteValueToIni(CurrentUpdateFile, VersionYear & "Bridge", WebVersion_Bridge)
                            ElseIf aFile.Contains(VersionYear & "FormGraph") Then
                                FileRoutines.WriteValueToIni(CurrentUpdateFile, VersionYear & "FormGraph", WebVersion_FormGraph)
                            ElseIf aFile.Contains(VersionYear & "Ribbon") Then
                                FileRoutines.WriteValueToIni(CurrentUpdateFile, VersionYear & "Ribbon", WebVersion_Ribbon)
                            End If
                        Catch ex As Exception
                            'If we've encountered a file update error for one of our files on the first try, try again with the alternate method.
                            If Not UseAlternateMethod Then
                                ' The first copy failure in normal mode restarts from the
                                ' list-building step with the alternate method, downloading the
                                ' non-ribbon libraries again.
                                UseAlternateMethod = True
                                If Not QuietInstall Then MsgBox("Failed to update using the default method.  This could be caused by lack of admin privileges.  The updater will now attempt the update using an alternate method.", , "Update Alternate Method") 'Visual indicator of this change in method
                                GoTo NewAttempt
                            Else
                                ' In alternate mode, only the ribbon library gets the elevation
                                ' path; other failures just show an error.
                                If aFile.Contains(VersionYear & "Ribbon") Then
                                    If Not SuppressRibbonErrors Then
                                        If Not QuietInstall Then
                                            MsgBox("Tools have been updated, but the ribbon interface has not.  You may need administrator privileges to update this file." + vbCrLf + vbCrLf +
                                                            "You will not be asked to update this file until the next updated version." + vbCrLf + vbCrLf +
                                                            "THIS UPDATER WILL NOW RETRY THE FILE UPDATE AS ADMINISTRATOR." + vbCrLf + vbCrLf +
                                                            "You may also try re-installing the latest version of the application from www.tools-vendor.example" +
                                                                vbCrLf + vbCrLf + ex.Message)
                                            'Next we need to relaunch this file as administrator
                                            'but don't do this if we are already administrator.
                                            If Not PerformForceUpdate Then
                                                ' The ribbon version is recorded before relaunching,
                                                ' and the " -force" argument sets PerformForceUpdate
                                                ' in the new instance, so that instance will not
                                                ' relaunch again.
                                                FileRoutines.WriteValueToIni(CurrentUpdateFile, VersionYear & "Ribbon", WebVersion_Ribbon)
                                                Dim fullProgramPath As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe"
                                                Dim psi As New ProcessStartInfo() With {
                                                    .UseShellExecute = True,
                                                    .Verb = "runas",
                                                    .FileName = fullProgramPath,
                                                    .Arguments = " -force"
                                                    }
                                                ' The "runas" verb with shell execution asks Windows
                                                ' to start the program elevated; a declined prompt
                                                ' throws, and the outer handler reports it.
                                                Process.Start(psi)
                                                'Need to then exit this attempt
                                                QuietInstall = True 'hides message boxes in this update attempt.
                                            End If
                                        End If
                                        ' Also recorded when quiet, so the ribbon is not retried
                                        ' until a newer web version appears.
                                        FileRoutines.WriteValueToIni(CurrentUpdateFile, VersionYear & "Ribbon", WebVersion_Ribbon)
                                    Else
                                        If Not QuietInstall Then MsgBox("There was an error updating the file " & aFile & ".  Try running the Update again or contact support@tools-vendor.example if the problem persists.  You may also try re-installing the latest version of the applications from www.tools-vendor.example" +
                                                              vbCrLf + vbCrLf + ex.Message)
                                        ' Marks the run as having errors and prevents the ribbon
                                        ' prompt from appearing for later files.
                                        SuppressRibbonErrors = True
                                    End If
                                Else
                                    If Not QuietInstall Then MsgBox("There was an error updating the file " & aFile & ".  Try running the Update again or contact support@tools-vendor.example if the problem persists.  You may also try re-installing the latest version of the applications from www.tools-vendor.example" +
                                                          vbCrLf + vbCrLf + ex.Message)
                                    SuppressRibbonErrors = True
                                End If
                            End If
                        End Try
                    Else
                        ' Reached only in normal mode when the destination file is absent, meaning
                        ' no install was found in the chosen bundle folder.
                        If Not QuietInstall Then MsgBox("Unable to locate the install folder on this computer.  Verify that the tools are installed correctly or contact support@tools-vendor.example if the problem persists.", , "Install Files not Found")
                        SuppressRibbonErrors = True
                    End If

                    FileNumber += 1
                Next
            Catch ex As Exception
                ' Any other failure in the update block is reported, and execution then continues
                ' to the final status.
                If Not QuietInstall Then MsgBox("Error: " & ex.Message)
            End Try
        End If

        ' UpdateUI treats both strings as final and closes the window after its message box.
        If SuppressRibbonErrors Then
            LabelMessage = "Update Completed With Errors"
        Else
            LabelMessage = "Finished Update"
        End If
        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
ExitOut:
        ' In quiet mode the window is closed through the dispatcher; otherwise UpdateUI closes it
        ' on a final status, or it stays open after an up-to-date or cancelled result.
        If QuietInstall Then Me.Dispatcher.BeginInvoke(New CloseUIDelegate(AddressOf CloseUI))
    End Sub

    ''' <summary>
    ''' Queued through CloseUIDelegate from the worker so Close runs on the UI thread.
    ''' </summary>
    Private Sub CloseUI()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and copies every shared field into the controls in one pass, so the
    ''' latest values win whenever several updates are queued.
    ''' </summary>
    Private Sub UpdateUI()
        ProgBar.Value = ProgCurrent
        ProgBar.Maximum = ProgMax
        Label1.Content = LabelMessage
        lblProgress.Content = ProgressMessage
        CancelButton.IsEnabled = Not CancelDisable
        ForceUpdateButton.IsEnabled = ShowForceUpdate
        ' These checks compare against the exact strings the worker assigns, so changing either
        ' text requires changing both places.
        If LabelMessage = "Update Completed With Errors" Then
            'Display Error message
            If Not QuietInstall Then MsgBox("Update Completed With Errors", , "BradeRia Updater")
            'Close on OK
            Me.Close()
        ElseIf LabelMessage = "Finished Update" Then
            If Not QuietInstall Then MsgBox("Finished Update", , "BradeRia Updater")
            Me.Close()
        End If

    End Sub


    ''' <summary>
    ''' Nothing happens on completion; closing is driven by the status labels and CloseUI instead.
    ''' </summary>
    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker.RunWorkerCompleted

    End Sub

    'Cancel Download Button
    Private Sub CancelButton_Click_1(sender As Object, e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        ' Nothing until the first download starts; the stop event handler then sets the cancel
        ' flags.
        If MyFileDownload IsNot Nothing Then
            MyFileDownload.StopDownload()
        End If
    End Sub

    'Open Browser on link click
    Private Sub LinkLabel_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LinkLabel.MouseDown
        Try
            ' The address string is handed to the shell, which opens it with the default handler;
            ' any failure is shown instead.
            Process.Start("www.tools-vendor.example")
        Catch ex As Exception
            MsgBox("Unable to open web page.  Please go to www.tools-vendor.example", , "Web error")
        End Try
    End Sub

    'Force Update
    Private Sub ForceUpdateButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ForceUpdateButton.Click
        ' The button is enabled only after the worker ends on an up-to-date result, and the rerun
        ' re-reads versions and treats every library as outdated.
        PerformForceUpdate = True
        BackgroundWorker.RunWorkerAsync()
    End Sub

    'Proxy Settings
    Private Sub ProxyLabel_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ProxyLabel.MouseDown
        ' ShowDialog blocks this window until the proxy dialog closes, while the worker keeps
        ' running.
        Dim ProxySettingsWindow = New ProxySettings()
        ProxySettingsWindow.ShowDialog()
    End Sub

    ' Define a delegate for the BeginInvoke method.
    Private Delegate Sub UpdateUIDelegate()
    ''' <summary>
    ''' Parameterless delegates used with Dispatcher.BeginInvoke to run UpdateUI and CloseUI on the
    ''' UI thread.
    ''' </summary>
    Private Delegate Sub CloseUIDelegate()
End Class
