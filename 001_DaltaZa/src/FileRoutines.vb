Imports System.IO


Module FileRoutines
    Const VersionYear As String = "2017"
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

    'True when the web version is newer, compared part by part as numbers (1.0.10 is newer than 1.0.9); text that is no version compares as text
    Public Function IsNewerVersion(ByVal WebVersion As String, ByVal CurrentVersion As String) As Boolean
        Dim Web, Current As Version
        If Version.TryParse(WebVersion, Web) AndAlso Version.TryParse(CurrentVersion, Current) Then Return Web > Current
        Return WebVersion > CurrentVersion
    End Function

    'Writes a new update file holding the versions assumed when it is missing
    Public Sub CreateNewUpdateIni()
        Dim DocPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim UpdateFile As String = DocPath & "\RFTools Files\Updates\Updates" & VersionYear & ".ini"
        Dim lines As New List(Of String)
        lines.Add("[" & VersionYear & "ParameterXfmr]=1.0.0")
        lines.Add("[" & VersionYear & "AddIns]=1.0.0")
        lines.Add("[" & VersionYear & "Bridge]=1.0.0")
        lines.Add("[" & VersionYear & "FormGraph]=1.0.0")
        lines.Add("[" & VersionYear & "Ribbon]=1.0.0")
        File.WriteAllLines(UpdateFile, lines, System.Text.Encoding.Unicode)
    End Sub

    'Replaces the value if the ini and the value exist, adds it if the value doesn't, creates the ini if it doesn't exist
    Public Sub WriteValueToIni(ByVal IniFile As String, ByVal ParameterName As String, ByVal Value As String)
        Dim lines As New List(Of String)
        If File.Exists(IniFile) Then
            lines.AddRange(File.ReadAllLines(IniFile))
        End If
        Dim IndexOfParameter As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            If lines(i).Contains("[" & ParameterName & "]=") Then
                IndexOfParameter = i
                Exit For
            End If
        Next
        If IndexOfParameter = -1 Then
            lines.Add("[" & ParameterName & "]=" & Value)
        Else
            lines(IndexOfParameter) = "[" & ParameterName & "]=" & Value
        End If
        File.WriteAllLines(IniFile, lines, System.Text.Encoding.Unicode)
    End Sub
End Module
