Imports System.IO


Module FileRoutines
    Const VersionYear As Integer = 2017
    Const Yearnum As Integer = 17
    Public Function GetValueFromUpdateIni(ByVal ParameterName As String, ByVal INIPathToRead As String) As String
        Dim returnThis As String
        returnThis = ""
        If Dir(INIPathToRead) <> "" Then
            Dim fileLines As Array
            Dim lines As New List(Of String)
            fileLines = File.ReadAllLines(INIPathToRead)
            lines.AddRange(fileLines)
            Array.Clear(fileLines, 0, fileLines.Length)
            For i As Integer = 0 To lines.Count - 1
                If InStr(lines(i), "[" & ParameterName & "]" & "=") <> 0 Then
                    returnThis = Mid(lines(i), Len(ParameterName) + 4)
                    Exit For
                End If
            Next
        End If
        GetValueFromUpdateIni = returnThis
    End Function
    Public Sub WriteValueToIni(ByVal IniFile As String, ByVal ParameterName As String, ByVal Value As String)
        ' A key already in the file is replaced on its own line, a missing one appended, other lines
        ' kept; the file is created when missing and written as Unicode, as the other ini writers do.
        Dim lines As New List(Of String)
        If File.Exists(IniFile) Then
            lines.AddRange(File.ReadAllLines(IniFile))
        End If
        Dim keyLine As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            If InStr(lines(i), "[" & ParameterName & "]=") <> 0 Then
                keyLine = i
                Exit For
            End If
        Next
        If keyLine = -1 Then
            lines.Add("[" & ParameterName & "]=" & Value)
        Else
            lines(keyLine) = "[" & ParameterName & "]=" & Value
        End If
        File.WriteAllLines(IniFile, lines, System.Text.Encoding.Unicode)
    End Sub
    Public Function FileInUse(ByVal sFile As String) As Boolean
        'checks for the existence of the file
        If File.Exists(sFile) Then
            Try
                'Get a free handle
                Dim intFileNum As Short = FreeFile()
                'Try to open the file
                FileOpen(intFileNum, sFile,
                OpenMode.Binary,
                OpenAccess.ReadWrite,
                OpenShare.LockReadWrite
                )

                'if it reaches this far
                'then close the file
                'and return false.
                FileClose(intFileNum)

            Catch ex As Exception
                Return True
            End Try
        End If
    End Function
    Public Function GetInquiry() As Integer

        Dim licensetype As Integer
        licensetype = Mac2.status(CStr(Yearnum), False)

        If licensetype = 3 Then
            Dim info As New LicenseInfoForm
            info.ShowDialog()
        End If

        Return licensetype
    End Function
    Public Sub GetFileUpdates(ByVal UpdaterPath As String, ByVal NetworkDLLPath As String)

        If Not Environment.UserDomainName.ToUpper().Contains("GARNETRA") Then
            Exit Sub
        End If

        Dim instance As New CommonRoutines()
        Dim CanWeUpdate As String
        CanWeUpdate = instance.GetValueFromIni("IsConnectedToNetworkInstall")

        If CanWeUpdate <> "False" Then

            If FileInUse(UpdaterPath) Then
                Exit Sub
            End If

            Dim updaterpathtime As DateTime
            Dim networkdlllasttime As DateTime
            updaterpathtime = File.GetLastWriteTime(UpdaterPath)

            'lets double check that the file exists and it's accessible
            If Dir(NetworkDLLPath) <> "" Then
                Try
                    networkdlllasttime = File.GetLastWriteTime(NetworkDLLPath)
                Catch ex As Exception
                    MsgBox("Invalid Network Path.")
                End Try

                Select Case DateTime.Compare(updaterpathtime, networkdlllasttime)

                    Case -1
                        FileCopy(NetworkDLLPath, UpdaterPath)
                    Case 1
                    Case 0
                        ' the dates are the same. don't bother doing anything
                End Select
            End If

        End If

    End Sub
End Module
