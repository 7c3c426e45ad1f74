' Stand-in of the third-party viewer's command (ADNPlugin-RMEAshraeViewer.dll): reports that it ran.
Public Class AshraeGraphicsCommand
    Public Function Execute(revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result
        Console.WriteLine("AshraeViewer stand-in ran")
        Return Autodesk.Revit.UI.Result.Succeeded
    End Function
End Class
