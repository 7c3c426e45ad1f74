Imports System.IO
Imports System.Net
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit makes a new instance for each test, so each test gets its own listener, port, temp folder
''' and payload, and Dispose removes them afterwards.
''' </summary>
Public Class WebFileDownloaderTests
    Implements IDisposable

    Private ReadOnly Listener As New HttpListener
    Private ReadOnly BaseUrl As String
    Private ReadOnly Payload As Byte()
    ''' <summary>
    ''' The GUID keeps separate runs from sharing or deleting each other's folders.
    ''' </summary>
    Private ReadOnly TempDir As String = Path.Combine(Path.GetTempPath(), "DaltaZaTests_" & Guid.NewGuid().ToString("N"))

    'Serves /file.dll (Payload) and 404 for anything else on 127.0.0.1
    Public Sub New()
        Directory.CreateDirectory(TempDir)
        ' 1 MiB is 1048576 bytes, far more than the downloader's 8192-byte buffer, so a download
        ' raises several progress events.
        Payload = New Byte(1024 * 1024 - 1) {}
        ' The fixed seed gives the same bytes on every run.
        Dim Rnd As New Random(7)
        Rnd.NextBytes(Payload)
        ' Binding to port 0 lets the system pick a free port. The probe is stopped so the
        ' HttpListener can take that port.
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        BaseUrl = "http://127.0.0.1:" & Port & "/"
        ' HttpListener prefixes must end with "/", which BaseUrl does.
        Listener.Prefixes.Add(BaseUrl)
        Listener.Start()
        ' Serve runs on a background thread so it cannot keep the test process alive once the
        ' tests end.
        Dim Server As New Thread(AddressOf Serve)
        Server.IsBackground = True
        Server.Start()
    End Sub

    Private Sub Serve()
        ' Closing the listener in Dispose ends this loop: GetContext then throws, and the outer
        ' Catch exits.
        Do While Listener.IsListening
            Try
                Dim Context As HttpListenerContext = Listener.GetContext()
                ' The inner Try keeps the server running when a client stops reading partway,
                ' which the stopped-download test does.
                Try
                    If Context.Request.Url.AbsolutePath = "/file.dll" Then
                        ' Setting ContentLength64 is what lets the downloader report the exact
                        ' size through FileDownloadSizeObtained.
                        Context.Response.ContentLength64 = Payload.Length
                        ' 1048576 / 16384 gives 64 writes; Math.Min only matters if the length is
                        ' not a multiple of 16384.
                        For i As Integer = 0 To Payload.Length - 1 Step 16384
                            Context.Response.OutputStream.Write(Payload, i, Math.Min(16384, Payload.Length - i))
                        Next
                    Else
                        ' The 404 makes the client's GetResponse and WebClient.DownloadFile throw
                        ' a WebException.
                        Context.Response.StatusCode = 404
                    End If
                    Context.Response.Close()
                Catch
                    'The client went away (stopped download)
                End Try
            Catch
                Exit Do
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Close stops the listener, which ends the Serve thread's loop.
        Listener.Close()
        ' The recursive delete also removes the files the tests downloaded into TempDir.
        Directory.Delete(TempDir, True)
    End Sub

    ''' <summary>
    ''' Recorder counts the downloader's events through Handles clauses. RaiseEvent calls the
    ''' handlers synchronously, so every count is final once the download call returns.
    ''' </summary>
    Private Class Recorder
        Public WithEvents D As New WebFileDownloader
        ''' <summary>
        ''' -1 marks that the size event was never raised.
        ''' </summary>
        Public SizeObtained As Long = -1
        Public Progress As New List(Of Long)
        Public Completed, Stopped As Integer
        Public Failed As Exception
        Public StopAtFirstProgress As Boolean
        Private Sub OnSize(ByVal iFileSize As Long) Handles D.FileDownloadSizeObtained
            SizeObtained = iFileSize
        End Sub
        Private Sub OnProgress(ByVal iNewProgress As Long) Handles D.AmountDownloadedChanged
            Progress.Add(iNewProgress)
            ' Stopping from inside the first progress handler sets the flag after chunk one is
            ' written. The next chunk is read and then dropped, so only one progress value is
            ' recorded.
            If StopAtFirstProgress Then D.StopDownload()
        End Sub
        Private Sub OnComplete() Handles D.FileDownloadComplete
            Completed += 1
        End Sub
        Private Sub OnFailed(ByVal ex As Exception) Handles D.FileDownloadFailed
            Failed = ex
        End Sub
        Private Sub OnStopped() Handles D.FileDownloadStopped
            Stopped += 1
        End Sub
    End Class

    <Fact>
    Public Sub DownloadWithProgress_BringsSameBytes_ProgressEndsAtSize_RaisesComplete()
        Dim R As New Recorder
        Dim Target As String = Path.Combine(TempDir, "file.dll")
        R.D.DownloadFileWithProgress(BaseUrl & "file.dll", Target)
        Assert.Null(R.Failed)
        Assert.Equal(Payload, File.ReadAllBytes(Target))
        Assert.Equal(CLng(Payload.Length), R.SizeObtained)
        ' More than one progress event is expected because the payload exceeds one buffer.
        Assert.True(R.Progress.Count > 1)
        ' The last running total must equal the reported size, which shows that every byte was
        ' counted.
        Assert.Equal(R.SizeObtained, R.Progress.Last())
        Assert.Equal(1, R.Completed)
        Assert.Equal(0, R.Stopped)
    End Sub

    <Fact>
    Public Sub MissingFile_RaisesFailed_NotComplete_AndDownloadFileThrows()
        Dim R As New Recorder
        ' The server answers 404 for this path, so the downloader raises Failed and never raises
        ' Complete.
        R.D.DownloadFileWithProgress(BaseUrl & "missing.dll", Path.Combine(TempDir, "missing.dll"))
        Assert.NotNull(R.Failed)
        Assert.Equal(0, R.Completed)
        ' DownloadFile, unlike the progress variant, lets the WebException reach the caller.
        Assert.Throws(Of WebException)(Sub() R.D.DownloadFile(BaseUrl & "missing.ini", Path.Combine(TempDir, "missing.ini")))
    End Sub

    <Fact>
    Public Sub StopDownload_DuringDownload_RaisesStopped_NotComplete()
        Dim R As New Recorder With {.StopAtFirstProgress = True}
        R.D.DownloadFileWithProgress(BaseUrl & "file.dll", Path.Combine(TempDir, "file.dll"))
        Assert.Equal(1, R.Stopped)
        Assert.Equal(0, R.Completed)
        Assert.Null(R.Failed)
        ' Only the first chunk's total is recorded, which is below the 1048576-byte payload.
        Assert.True(R.Progress.Last() < Payload.Length)
    End Sub
