Imports System.IO

Public Class RFOptionsForm

    ' The settings file the ribbon reads at every start. Where it holds [UseNetworkSettings]=true the
    ' ribbon reads every other key from [NetworkSettingsFilePath], so the form reads and writes that file.
    Dim mySettingsFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\RFTools Files\"
    Dim myIniPath As String

    Private Sub RFOptionsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        myIniPath = mySettingsFolder & "RFSettings.ini"
        If FileRoutines.GetValueFromUpdateIni("UseNetworkSettings", myIniPath).ToLower = "true" Then
            myIniPath = FileRoutines.GetValueFromUpdateIni("NetworkSettingsFilePath", myIniPath)
        End If

        ' A missing key or any value but "false" means the button is shown, as in the ribbon.
        For Each ShowButtonBox As CheckBox In ButtonsGroupBox.Controls
            ShowButtonBox.Checked = FileRoutines.GetValueFromUpdateIni(ShowButtonBox.Name, myIniPath).ToLower <> "false"
        Next
        ToolBarNameBox.Text = FileRoutines.GetValueFromUpdateIni("ToolBarName", myIniPath)
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Directory.CreateDirectory(mySettingsFolder)
        For Each ShowButtonBox As CheckBox In ButtonsGroupBox.Controls
            FileRoutines.WriteValueToIni(myIniPath, ShowButtonBox.Name, CStr(ShowButtonBox.Checked))
        Next
        FileRoutines.WriteValueToIni(myIniPath, "ToolBarName", ToolBarNameBox.Text)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub
End Class
