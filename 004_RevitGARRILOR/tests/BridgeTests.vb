Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Revit.GARRILOR
Imports Xunit

' The tests share HOME (MyDocuments) and the console.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs a command as the host would, drives its dialog through the timer in RunCommand,
''' and checks the result, the message box captions, the console output or the settings files.
''' </summary>
Public Class BridgeTests
    ' Captions of the message boxes the dialogs showed; the test closes them.
    Private ReadOnly Captions As New List(Of String)

    ' Runs a command as the host does. While its dialog is open a timer closes every message box,
    ' plays the steps on the dialog one after another, then closes the dialog.
    Private Function RunCommand(command As IExternalCommand, ParamArray steps() As Action(Of Form)) As Result
        ' nextStep is the index of the next step to play.
        Dim nextStep As Integer = 0
        ' busy stays True from the moment a step is posted until it returns, so later ticks
        ' neither start another step nor close the dialog under it.
        Dim busy As Boolean = False
        ' The timer is started before Execute so that it can act on whatever dialog the command
        ' opens during the call.
        Dim timer As New Timer With {.Interval = 150}
        AddHandler timer.Tick,
            Sub()
                Dim forms = Application.OpenForms.Cast(Of Form)().ToList()
                ' Any open form that is neither of the two dialog types counts as a message box.
                ' Message boxes are closed before any step runs, so a step that opened one can
                ' continue.
                Dim box = forms.FirstOrDefault(Function(f) Not TypeOf f Is LicenseInfoForm AndAlso Not TypeOf f Is RFOptionsForm)
                If box IsNot Nothing Then
                    ' Captions are kept in the order the boxes were closed, so a test can count
                    ' them.
                    Captions.Add(box.Text)
                    ' Released from its owner now: under Mono a box finalized after its owner
                    ' crashes the run.
                    box.Owner = Nothing
                    box.Close()
                ElseIf forms.Count > 0 AndAlso Not busy Then
                    busy = True
                    ' With no message box open, the first open form is taken to be the command's
                    ' dialog.
                    Dim dialog = forms(0)
                    If nextStep < steps.Length Then
                        ' Posted, not run in the tick: Mono fires no tick while one runs, and a
                        ' step may open a modal message box.
                        Dim [step] = steps(nextStep)
                        ' The index moves on before the step is posted, so a later tick cannot
                        ' play the same step twice.
                        nextStep += 1
                        dialog.BeginInvoke(Sub()
                                               [step](dialog)
                                               ' busy is cleared only after the step returns, which
                                               ' may be after later ticks have closed a message box
                                               ' the step opened.
                                               busy = False
                                           End Sub)
                    Else
                        ' When no steps are left, closing the dialog lets Execute finish. With no
                        ' steps given, the dialog is closed at the first tick that finds it.
                        dialog.Close()
                    End If
                End If
            End Sub
        timer.Start()
        Try
            Return command.Execute(New ExternalCommandData(), "", New ElementSet())
        Finally
            ' Disposing the timer in Finally stops it even if Execute throws, so it cannot act on
            ' a later test's forms.
            timer.Dispose()
        End Try
    End Function

    Private Shared Function Find(form As Form, name As String) As Control
        ' Searching all children finds controls inside group boxes. A missing name makes the (0)
        ' index throw, which fails the test.
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Shared Function ConsoleOf(run As Action) As String
        ' The original writer is restored in Finally so that a failing run does not leave later
        ' tests writing into this StringWriter.
        Dim original = Console.Out
        Dim output As New StringWriter()
        Console.SetOut(output)
        Try
            run()
        Finally
            Console.SetOut(original)
        End Try
        Return output.ToString()
    End Function

    <Fact>
    Public Sub UnlicensedLauncherShowsLicensingDialogAndLoadsNoLibrary()
        Dim loaded As New List(Of String)
        ' This records the name of every assembly loaded while the command runs.
        Dim onLoad As AssemblyLoadEventHandler = Sub(s, e) loaded.Add(e.LoadedAssembly.GetName().Name)
        Dim dialog As Form = Nothing
        AddHandler AppDomain.CurrentDomain.AssemblyLoad, onLoad
        Try
            Assert.Equal(Result.Succeeded, RunCommand(New UpdateCreate3DViews(), Sub(f) dialog = f))
        Finally
            RemoveHandler AppDomain.CurrentDomain.AssemblyLoad, onLoad
        End Try
        Assert.IsType(Of LicenseInfoForm)(dialog)
        ' The test passes only if no assembly named 2017AddIns was loaded during the run.
        Assert.DoesNotContain("2017AddIns", loaded)
    End Sub

    <Fact>
    Public Sub UnlicensedParameterLinkerRunsTheLibraryWithUpdateOnly()
        Dim result As Result
        Dim output = ConsoleOf(Sub() result = RunCommand(New UpdatePLinker()))
        Assert.Equal(Result.Succeeded, result)
        ' The text after "mode: " is the message argument the command passed on.
        Assert.Contains("PLinker stand-in ran with mode: UpdateOnly", output)
    End Sub

    <Fact>
    Public Sub LicensingDialogGivesRequestCodeAndDomainAndRefusesWrongAndEmptyCodes()
        Dim requestCode As String = "", networkRequest As String = ""
        Dim result = RunCommand(New UpdateLicenseInfo(),
            Sub(f)
                ' Each step runs on a later tick, after any message box from the step before it
                ' has been closed.
                CType(Find(f, "RequestCodeButton"), Button).PerformClick()
                requestCode = Find(f, "RequestCodeBox").Text
            End Sub,
            Sub(f)
                ' A wrong code is refused, which shows one message box with the licensing caption;
                ' the empty code in the next step shows a second one.
                Find(f, "RegCodeEntry").Text = "0123ABCD"
                CType(Find(f, "ActivateRegistrationButton"), Button).PerformClick()
            End Sub,
            Sub(f)
                Find(f, "RegCodeEntry").Text = ""
                CType(Find(f, "ActivateRegistrationButton"), Button).PerformClick()
            End Sub,
            Sub(f)
                ' Still open: a refused code leaves the dialog (and the machine) unlicensed.
                CType(Find(f, "RequestNetworkKeyButton"), Button).PerformClick()
                networkRequest = Find(f, "RequestCodeBox").Text
            End Sub)
        Assert.Equal(Result.Succeeded, result)
        ' Upper-case hex pairs followed by the shift digit, D to F.
        Assert.Matches("^([0-9A-F]{2})+[D-F]$", requestCode)
        ' Exactly two boxes with this caption are expected, one for each refused code.
        Assert.Equal(2, Captions.Where(Function(c) c = "BradeRia Licensing").Count())
        Assert.Equal("Domain: '" & Environment.UserDomainName & "'", networkRequest)
    End Sub

    <Fact>
    Public Sub AshraeViewerBesideTheBridgeRuns()
        Dim result As Result
        Dim output = ConsoleOf(Sub() result = RunCommand(New UpdateAshraeViewer()))
        Assert.Equal(Result.Succeeded, result)
        Assert.Contains("AshraeViewer stand-in ran", output)
    End Sub

    ''' <summary>
    ''' There are 17 keys here; with the ToolBarName line and the line written before the run, that
    ''' makes 19 lines.
    ''' </summary>
    Private Shared ReadOnly ShowButtonKeys As String() = {"ParameterTransformer", "3DSections", "ParameterScheduler", "ProjectSetup",
        "ParameterLinker", "DraftXL", "ProjectFolder", "RayCastTools", "ZoomSelection", "OpenCADLink", "Circuiting", "FreeMove",
        "SpaceAndZoneTools", "TagLightFixture", "ElecFixtCktTagger", "GetUpdates", "Licensing"}

    Private Shared Function SettingsFile() As String
        ' Personal is the same folder as MyDocuments, which RFOptionsForm uses.
        Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "RFTools Files")
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, "RFSettings.ini")
    End Function

    Private Shared Function Checked(f As Form, key As String) As Boolean
        Return CType(Find(f, "ShowButton_" & key), CheckBox).Checked
    End Function

    <Fact>
    Public Sub CustomizeToolbarSavesEveryKeyKeepsOtherLinesAndShowsTheSavedState()
        Dim ini = SettingsFile()
        ' An unrelated line is written first to check that saving keeps it.
        File.WriteAllLines(ini, {"[CreatedByInstallManager2017]=True"}, Text.Encoding.Unicode)
        RunCommand(New ConfigureToolbar(),
            Sub(f)
                CType(Find(f, "ShowButton_3DSections"), CheckBox).Checked = False
                CType(Find(f, "ShowButton_FreeMove"), CheckBox).Checked = False
                Find(f, "ToolBarNameBox").Text = "Office Tools"
                CType(Find(f, "SaveButton"), Button).PerformClick()
            End Sub)
        Dim lines = File.ReadAllLines(ini)
        ' WriteValueToIni replaces a line in place or appends a new one and never reorders, so the
        ' first line stays at index 0.
        Assert.Equal("[CreatedByInstallManager2017]=True", lines(0))
        For Each key In ShowButtonKeys
            ' CStr of a Boolean writes "True" or "False", which is the text expected here.
            Dim shown = If(key = "3DSections" OrElse key = "FreeMove", "False", "True")
            Assert.Contains("[ShowButton_" & key & "]=" & shown, lines)
        Next
        Assert.Contains("[ToolBarName]=Office Tools", lines)
        ' 1 existing line + 17 ShowButton keys + 1 ToolBarName line = 19.
        Assert.Equal(19, lines.Length)

        ' Opened again it shows the saved state; Cancel writes nothing.
        Dim unticked As New List(Of String), name As String = ""
        RunCommand(New ConfigureToolbar(),
            Sub(f)
                unticked.AddRange(ShowButtonKeys.Where(Function(k) Not Checked(f, k)))
                name = Find(f, "ToolBarNameBox").Text
                Find(f, "ToolBarNameBox").Text = "Changed"
                ' CloseButton only closes the form, so the changed name is never written.
                CType(Find(f, "CloseButton"), Button).PerformClick()
            End Sub)
        Assert.Equal({"3DSections", "FreeMove"}, unticked)
        Assert.Equal("Office Tools", name)
        ' The file is compared line by line with the state after the first save, which shows that
        ' Cancel wrote nothing.
        Assert.Equal(lines, File.ReadAllLines(ini))
    End Sub

    <Fact>
    Public Sub CustomizeToolbarUsesTheNetworkSettingsFileAndHidesOnlyOnFalse()
        Dim networkIni = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' The form hides a button only when the value, lower-cased, equals "false". So "FALSE"
        ' unticks DraftXL, while "no" leaves Circuiting ticked.
        File.WriteAllLines(networkIni, {"[ShowButton_DraftXL]=FALSE", "[ShowButton_Circuiting]=no"}, Text.Encoding.Unicode)
        ' With UseNetworkSettings set to True, the form reads and writes the file named by
        ' NetworkSettingsFilePath instead of this one.
        Dim local = {"[UseNetworkSettings]=True", "[NetworkSettingsFilePath]=" & networkIni}
        File.WriteAllLines(SettingsFile(), local, Text.Encoding.Unicode)
        Dim draftXL, circuiting As Boolean
        RunCommand(New ConfigureToolbar(),
            Sub(f)
                draftXL = Checked(f, "DraftXL")
                circuiting = Checked(f, "Circuiting")
                CType(Find(f, "SaveButton"), Button).PerformClick()
            End Sub)
        Assert.False(draftXL)
        Assert.True(circuiting)
        Dim lines = File.ReadAllLines(networkIni)
        File.Delete(networkIni)
        ' Saving rewrites both lines in place using CStr's casing, so "FALSE" becomes "False" and
        ' "no" becomes "True".
        Assert.Equal("[ShowButton_DraftXL]=False", lines(0))
        Assert.Equal("[ShowButton_Circuiting]=True", lines(1))
        ' The local file stays exactly as written, because the save went only to the network file.
        Assert.Equal(local, File.ReadAllLines(SettingsFile()))
    End Sub
End Class
