Imports System.Net


Public Class ProxySettings

    'Use the entered proxy for the downloads
    Private Sub OKButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OKButton.Click
        Try
            Dim NewProxy As New WebProxy(AddressBox.Text, CInt(PortBox.Text))
            If UserBox.Text <> "" Then NewProxy.Credentials = New NetworkCredential(UserBox.Text, PasswordBox1.Password)
            WebFileDownloader.Proxy = NewProxy
            Me.DialogResult = True
        Catch ex As Exception
            MsgBox("Invalid proxy settings: " & ex.Message, , "Proxy Settings")
        End Try
    End Sub

    'Cancel leaves the proxy as it was (IsCancel closes the window)
End Class
