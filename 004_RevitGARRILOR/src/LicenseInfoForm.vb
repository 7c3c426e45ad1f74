' Drives the license dialog: the user generates a request code from this machine's MAC string,
' mails it out, then pastes back a registration code. That code is checked first as an individual
' license and then as a network license. The handlers share only the two constants: the four-digit
' version year shown in mail subjects, and the two-digit year passed to the Mac2 calls and
' embedded in the request code. On load, a registered status hides the registration controls.
' Other handlers open the purchase page, request a network key by domain name, or extract and
' launch an embedded site-key program.
Imports System.IO

Public Class LicenseInfoForm

    ''' <summary>
    ''' Appears only in mail subjects as the product version.
    ''' </summary>
    Const VersionYear = 2017
    ''' <summary>
    ''' Passed to every Mac2 license call and hex-encoded into the request code, so it must match
    ''' what the registration side expects.
    ''' </summary>
    Const Yearnum = 17

    Private Sub RequestCodeButton_Click(sender As Object, e As EventArgs) Handles RequestCodeButton.Click
        Dim ms As String = Mac2.GetMAC()
        Dim mss As String = ""

        ' Walks the MAC string backwards from its 22nd character to its 1st and skips any
        ' character equal to its third. Each kept character gets two random hex digits in front,
        ' each from 0 to E because Int(15*Rnd()) tops out at 14.
        For k = 1 To 22
            If Mid(ms, 23 - k, 1) <> Mid(ms, 3, 1) Then
                mss = mss + Hex(Int(15 * Rnd()))
                mss = mss + Hex(Int(15 * Rnd()))
                mss = mss + Mid(ms, 23 - k, 1)
            End If
        Next

        'add the encryption year
        Dim yearCode As String
        yearCode = Hex(Yearnum)
        ' Splices the two year digits in after the first character and before the last. With
        ' Yearnum 17, Hex gives "11", so "ABCDEF" becomes "A1BCDE1F".
        mss = Mid(mss, 1, 1) & Mid(yearCode, 1, 1) & Mid(mss, 2, Len(mss) - 2) & Mid(yearCode, 2, 1) & Mid(mss, Len(mss), 1)

        Dim mssba() As Byte = Mac2.HexStringToByteArray(mss)

        ' The shift is 1, 2 or 3. Adding 12 before Hex turns it into the single digit D, E or F,
        ' so the suffix is always exactly one character.
        Dim shiftAmount As Integer = CInt(Int(Rnd() * 3) + 1)
        mssba = Mac2.CircularBitShiftLeft(mssba, shiftAmount)
        ' add the shift amount
        mss = Mac2.ByteArrayToHexString(mssba) & Hex(shiftAmount + 12)

        mss = mss.ToUpper
        RequestCodeLabel.Visible = True
        ' The note label follows the request label's visibility rather than being set on its own.
        ActivationNoteLabel.Visible = RequestCodeLabel.Visible
        RequestLinkLabel.Visible = True
        RequestCodeBox.Visible = True
        RequestCodeBox.Text = mss

        Dim mssVer As String = CStr(VersionYear)
        Try
            ' The code is also left in the text box, so RequestLinkLabel can resend it if the mail
            ' client fails or is closed.
            System.Diagnostics.Process.Start("mailto:support@zenvarexprojects.com?" & "subject=ZenvaRex Tools for Revit " & mssVer & " Registration: " & mss)
        Catch ex As Exception
            MsgBox("Unable to start email.  Please send Registration request code: " & mss & " to support@zenvarexprojects.com", 0, "Email error")
        End Try

    End Sub


    Private Sub ActivateRegistrationButton_Click(sender As Object, e As EventArgs) Handles ActivateRegistrationButton.Click
        Dim RCEntry As String = Trim(RegCodeEntry.Text)

        Try
            ' The network check runs only when the individual check does not return "Success". An
            ' exception from any Mac2 call lands in the same incorrect-registration message as a
            ' plain mismatch.
            If (Mac2.IsIndividualLicense(RCEntry, Yearnum) = "Success") Then
                Mac2.setREG(RCEntry, CStr(Yearnum))
                Mac2.CheckOrCreateProc(CStr(Yearnum))
                ' The form closes only after a match; a failure leaves it open for another
                ' attempt.
                Me.Close()
            ElseIf (Mac2.IsNetworkLicense(RCEntry, Yearnum) = "Success") Then
                Mac2.setNetKeyREG(RCEntry, CStr(Yearnum))
                Me.Close()
            Else
                MsgBox("Incorrect registration.  Verify that the Registration Code entered was created from an activation request code generated from this machine.  Contact support@zenvarexprojects.com for more information.", 0, "BradeRia Licensing")
            End If
        Catch ex As Exception
            MsgBox("Incorrect registration.  Verify that the Registration Code entered was created from an activation request code generated from this machine.  Contact support@zenvarexprojects.com for more information.", 0, "BradeRia Licensing")
        End Try
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub PurchaseButton_Click(sender As Object, e As EventArgs) Handles PurchaseButton.Click
        Try
            System.Diagnostics.Process.Start("www.zenvarexprojects.com")
        Catch ex As Exception
            MsgBox("Unable to open web page.  Please go to www.zenvarexprojects.com", 0, "Web error")
        End Try

    End Sub

    Private Sub LicenseInfoForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A status of 1 hides the purchase, request and activation controls and shows the
        ' registered label. Any other value leaves the designer's default layout untouched.
        If Mac2.get_status(CStr(Yearnum), True) = 1 Then
            IsRegisteredLabel.Visible = True
            RegCodeLabel.Visible = False
            Label1.Visible = False
            Label2.Visible = False
            Label3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            Label7.Visible = False
            PurchaseButton.Visible = False
            RequestCodeButton.Visible = False
            RequestNetworkKeyButton.Visible = False
            RegCodeEntry.Visible = False
            NotRegisteredLabel.Visible = False
            ActivateRegistrationButton.Visible = False

        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            System.Diagnostics.Process.Start("www.zenvarexprojects.com")
        Catch ex As Exception
            MsgBox("Unable to open web page.  Please go to www.zenvarexprojects.com", 0, "Web error")
        End Try
    End Sub

    Private Sub RequestNetworkKeyButton_Click(sender As Object, e As EventArgs) Handles RequestNetworkKeyButton.Click
        RequestCodeLabel.Visible = True
        ActivationNoteLabel.Visible = RequestCodeLabel.Visible
        RequestLinkLabel.Visible = True
        RequestCodeBox.Visible = True
        ' Network requests send the user's domain name instead of a MAC-derived code.
        RequestCodeBox.Text = "Domain: '" & System.Environment.UserDomainName.ToString & "'"

        Dim mssVer As String = CStr(VersionYear)
        Try
            System.Diagnostics.Process.Start("mailto:support@zenvarexprojects.com?" & "subject=ZenvaRex Tools for Revit " & mssVer & " Network Registration for domain: '" & System.Environment.UserDomainName.ToString & "'")
        Catch ex As Exception
            MsgBox("Unable to start email.  Please send Registration request for domain: '" & System.Environment.UserDomainName.ToString & "' to support@zenvarexprojects.com", 0, "Email error")
        End Try
    End Sub

    Private Sub RequestLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles RequestLinkLabel.LinkClicked
        Dim mssVer As String = CStr(VersionYear)
        Try
            ' Sends whatever the request box currently holds, which is either the MAC-derived code
            ' or the domain text from a network request.
            System.Diagnostics.Process.Start("mailto:support@zenvarexprojects.com?" & "subject=ZenvaRex Tools for Revit " & mssVer & " Registration: " & RequestCodeBox.Text)
        Catch ex As Exception
            MsgBox("Unable to start email.  Please send Registration request code: " & RequestCodeBox.Text & " to support@zenvarexprojects.com", 0, "Email error")
        End Try
    End Sub

    Private Sub SiteKeyLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles SiteKeyLinkLabel.LinkClicked
        Dim mydocsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim mySavedFilePath = mydocsPath & "\BradeRia Files\Updates\"
        ' Creating the folder first lets WriteAllBytes succeed on first use; the call does nothing
        ' if the folder already exists.
        My.Computer.FileSystem.CreateDirectory(mySavedFilePath)
        Dim fileName As String = ""
        Try
            fileName = mySavedFilePath & "2017BradeRiaSiteKeyRegister.exe"
            ' Overwrites any earlier copy with the embedded resource bytes each time.
            System.IO.File.WriteAllBytes(fileName, My.Resources._2017BradeRiaSiteKeyRegister)
            Dim psi As ProcessStartInfo
            psi = New ProcessStartInfo()
            ' With UseShellExecute set, the shell launches the extracted executable. The form
            ' closes only if starting it did not throw.
            psi.UseShellExecute = True
            psi.FileName = fileName
            System.Diagnostics.Process.Start(psi)
            Me.Close()
        Catch ex As Exception
            MsgBox("Unable to start: " & fileName & ".  Check that you have the necessary permissions.", 0, "Unable to start application")
        End Try

    End Sub
End Class