End Class

Public Class FileRoutinesTests
    ''' <summary>
    ''' This is the folder CreateNewUpdateIni writes into, inside the real Documents folder.
    ''' </summary>
    Private ReadOnly UpdatesFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\RFTools Files\Updates\"

    <Fact>
    Public Sub WrittenVersion_OverNewUpdateIni_IsReadBack_AndOtherKeysStay()
        ' CreateNewUpdateIni does not create its folder, and File.WriteAllLines would throw if the
        ' folder were missing.
        Directory.CreateDirectory(UpdatesFolder)
        Dim Ini As String = UpdatesFolder & "Updates2017.ini"
        ' This overwrites any existing Updates2017.ini with the five keys, each set to 1.0.0.
        FileRoutines.CreateNewUpdateIni()
        ' The existing line is replaced in place, so the file still has five lines.
        FileRoutines.WriteValueToIni(Ini, "2017Bridge", "1.0.5")
        ' The value is read from character Len("2017Bridge") + 4 = 14, the first character after
        ' the 13-character "[2017Bridge]=".
        Assert.Equal("1.0.5", FileRoutines.GetValueFromUpdateIni("2017Bridge", Ini))
        For Each Key As String In {"2017ParameterXfmr", "2017AddIns", "2017FormGraph", "2017Ribbon"}
            Assert.Equal("1.0.0", FileRoutines.GetValueFromUpdateIni(Key, Ini))
        Next
        Assert.Equal(5, File.ReadAllLines(Ini).Length)
    End Sub

    <Fact>
    Public Sub WriteValueToIni_CreatesMissingFile_AppendsMissingKey_MissingReadsEmpty()
        ' A unique temp name makes sure the file does not exist before the test.
        Dim Ini As String = Path.Combine(Path.GetTempPath(), "DaltaZaIni_" & Guid.NewGuid().ToString("N") & ".ini")
        Try
            ' A missing file makes Dir return "", so the read gives "" without opening anything.
            Assert.Equal("", FileRoutines.GetValueFromUpdateIni("2017Bridge", Ini))
            FileRoutines.WriteValueToIni(Ini, "2017Bridge", "1.0.1")
            FileRoutines.WriteValueToIni(Ini, "2017Ribbon", "1.0.2")
            ' Keys not yet in the file are appended in the order they are written.
            Assert.Equal({"[2017Bridge]=1.0.1", "[2017Ribbon]=1.0.2"}, File.ReadAllLines(Ini))
            ' A key absent from an existing file also reads as "".
            Assert.Equal("", FileRoutines.GetValueFromUpdateIni("2017AddIns", Ini))
        Finally
            File.Delete(Ini)
        End Try
    End Sub
End Class
