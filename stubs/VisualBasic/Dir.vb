' Stand-in of Visual Basic's Dir for Mono, whose run-time library finds no file on a share path ("\\server\folder\file").
Module VisualBasicDir
    Public Function Dir(ByVal PathName As String, Optional ByVal Attributes As FileAttribute = FileAttribute.Normal) As String
        Return Microsoft.VisualBasic.FileSystem.Dir(PathName.Replace("\", "/"), Attributes)
    End Function
End Module
