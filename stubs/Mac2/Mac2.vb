' Stand-in of the licensing component Mac2: always "unlicensed", refuses every key and registers nothing.
Module Mac2
    Public Function status(ByVal year As String, ByVal quiet As Boolean) As Integer
        Return 3
    End Function

    Public Function get_status(ByVal year As String, ByVal quiet As Boolean) As Integer
        Return 3
    End Function

    Public Function IsIndividualLicense(ByVal code As String, ByVal year As Integer) As String
        Return "Refused"
    End Function

    Public Function IsNetworkLicense(ByVal code As String, ByVal year As Integer) As String
        Return "Refused"
    End Function

    Public Sub setREG(ByVal code As String, ByVal year As String)
    End Sub

    Public Sub setNetKeyREG(ByVal code As String, ByVal year As String)
    End Sub

    Public Sub CheckOrCreateProc(ByVal year As String)
    End Sub

    Public Function GetMAC() As String
        For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            Dim address() As Byte = nic.GetPhysicalAddress().GetAddressBytes()
            If nic.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback AndAlso address.Length > 0 Then
                Return BitConverter.ToString(address)
            End If
        Next
        Return ""
    End Function

    Public Function HexStringToByteArray(ByVal hexString As String) As Byte()
        Dim bytes(hexString.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(hexString.Substring(2 * i, 2), 16)
        Next
        Return bytes
    End Function

    Public Function ByteArrayToHexString(ByVal bytes() As Byte) As String
        Return BitConverter.ToString(bytes).Replace("-", "")
    End Function

    ' Shifts the whole array, read as one bit string (first byte's high bit first), left by n bits;
    ' the bits that leave the front come back in at the end.
    Public Function CircularBitShiftLeft(ByVal bytes() As Byte, ByVal n As Integer) As Byte()
        Dim bitCount As Integer = bytes.Length * 8
        Dim shifted(bytes.Length - 1) As Byte
        For i As Integer = 0 To bitCount - 1
            Dim source As Integer = (i + n) Mod bitCount
            If ((bytes(source \ 8) >> (7 - source Mod 8)) And 1) = 1 Then
                shifted(i \ 8) = CByte(shifted(i \ 8) Or (1 << (7 - i Mod 8)))
            End If
        Next
        Return shifted
    End Function
End Module
