Imports System.IO
Imports System.Net


Public Class WebFileDownloader
    ''' <summary>
    ''' Response.ContentLength is passed on as the server reports it; for an HTTP response without a
    ''' length header this is -1, so handlers cannot rely on a positive size.
    ''' </summary>
    Public Event FileDownloadSizeObtained(ByVal iFileSize As Long)
    Public Event AmountDownloadedChanged(ByVal iNewProgress As Long)
    Public Event FileDownloadComplete()
    Public Event FileDownloadFailed(ByVal ex As Exception)
    Public Event FileDownloadStopped()

    'Proxy set in the proxy settings window; Nothing uses the system's default
    Public Shared Proxy As IWebProxy
    ''' <summary>
    ''' StopDownload sets this flag and the read loop checks it once per buffer. The loop also
    ''' clears it when it stops a download, so the same instance can be used for a later download.
    ''' </summary>
    Private StopRequested As Boolean

    'Download a file without progress; errors are thrown to the caller
    Public Sub DownloadFile(ByVal URL As String, ByVal Location As String)
        ' DownloadFile uses a WebClient with no events, so a 404 or a network error comes out of
        ' Client.DownloadFile as an exception.
        Dim Client As New WebClient
        ' When the shared Proxy is Nothing the client keeps its own default proxy rather than
        ' being given no proxy.
        If Proxy IsNot Nothing Then Client.Proxy = Proxy
        Client.DownloadFile(URL, Location)
    End Sub

    'Download a file, reporting its size, progress and end through events
    Public Function DownloadFileWithProgress(ByVal URL As String, ByVal Location As String) As Boolean
        ' FS is declared outside the Try so that the Catch can close a file that was opened before
        ' the failure.
        Dim FS As FileStream = Nothing
        Try
            Dim Request As WebRequest = WebRequest.Create(URL)
            If Proxy IsNot Nothing Then Request.Proxy = Proxy
            Using Response As WebResponse = Request.GetResponse()
                RaiseEvent FileDownloadSizeObtained(Response.ContentLength)
                Using Source As Stream = Response.GetResponseStream()
                    ' FileMode.Create truncates any existing file at Location, so a failed or
                    ' stopped download leaves a partial file in its place.
                    FS = New FileStream(Location, FileMode.Create, FileAccess.Write)
                    Dim Buffer(8191) As Byte
                    Dim TotalRead As Long = 0
                    ' Each Read returns up to 8192 bytes and returns 0 only at the end of the
                    ' stream, which ends the loop.
                    Dim Read As Integer = Source.Read(Buffer, 0, Buffer.Length)
                    Do While Read > 0
                        ' The flag is tested after a chunk is read but before it is written, so
                        ' that chunk is dropped. The file keeps only the earlier chunks, and
                        ' FileDownloadStopped is raised instead of FileDownloadComplete.
                        If StopRequested Then
                            StopRequested = False
                            FS.Close()
                            RaiseEvent FileDownloadStopped()
                            Return False
                        End If
                        FS.Write(Buffer, 0, Read)
                        TotalRead += Read
                        ' Progress is the running total, not the chunk size, so the last value
                        ' equals the number of bytes written.
                        RaiseEvent AmountDownloadedChanged(TotalRead)
                        Read = Source.Read(Buffer, 0, Buffer.Length)
                    Loop
                End Using
            End Using
            ' The file is closed before FileDownloadComplete is raised, so handlers can open it at
            ' once.
            FS.Close()
            RaiseEvent FileDownloadComplete()
            Return True
        Catch ex As Exception
            ' Failures are reported through FileDownloadFailed and the False result instead of
            ' being thrown. For example, a 404 makes GetResponse throw a WebException, which ends
            ' up here.
            If FS IsNot Nothing Then FS.Close()
            RaiseEvent FileDownloadFailed(ex)
            Return False
        End Try
    End Function

    'Stop the download in progress
    Public Sub StopDownload()
        StopRequested = True
    End Sub

    'Readable file size, e.g. 1.5 MB
    Public Shared Function FormatFileSize(ByVal Size As Long) As String
        ' Each unit is chosen by the first threshold the size falls under. For example, 1023 gives
        ' "1023 bytes", and 1536 gives 1536 / 1024 = 1.5, shown as "1.5 KB".
        If Size < 1024 Then
            Return Size & " bytes"
        ElseIf Size < 1024 * 1024 Then
            Return (Size / 1024).ToString("0.0") & " KB"
        ElseIf Size < 1024L * 1024 * 1024 Then
            Return (Size / (1024 * 1024)).ToString("0.0") & " MB"
        Else
            ' Gigabytes get two decimals, so 1610612736 gives "1.50 GB".
            Return (Size / (1024L * 1024 * 1024)).ToString("0.00") & " GB"
        End If
    End Function
End Class
